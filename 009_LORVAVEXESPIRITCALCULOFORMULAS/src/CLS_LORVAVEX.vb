' Computes payroll amounts for overtime, triple overtime, holiday, rest-day, fixed overtime,
' gratuity, double-shift and bonus concepts. Results are written as Total, Exento and Gravado into
' the concept collection, keyed by codes such as "10", "11", "17", "18" and "10C".
' p_10_HORAS_EXTRAS_ first merges consecutive time rows by week. For each non-truncated week it
' calls the private SUB_ helpers in a fixed order: doubles, triples, holiday, rest day, fixed
' overtime. Each helper returns a Double array of pay, exempt, taxable and running exempt amounts,
' and a per-week exemption budget plus an Acumulado value are threaded through those calls.
' p_10C_HORAS_EXTRAS_FIJAS_ reads the exempt values of 10, 17 and 18, so it depends on them being
' set first; every routine catches its own errors and shows them in a message box.
Imports System.Data.SqlClient
Imports MINETRA.FORMULAS
Imports MINETRA.FORMULAS.TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa.MODULE_SQL


Partial Public Class CLS_LORVAVEX : Implements I_FORMULARIO

#Region "FORMULAS"

    ''' <summary>
    ''' Only 10, EX10 and 11 are zeroed on entry; 17, 18, 10C, EX17, EX18, EXEN and PGR1 are only
    ''' added to, so they must already hold their starting values. The function returns no value,
    ''' and when mCONCEPTOSHrs is Nothing the collection is left untouched.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing = False Then
            Try

                With mPERIODO
                    With mCONCEPTOS

                        ' Zeroing here means Cap1 of 10 and 11 still accumulate onto prior values,
                        ' while their totals are rebuilt from scratch by the week loop below.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0

                        .Item("11").Total = 0

                        ' Running exempt amount passed to each helper as AcumEx. It is replaced by
                        ' element (3) after the double, holiday and rest-day calls, and added to
                        ' after the fixed-overtime call.
                        Dim Acumulado As Double = 0

                        Dim Horas As CLS_TIEMPoEXTRA   ''just in case
                        Dim mCONCEPTO As CLS_TIEMPoEXTRA
                        Dim Semana As Integer

                        ''primero acumular por semanas 
                        ''
                        Dim HorasAcum As New CLS_TIEMPoEXTRA_COLLECTION

                        ' Counts every input row, not every week; it later becomes DiasTrabajados
                        ' for all weeks.
                        Dim n As Integer = 0

                        ' Only adjacent rows with the same Semana are merged. For rows with weeks
                        ' 1, 1, 2 the first two are summed into group "1" and the third opens
                        ' group "2". Semana starts at 0, so the first row always opens a new
                        ' group.
                        For Each mCONCEPTO In mCONCEPTOSHrs
                            n += 1

                            ' A week different from the previous row's week starts a new
                            ' accumulator keyed by the week number as text.
                            If mCONCEPTO.Semana <> Semana Then
                                Horas = New CLS_TIEMPoEXTRA
                                Horas.ClaveConcepto = mCONCEPTO.Semana.ToString
                            Else
                                ' Same week as the previous row: the group opened by that earlier
                                ' row is fetched by key and summed into.
                                Horas = HorasAcum.Item(mCONCEPTO.Semana.ToString)
                            End If

                            Horas.DescansoActuales += mCONCEPTO.DescansoActuales
                            Horas.DescansoAnteriores += mCONCEPTO.DescansoAnteriores
                            Horas.DescansoTotal += mCONCEPTO.DescansoTotal

                            Horas.FestivoActual += mCONCEPTO.FestivoActual
                            Horas.FestivoAnteriores += mCONCEPTO.FestivoAnteriores
                            Horas.FestivoTotal += mCONCEPTO.FestivoTotal

                            Horas.HorasExtraActuales += mCONCEPTO.HorasExtraActuales
                            Horas.HorasExtraAnteriores += mCONCEPTO.HorasExtraAnteriores
                            Horas.HorasExtraTotales += mCONCEPTO.HorasExtraTotales

                            Horas.HorasExtra_fijas += mCONCEPTO.HorasExtra_fijas

                            Horas.ClavePeriodo = mCONCEPTO.ClavePeriodo
                            Horas.Semana = mCONCEPTO.Semana
                            ' One truncated row marks the whole merged week as truncated, so the
                            ' week is skipped below.
                            Horas.IsSemanaTrunca = Horas.IsSemanaTrunca Or mCONCEPTO.IsSemanaTrunca

                            ' A group is added once, with the row that opens it.
                            If mCONCEPTO.Semana <> Semana Then HorasAcum.Add(Horas)

                            Semana = mCONCEPTO.Semana

                        Next

                        ' Resetting to 0 makes the first group start with Acumulado = 0.
                        Semana = 0

                        ' The exemption base for the weekly budget follows concept 10's Exento_UMA
                        ' flag, even when the budget is later spent on 17, 18 and 10C.
                        Dim nExentosHoras As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim nExentos As Integer

                        Dim nMontoExentos As Double

                        For Each mCONCEPTO In HorasAcum

                            ' Budget shared by 10, 17, 18 and 10C within one week and rebuilt for
                            ' every group. With a base of 100 it is 500 for most categories and
                            ' 1000 when Categoria starts with "Q".
                            nExentos = CInt(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5))   ''dias a pagar
                            nMontoExentos = nExentosHoras * nExentos

                            ' Semana holds the week of the last processed, non-truncated group, so
                            ' Acumulado restarts whenever the week changes.
                            If mCONCEPTO.Semana <> Semana Then
                                Acumulado = 0
                            End If

                            ' The same row count n is used for every week; SUB_DESCANSO_
                            ' multiplies its exemption by it, while SUB_FESTIVO_ recomputes its
                            ' own day count.
                            Dim DiasTrabajados As Double = n
                            ' Weekly hour cap for double pay: 9, or 18 when Categoria starts with
                            ' "Q".
                            Dim Limite As Integer = CInt(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9))

                            ' Splits actual hours at the cap. With Limite 9 and 12 actual hours, 9
                            ' are added to doubles and 3 to triples; with 6 hours, 6 go to doubles
                            ' and 0 to triples.
                            mCONCEPTO.HorasExtraDobles += IIf(mCONCEPTO.HorasExtraActuales >= Limite, Limite, mCONCEPTO.HorasExtraActuales)
                            mCONCEPTO.HorasExtraTriples += IIf(mCONCEPTO.HorasExtraActuales >= Limite, mCONCEPTO.HorasExtraActuales - Limite, 0)

                            ' Helper results use (0) total pay, (1) exempt part, (2) taxable part
                            ' and (3) running exempt amount after this call.
                            Dim MyHorasExtras(4) As Double


                            ''Calcular Dobles:
                            If mCONCEPTO.IsSemanaTrunca = False Then
                                ' The truncated-week check reads the current group, so each
                                ' week gets its own outcome.
                                MyHorasExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO,
                                                                               mCONCEPTO.HorasExtraDobles, 0, DiasTrabajados, Acumulado, .Item("10").Exento_UMA)

                                ' Cap1 collects the double hours across all weeks, while Total
                                ' collects their pay.
                                .Item("10").Cap1 += mCONCEPTO.HorasExtraDobles
                                .Item("10").Total += MyHorasExtras(0)

                                ' A zero in (3), which is what a call with no hours returns,
                                ' leaves the earlier Acumulado in place.
                                If MyHorasExtras(3) > 0 Then Acumulado = MyHorasExtras(3)

                                Dim nRestantes As Double = MyHorasExtras(1) ''monto que se pudo exentar

                                ' If the helper's exempt part covers the remaining weekly budget,
                                ' only the budget is exempted and the budget is used up. Otherwise
                                ' the whole exempt part is taken, its taxable part goes to PGR1,
                                ' and the budget shrinks by that amount.
                                If nRestantes >= nMontoExentos Then

                                    .Item("EX10").Total += nMontoExentos
                                    .Item("10").Exento += nMontoExentos

                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    nMontoExentos = 0

                                Else

                                    ' Example: a budget of 500 and an exempt part of 450 add 450
                                    ' to EX10 and Exento, leaving a budget of 50 for the later
                                    ' concepts of the same week.
                                    .Item("EX10").Total += MyHorasExtras(1)

                                    .Item("PGR1").Total += MyHorasExtras(2)

                                    .Item("10").Exento += MyHorasExtras(1)

                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    nMontoExentos -= MyHorasExtras(1)
                                    nMontoExentos = IIf(nMontoExentos <= 0, 0, nMontoExentos)

                                End If

                                ' Triple hours get no exemption; their whole pay is both Total of
                                ' 11 and a PGR1 addition.
                                MyHorasExtras = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTO.HorasExtraTriples)

                                .Item("11").Cap1 += mCONCEPTO.HorasExtraTriples
                                .Item("11").Total += MyHorasExtras(0)
                                .Item("PGR1").Total += MyHorasExtras(2)

                                ' Exento of 11 is overwritten rather than accumulated, so Gravado
                                ' always equals the running Total.
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                ' Holiday days use concept 17's own Exento_UMA flag for the
                                ' helper's exemption base, but share the week budget computed from
                                ' concept 10's flag.
                                MyHorasExtras = SUB_FESTIVO_(mTRABAJADOR, mPERIODO,
                                                                mCONCEPTO.FestivoActual, 0, DiasTrabajados, Acumulado, .Item("17").Exento_UMA)

                                .Item("17").Cap1 += mCONCEPTO.FestivoActual
                                .Item("17").Total += MyHorasExtras(0)

                                If MyHorasExtras(3) > 0 Then Acumulado = MyHorasExtras(3)

                                If MyHorasExtras(1) >= nMontoExentos Then

                                    ' When the budget is already 0, nothing is exempted. Gravado
                                    ' is only recomputed when the holiday total is non-zero.
                                    If nMontoExentos > 0 Then

                                        .Item("EX17").Total += nMontoExentos
                                        .Item("17").Exento += nMontoExentos
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                        nMontoExentos = 0
                                    Else

                                        If .Item("17").Total <> 0 Then

                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                            nMontoExentos = 0
                                        End If

                                    End If

                                Else

                                    ' A partial exempt amount is taken in full and reduces the
                                    ' budget, floored at 0.
                                    If MyHorasExtras(1) <> 0 Then

                                        .Item("EX17").Total += MyHorasExtras(1)
                                        .Item("17").Exento += MyHorasExtras(1)

                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        nMontoExentos -= MyHorasExtras(1)
                                        nMontoExentos = IIf(nMontoExentos <= 0, 0, nMontoExentos)

                                    Else

                                        If .Item("17").Total <> 0 And MyHorasExtras(1) > 0 Then

                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0

                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            nMontoExentos = 0

                                        End If

                                    End If

                                End If

                                ' Rest days get the same budget treatment as doubles, including
                                ' the PGR1 addition in the partial case, using concept 18's flag
                                ' for the helper.
                                MyHorasExtras = SUB_DESCANSO_(mTRABAJADOR, mPERIODO,
                                                                mCONCEPTO.DescansoActuales, 0, DiasTrabajados, Acumulado, .Item("18").Exento_UMA)

                                .Item("18").Cap1 += mCONCEPTO.DescansoActuales
                                .Item("18").Total += MyHorasExtras(0)

                                If MyHorasExtras(3) > 0 Then Acumulado = MyHorasExtras(3)

                                ' Holds the rest-day exempt amount; it is read again in the
                                ' fixed-overtime step below.
                                Dim nRestantes2 As Double = MyHorasExtras(1) ''monto que se pudo exentar

                                If MyHorasExtras(1) >= nMontoExentos Then

                                    .Item("EX18").Total += nMontoExentos
                                    .Item("18").Exento += nMontoExentos

                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    nMontoExentos = 0

                                Else

                                    .Item("EX18").Total += MyHorasExtras(1)
                                    .Item("PGR1").Total += MyHorasExtras(2)

                                    .Item("18").Exento += MyHorasExtras(1)

                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                    nMontoExentos -= MyHorasExtras(1)
                                    nMontoExentos = IIf(nMontoExentos <= 0, 0, nMontoExentos)

                                End If

                                ' Fixed overtime uses concept 10C's flag. Its helper does not read
                                ' AcumEx, so element (3) is not a running value here.
                                MyHorasExtras = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO,
                                                                               mCONCEPTO.HorasExtra_fijas, 0, DiasTrabajados, Acumulado, .Item("10C").Exento_UMA)


                                .Item("10C").Cap1 += mCONCEPTO.HorasExtra_fijas
                                .Item("10C").Total += MyHorasExtras(0)

                                ' Unlike the steps above, Acumulado grows by this exempt part
                                ' instead of being replaced.
                                Acumulado += MyHorasExtras(1)

                                ' Fixed-overtime exemption is booked into EX10, not a separate
                                ' bucket, and is only applied while budget remains.
                                If MyHorasExtras(1) >= nMontoExentos And nMontoExentos > 0 Then

                                    .Item("EX10").Total += nMontoExentos
                                    .Item("10C").Exento += nMontoExentos

                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                    nMontoExentos = 0

                                Else


                                    If MyHorasExtras(1) > 0 And nMontoExentos > 0 And MyHorasExtras(1) < nMontoExentos Then
                                        .Item("EX10").Total += MyHorasExtras(1)
                                        .Item("10C").Exento += MyHorasExtras(1)

                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento


                                        nMontoExentos -= nRestantes2
                                        nMontoExentos = IIf(nMontoExentos <= 0, 0, nMontoExentos)
                                    Else

                                        ' With no budget left, 10C keeps whatever Exento it had
                                        ' and Gravado becomes the rest of its Total.
                                        If .Item("10C").Total <> 0 And MyHorasExtras(1) >= 0 Then

                                            .Item("EX10").Total += 0
                                            .Item("10C").Exento += 0

                                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                            nMontoExentos = 0
                                        End If

                                    End If

                                End If

                                ' Updated only for weeks actually computed, so a truncated week
                                ' does not change the week used for the Acumulado reset.
                                Semana = mCONCEPTO.Semana

                            End If

                        Next

                        ' EXEN adds the three exempt buckets once, after all weeks are processed.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With

                End With

            Catch ex As Exception
                ' Errors are shown and swallowed. Concepts already updated before the failure keep
                ' their partial values.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If

    End Function

    ''' <summary>
    ''' Double-pay overtime for one week. Hourly rate is SueldoDiario / 8, pay is rate × 2 × hours,
    ''' and half of the pay is exempt up to ExentoDia. Example: salary 400, 9 hours, base 100,
    ''' weekly factor 5: rate 50, pay 900, ExentoDia 500, half 450 ≤ 500, so exempt 450 and taxable
    ''' 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal Horas As Double, ByVal MontoAnterior As Double,
                                                  ByVal nExentos As Integer, AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim MySalario As Double

        Dim ValorHora As Double

        Dim nHoras(4) As Double
        Dim ExentoDia As Double = 0


        Try
            With mTRABAJADOR
                With mPERIODO


                    ' Zero or negative hours return the array with all five elements at 0.
                    If Horas > 0 Then

                        Dim Exentos As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Factor 10 for categories starting with "Q", 5 otherwise, matching the
                        ' caller's budget.
                        Dim Factor As Double = CDbl(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5))

                        ExentoDia = Exentos * Factor

                        ValorHora = mTRABAJADOR.SueldoDiario / 8
                        '                   Doble

                        nHoras(0) = ValorHora * 2 * Horas   ''Prestaciones adeudadas

                        '''calculo de exentos y Gravados
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ' At or below the minimum wage the whole pay is exempt; element (2)
                            ' stays 0.
                            nHoras(1) = nHoras(0)     ''11.5 / 87
                            nHoras(3) = nHoras(0)
                        Else

                            ' Half the pay is exempt unless that half exceeds ExentoDia, in which
                            ' case ExentoDia is exempt and the rest is taxable.
                            If nHoras(0) / 2 <= ExentoDia Then
                                nHoras(1) = nHoras(0) / 2         ''11.5 / 87
                                nHoras(2) = nHoras(0) / 2        ''11.5 / 87
                                nHoras(3) = nHoras(0) / 2
                            Else
                                nHoras(1) = ExentoDia            ''11.5 / 87
                                nHoras(2) = nHoras(0) - ExentoDia            ''11.5 / 87
                                nHoras(3) = ExentoDia
                            End If

                        End If

                        ''acum pagados
                        ''ex acumulado

                        ''caso especial
                        ''acum pagados

                        If AcumEx + nHoras(3) > ExentoDia Then
                            ' Caps the exempt part so AcumEx plus this call never passes
                            ' ExentoDia. Example: ExentoDia 500, AcumEx 300, (3) 450 gives 750 >
                            ' 500, so exempt becomes 200 and (3) becomes 500. Element (2) keeps
                            ' the value set above.
                            nHoras(1) = ExentoDia - AcumEx

                            If nHoras(1) < 0 Then
                                nHoras(1) = 0
                            End If


                            nHoras(3) = ExentoDia

                        Else

                            ' Below the cap, (3) carries the running total forward for the next
                            ' helper call.
                            nHoras(3) = AcumEx + nHoras(3)

                        End If


                    End If
                End With
            End With
            ' On an exception the function falls through without a Return, so the caller receives
            ' Nothing.
            Return nHoras


        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Triple-pay overtime: rate SueldoDiario / 8 × 3 × hours, with the whole amount in (0) and
    ''' (2). The array has four elements and (1) and (3) are never set.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim nHoras(3) As Double


        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    '''Este artículo 67 se aplicara al trabajador ó repostero que trabaje horas de ó extras hasta por dos


                    '''(DO)(SETD)
                    '                            SIN LIMITE DE HORAS.- Si el trabajador labora más de las
                    '                            horas extraordinarias   citadas   en   el   artículo   anterior,
                    '                           cobrará las horas extraordinarias al triple de salario

                    '''Condiciones: Si trabajan más de 3hrs en el día
                    '''              Horastriples (j48) = Hrs Extras Triples en el día (j68) 

                    ''' (DO)(LFT)
                    ''ART 289. En los establecimientos a que se refiere el artículo 285, salvo lo dispuesto en 
                    ''los dos artículos anteriores, el trabajo de las horas extraordinarias se retribuirá al 
                    ''triple del salario que le corresponda al trabajador, quedando prohibido laborarlas más 
                    ''de cuatro horas diarias ni más de doce a la semana.


                    nHoras(0) = .SueldoDiario / 8 * 3 * Horas
                    ' Example: salary 400 and 3 hours give 50 × 3 × 3 = 450, all taxable.
                    nHoras(2) = nHoras(0)
                    nHoras(2) = nHoras(0)
                End If
            End With
            Return nHoras


        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday pay counted in days: pay is SueldoDiario × 2 × days, with the same half-exempt and
    ''' running-cap rules as the double-hours helper. The incoming nExentos value is replaced
    ''' inside.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double,
                                  nExentos As Double, AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim MySalario As Double
        Dim ExentoDia As Double = 0

        Dim nHoras(4) As Double

        Try
            With mTRABAJADOR

                If Dias > 0 Then

                    Dim Exentos As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Rounds the day count up. 1.5 days becomes 2 and 2 days stays 2, so a partial
                    ' day earns a full day's exemption.
                    nExentos = IIf((Dias - Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))

                    ' Example: base 100 and 2 rounded days give ExentoDia 100 × 5 × 2 = 1000.
                    ExentoDia = Exentos * 5 * nExentos

                    nHoras(0) = .SueldoDiario * 2 * Dias

                    ' The full-exemption test compares the salary with the chosen base, which is
                    ' UMA or minimum wage depending on the flag.
                    If .SueldoDiario <= Exentos Then
                        nHoras(1) = nHoras(0)     ''11.5 / 87
                        nHoras(3) = nHoras(0)
                    Else

                        If nHoras(0) / 2 <= ExentoDia Then
                            nHoras(1) = nHoras(0) / 2        ''11.5 / 87
                            nHoras(2) = nHoras(0) / 2        ''11.5 / 87
                            nHoras(3) = nHoras(0) / 2
                        Else
                            nHoras(1) = ExentoDia            ''11.5 / 87
                            nHoras(2) = nHoras(0) - ExentoDia            ''11.5 / 87
                            nHoras(3) = ExentoDia
                        End If

                    End If

                    ''caso especial
                    ''acum pagados

                    If AcumEx + nHoras(3) > ExentoDia Then
                        ' Same cap as in the double-hours helper: the exempt part is cut to what
                        ' ExentoDia leaves after AcumEx, floored at 0.
                        nHoras(1) = ExentoDia - AcumEx

                        If nHoras(1) < 0 Then
                            nHoras(1) = 0
                        End If

                        nHoras(3) = ExentoDia

                    Else

                        nHoras(3) = AcumEx + nHoras(3)

                    End If

                End If
            End With
            Return nHoras


        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest-day pay with the same formula as SUB_FESTIVO_. Here the exemption multiplier nExentos
    ''' comes from the caller, which passes the input row count.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double,
                                   nExentos As Double, AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim MySalario As Double
        Dim ExentoDia As Double = 0

        Dim nHoras(4) As Double

        Try
            With mTRABAJADOR

                If Dias > 0 Then

                    Dim Exentos As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Example: base 100 and nExentos 3 give ExentoDia 1500. With nExentos 0 the
                    ' cap is 0, so the AcumEx check below leaves no exempt part.
                    ExentoDia = Exentos * 5 * nExentos

                    nHoras(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= Exentos Then
                        nHoras(1) = nHoras(0)     ''11.5 / 87
                        nHoras(3) = nHoras(0)
                    Else

                        If nHoras(0) / 2 <= ExentoDia Then
                            nHoras(1) = nHoras(0) / 2        ''11.5 / 87
                            nHoras(2) = nHoras(0) / 2        ''11.5 / 87
                            nHoras(3) = nHoras(0) / 2
                        Else
                            nHoras(1) = ExentoDia            ''11.5 / 87
                            nHoras(2) = nHoras(0) - ExentoDia            ''11.5 / 87
                            nHoras(3) = ExentoDia
                        End If

                    End If

                    ''caso especial
                    ''acum pagados

                    If AcumEx + nHoras(3) > ExentoDia Then
                        nHoras(1) = ExentoDia - AcumEx

                        If nHoras(1) < 0 Then
                            nHoras(1) = 0
                        End If

                        nHoras(3) = ExentoDia

                    Else

                        nHoras(3) = AcumEx + nHoras(3)

                    End If

                End If
            End With
            Return nHoras


        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed overtime uses rate SueldoDiario / 7 and a flat ExentoDia of five times the base
    ''' regardless of category. There is no running-cap step, so (3) holds only this call's exempt
    ''' amount.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal Horas As Double, ByVal MontoAnterior As Double,
                                                  ByVal nExentos As Integer, AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim MySalario As Double

        Dim ValorHora As Double
        Dim nHoras(4) As Double

        Dim ExentoDia As Double

        Try
            With mTRABAJADOR


                If Horas > 0 Then

                    Dim Exentos As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ExentoDia = Exentos * 5

                    ' Example: salary 350 gives rate 50; 4 hours pay 50 × 2 × 4 = 400; half is
                    ' 200, which is within ExentoDia 500 for a base of 100.
                    ValorHora = .SueldoDiario / 7
                    '                   Doble

                    nHoras(0) = ValorHora * 2 * Horas   ''Prestaciones adeudadas

                    '''calculo de exentos y Gravados
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' The full-exemption test here uses the minimum wage, not the chosen base.
                        nHoras(1) = nHoras(0)     ''11.5 / 87
                        nHoras(3) = nHoras(0)
                    Else

                        If nHoras(0) / 2 <= ExentoDia Then
                            nHoras(1) = nHoras(0) / 2         ''11.5 / 87
                            nHoras(2) = nHoras(0) / 2        ''11.5 / 87
                            nHoras(3) = nHoras(0) / 2
                        Else
                            nHoras(1) = ExentoDia
                            nHoras(2) = nHoras(0) - ExentoDia            ''11.5 / 87
                            nHoras(3) = ExentoDia
                        End If

                    End If

                End If
            End With
            ' Zero or negative hours return all zeros; an exception makes the caller receive
            ' Nothing.
            Return nHoras


        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Recomputes 10C directly from its captured hours, overwriting any Total, Exento and Gravado
    ''' left by p_10_HORAS_EXTRAS_. Its exemption is then dropped when the 10, 17 and 18 exemptions
    ''' already exceed ExentoDia, so those must be computed before this call.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' Uncaptured 10C keeps whatever values it already holds.
                    If .Item("10C").Capturado Then


                        '                    "41.5 horas semanales / 7 dias * 2 dobles = Prestaciones Adeudadas  Limite horas extras en 9 hrs semanales
                        '                    Prestaciones Adeudadas / 2 = Exento  = UMA / 2
                        '                    Prestaciones Adeudadas / 2 = Gravado = Pa / 2
                        '                    Gravado * ISR = ISR 

                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2

                        ' Resetting both parts means a zero Total leaves 10C with no exempt or
                        ' taxable amount and adds nothing to EX10 or EXEN.
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0

                        ' The exemption base is UMA only when AplicaUma is exactly "SI"; any other
                        ' text selects the minimum wage.
                        Dim Exentos As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim Factor As Integer = 5
                        Dim ExentoDia As Double = Exentos * Factor


                        If .Item("10C").Total <> 0 Then

                            If mTRABAJADOR.SueldoDiario <= Exentos Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0

                            Else

                                ' Example: Cap1 4 and salary 350 give Total 400. With base 100,
                                ' half is 200 ≤ 500, so 200 is exempt and 200 taxable; at 1200 the
                                ' exempt part would cap at 500 and 700 would be taxable.
                                If .Item("10C").Total / 2 <= ExentoDia Then
                                    .Item("10C").Exento = .Item("10C").Total / 2           ''11.5 / 87
                                    .Item("10C").Gravado = .Item("10C").Total / 2          ''11.5 / 87
                                Else
                                    .Item("10C").Exento = ExentoDia                       ''only semanal
                                    .Item("10C").Gravado = .Item("10C").Total - (ExentoDia)
                                End If

                                Dim SumaExtras As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                                ' If the other exemptions already exceed ExentoDia, 10C becomes
                                ' fully taxable. Otherwise its own exemption stands without being
                                ' reduced by them.
                                If SumaExtras > ExentoDia Then
                                    .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If

                            End If

                            ' The 10C exemption goes into both EX10 and EXEN directly, because
                            ' EXEN was already totalled when p_10_HORAS_EXTRAS_ finished.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento

                        End If

                    End If

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Gratuity is fully taxable and feeds PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mPERIODO
                With mCONCEPTOS

                    ' Total is taken from Cap1 only in a period flagged as month start. Otherwise
                    ' the existing Total is kept and still counted below.
                    If .Item("13").Capturado And mPERIODO.IsMesInicio Then

                        .Item("13").Total = .Item("13").Cap1

                    End If


                    ' The Total is added to PGR1 even when it was not refreshed in this call, so
                    ' repeated calls add it again.
                    .Item("PGR1").Total += .Item("13").Total

                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Double-shift pay: Cap1 shifts × twice the daily salary, plus Cap2 as an extra amount, all
    ''' taxable. Example: Cap1 2, salary 400, Cap2 100 gives 1600 + 100 = 1700.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Both branches give the same result, since Cap1 = 0 makes the product 0 as well.
                If .Item("15").Capturado Then


                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If


                Else

                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

                End If


                ' Cap2 is added after the shift amount and is also included in PGR1.
                .Item("15").Total += .Item("15").Cap2

                ' PGR1 receives the full total on every call.
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Bonus equals Cap2 when captured; otherwise the existing Total is kept. Either way it is
    ''' fully taxable, and it is not added to PGR1.
    ''' </summary>
    Public Function p_16_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("16").Capturado Then

                    .Item("16").Total = .Item("16").Cap2

                End If

                ' Exento is forced to 0, so Gravado always equals the bonus Total.
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16_BONO_ : " & ex.Message)
        End Try

    End Function


#End Region


End Class
