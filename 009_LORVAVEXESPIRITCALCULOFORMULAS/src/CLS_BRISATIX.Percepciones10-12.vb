' Computes overtime, holiday, rest-day, fixed-overtime and salary-advance payroll concepts for one
' worker, writing each amount into the concept collection and splitting it into exempt and taxable
' parts. p_10_HORAS_EXTRAS_ groups the raw overtime records by week, then sends each week through
' the private SUB_ helpers, which return arrays of total, exempt and taxable amounts. One weekly
' exemption budget of five times the daily base (UMA_Diario or SalarioMinimoDf) is spent in order
' by doubles, holidays, rest days and fixed hours. The methods for 10A, 10B, 10C, 11A and 12 work
' from captured Cap1/Cap2 values instead, and they share state only through the concept
' collection, including EX10, EX17, EX18, EXEN and PGR1. Errors are caught and shown in a message
' box instead of being raised.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTO
Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO
#Region "Percepciones"

    ''' <summary>
    ''' Returns nothing and exits at once when no overtime records are given. It expects the records
    ''' ordered by Semana, because grouping merges only consecutive records of the same week.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mCONCEPTOS

                ' Only 10, EX10 and 11 are zeroed here. 17, 18, 10C, EX17, EX18, PGR1 and EXEN are
                ' added onto whatever they already hold, so their earlier contents carry into the
                ' sums below.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                Dim nExentosAcum As Double = 0
                Dim ColConceptoshrsTemp As New CLS_TIEMPoEXTRA_COLLECTION

                ' i ends as the number of raw records, not weeks. It is later passed to every
                ' helper as HorasExtraAcum.
                Dim i As Integer = 0
                Dim SemAnterior As Integer
                Dim mConcpetohrsTemp As CLS_TIEMPoEXTRA

                For Each mConcpetohrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    i += 1

                    ' A record starts a new group when its week differs from the previous
                    ' record's, which is 0 before the first record. Otherwise it is folded into
                    ' the group fetched by its week number as a string key.
                    If mConcpetohrs.Semana <> SemAnterior Then
                        mConcpetohrsTemp = New CLS_TIEMPoEXTRA
                        mConcpetohrsTemp.ClaveConcepto = mConcpetohrs.Semana.ToString
                    Else
                        mConcpetohrsTemp = ColConceptoshrsTemp.Item(mConcpetohrs.Semana.ToString)
                    End If
                    With mConcpetohrsTemp
                        .DescansoActuales += mConcpetohrs.DescansoActuales
                        .DescansoAnteriores += mConcpetohrs.DescansoAnteriores
                        .DescansoTotal += mConcpetohrs.DescansoTotal
                        .FestivoActual += mConcpetohrs.FestivoActual
                        .FestivoAnteriores += mConcpetohrs.FestivoAnteriores
                        .FestivoTotal += mConcpetohrs.FestivoTotal
                        .HorasExtraActuales += mConcpetohrs.HorasExtraActuales
                        .HorasExtraAnteriores += mConcpetohrs.HorasExtraAnteriores
                        .HorasExtraTotales += mConcpetohrs.HorasExtraTotales
                        .HorasExtra_fijas += mConcpetohrs.HorasExtra_fijas
                        .ClavePeriodo = mConcpetohrs.ClavePeriodo
                        .Semana = mConcpetohrs.Semana
                        ' A week counts as truncated if any one of its records is.
                        .IsSemanaTrunca = .IsSemanaTrunca Or mConcpetohrs.IsSemanaTrunca
                    End With

                    ' The group is added once, on its first record, and later records of that week
                    ' change the same object in place.
                    If mConcpetohrs.Semana <> SemAnterior Then ColConceptoshrsTemp.Add(mConcpetohrsTemp)
                    SemAnterior = mConcpetohrs.Semana
                Next
                SemAnterior = 0

                ' Daily base for all exemption caps in this method: UMA_Diario when concept 10 is
                ' marked Exento_UMA, otherwise SalarioMinimoDf.
                Dim mUMAHorasExtra As Double = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim mSubTotalArr() As Double
                Dim mSubTotalArr2() As Double

                Dim mSubTotalArr3() As Double
                Dim TopeEx As Double
                Dim MontoNoExento As Double
                For Each mConcpetohrs As CLS_TIEMPoEXTRA In ColConceptoshrsTemp

                    ' TopeEx is the weekly exemption budget, five times the daily base, and it is
                    ' restored for every week group. For example, with a base of 100 each week
                    ' starts with 500, which the doubles, holiday, rest-day and fixed-hours steps
                    ' then spend in that order.
                    TopeEx = mUMAHorasExtra * 5
                    ' nExentosAcum restarts whenever the week differs from the last non-truncated
                    ' group processed.
                    If mConcpetohrs.Semana <> SemAnterior Then
                        nExentosAcum = 0
                    End If

                    ' HorasExtraAcum is the raw record count from the grouping loop and has the
                    ' same value for every week.
                    Dim HorasExtraAcum As Double = i
                    Dim limitDiarioHorasExtra As Integer = 9
                    ' The week's current overtime hours are split at 9: the first 9 are paid
                    ' double and the rest triple. For example, 12 hours give 9 doubles and 3
                    ' triples, and exactly 9 give 9 and 0. The += adds onto the group object's own
                    ' fields.
                    mConcpetohrs.HorasExtraDobles += IIf(mConcpetohrs.HorasExtraActuales >= limitDiarioHorasExtra, limitDiarioHorasExtra, mConcpetohrs.HorasExtraActuales)
                    mConcpetohrs.HorasExtraTriples += IIf(mConcpetohrs.HorasExtraActuales >= limitDiarioHorasExtra, mConcpetohrs.HorasExtraActuales - limitDiarioHorasExtra, 0)

                    ' Truncated weeks are skipped entirely: nothing is paid or exempted for them,
                    ' and SemAnterior is not advanced.
                    If mConcpetohrs.IsSemanaTrunca = False Then

                        mSubTotalArr = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mConcpetohrs.HorasExtraDobles, 0, HorasExtraAcum, nExentosAcum, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += mConcpetohrs.HorasExtraDobles
                        .Item("10").Total += mSubTotalArr(0)
                        nExentosAcum += mSubTotalArr(1)
                        ' MontoNoExento holds the exempt part returned by the helper (slot 1), not
                        ' a taxable amount.
                        MontoNoExento = mSubTotalArr(1)

                        ' The helper already caps its exempt part at five times the same base, so
                        ' this branch fires only when that part equals the untouched budget. It
                        ' then spends all of TopeEx, which leaves nothing for the later steps of
                        ' this week.
                        If MontoNoExento >= TopeEx Then
                            .Item("EX10").Total += TopeEx
                            .Item("10").Exento += TopeEx

                            .Item("10").Gravado = CDbl(.Item("10").Total - .Item("10").Exento)
                            TopeEx = 0
                        ' Once concept 10 has any total, the exempt part is credited and taken off
                        ' the budget, floored at zero. For example, 450 exempt from a 500 budget
                        ' leaves 50 for holidays, rest days and fixed hours.
                        ElseIf .Item("10").Total > 0 Then
                            .Item("EX10").Total += mSubTotalArr(1)
                            .Item("10").Exento += CDbl(mSubTotalArr(1))

                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            TopeEx -= (mSubTotalArr(1))
                            TopeEx = CDbl(IIf(TopeEx <= 0.0, 0, TopeEx))
                        End If


                        ' Triple hours are fully taxable: their Exento is forced to 0, and their
                        ' amount is also added to PGR1.
                        mSubTotalArr = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mConcpetohrs.HorasExtraTriples)
                        .Item("11").Cap1 += mConcpetohrs.HorasExtraTriples
                        .Item("11").Total += mSubTotalArr(0)
                        .Item("PGR1").Total += mSubTotalArr(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = CDbl(.Item("11").Total - .Item("11").Exento)

                        ' Holiday days draw on the same remaining budget, but only while TopeEx is
                        ' still positive. Their helper sets its own cap from concept 17's
                        ' Exento_UMA flag.
                        mSubTotalArr2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mConcpetohrs.FestivoActual, 0, HorasExtraAcum, nExentosAcum, .Item("17").Exento_UMA)

                        .Item("17").Cap1 += mConcpetohrs.FestivoActual
                        .Item("17").Total += mSubTotalArr2(0)
                        nExentosAcum += mSubTotalArr2(1)
                        MontoNoExento = mSubTotalArr2(1)
                        ' The exempt part covers the rest of the budget, so only the budget itself
                        ' is exempted and it is used up.
                        If MontoNoExento >= TopeEx And TopeEx > 0 Then
                            .Item("EX17").Total += TopeEx
                            .Item("17").Exento += TopeEx

                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            TopeEx = 0
                        ElseIf MontoNoExento > 0 And TopeEx > 0 And MontoNoExento < TopeEx Then
                            .Item("EX17").Total += mSubTotalArr2(1)
                            .Item("17").Exento += CDbl(mSubTotalArr2(1))

                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            TopeEx -= mSubTotalArr2(1)
                            TopeEx = CDbl(IIf(TopeEx <= 0.0, 0, TopeEx))
                        ' With the budget gone, nothing is exempted and Gravado is simply
                        ' recomputed from Total.
                        ElseIf .Item("17").Total <> 0 And MontoNoExento > 0 Then
                            .Item("EX17").Total += 0.0
                            .Item("17").Exento += 0.0
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                        ' Rest days use the same three-way allocation. Their helper multiplies its
                        ' cap by HorasExtraAcum, the raw record count.
                        mSubTotalArr3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mConcpetohrs.DescansoActuales, 0, HorasExtraAcum, nExentosAcum, .Item("18").Exento_UMA)

                        .Item("18").Cap1 += mConcpetohrs.DescansoActuales
                        .Item("18").Total += mSubTotalArr3(0)
                        nExentosAcum += mSubTotalArr3(1)
                        MontoNoExento = mSubTotalArr3(1)
                        If MontoNoExento >= TopeEx And TopeEx > 0 Then
                            .Item("EX18").Total += TopeEx
                            .Item("18").Exento += TopeEx

                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            TopeEx = 0
                        ElseIf MontoNoExento > 0 And TopeEx > 0 And MontoNoExento < TopeEx Then
                            .Item("EX18").Total += mSubTotalArr3(1)
                            .Item("18").Exento += CDbl(mSubTotalArr3(1))

                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            TopeEx -= mSubTotalArr3(1)
                            TopeEx = CDbl(IIf(TopeEx <= 0.0, 0, TopeEx))
                        ' Unlike the holiday step, this fallback also runs when the exempt part is
                        ' zero, and it clears TopeEx. In that case the fixed-hours step gets no
                        ' exemption this week.
                        ElseIf .Item("18").Total <> 0 And MontoNoExento >= 0 Then
                            .Item("EX18").Total += 0.0
                            .Item("18").Exento += 0.0
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            TopeEx = 0
                        End If

                        ' Fixed hours draw on the budget last, and their exempt part is credited
                        ' to EX10 rather than to a separate total.
                        mSubTotalArr = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mConcpetohrs.HorasExtra_fijas, 0, HorasExtraAcum, nExentosAcum, .Item("10C").Exento_UMA)
                        .Item("10C").Cap1 += mConcpetohrs.HorasExtra_fijas
                        .Item("10C").Total += mSubTotalArr(0)
                        nExentosAcum += mSubTotalArr(1)
                        MontoNoExento = mSubTotalArr(1)
                        If MontoNoExento >= TopeEx And TopeEx > 0 Then
                            .Item("EX10").Total += TopeEx
                            .Item("10C").Exento += TopeEx

                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            TopeEx = 0
                        ElseIf MontoNoExento > 0 And TopeEx > 0 And MontoNoExento < TopeEx Then
                            .Item("EX10").Total += mSubTotalArr(1)
                            .Item("10C").Exento += CDbl(mSubTotalArr(1))

                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            TopeEx -= mSubTotalArr(1)
                            TopeEx = CDbl(IIf(TopeEx <= 0.0, 0, TopeEx))
                        ' This is the same fallback as for rest days: TopeEx is zeroed whenever
                        ' 10C has a total and neither branch above applied.
                        ElseIf .Item("10C").Total <> 0 And MontoNoExento >= 0 Then
                            .Item("EX10").Total += 0.0
                            .Item("10C").Exento += 0.0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            TopeEx = 0
                        End If
                        ' Only non-truncated weeks update SemAnterior, which drives the
                        ' nExentosAcum reset above.
                        SemAnterior = mConcpetohrs.Semana
                    End If

                Next

                ' Rolls the three exempt totals into EXEN. EX10 at this point holds the exempt
                ' parts of both 10 and 10C from the loop.
                .Item("EXEN").Total = CDbl(.Item("EXEN").Total +
    .Item("EX10").Total)

                .Item("EXEN").Total = CDbl(.Item("EXEN").Total +
    .Item("EX17").Total)

                .Item("EXEN").Total = CDbl(.Item("EXEN").Total +
    .Item("EX18").Total)

            End With
        Catch ex As Exception
            ' A helper that failed returns Nothing, so indexing its result also lands here. Totals
            ' built up to that point stay in the collection.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays triple hours at three times the hourly rate SueldoDiario/8. For example, SueldoDiario
    ''' 400 gives 50 per hour, or 150 triple, so 3 hours yield 450. The four-slot array holds the
    ''' amount in slots 0 and 2; it is all zeros when Horas is not positive, and Nothing after an
    ''' error message.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal Horas As Double) As Double()
        Try
            Dim Arr(3) As Double
            With mTRABAJADOR
                If Horas > 0 Then
                    Arr(0) = ((.SueldoDiario / 8) * 3) * Horas

                    Arr(2) = Arr(0)
                    Arr(2) = Arr(0)
                End If
            End With
            Return Arr
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays double hours at twice SueldoDiario/8, with half exempt up to five times the daily base.
    ''' Slot 0 is the total, 1 and 3 the exempt part, 2 the taxable part, and 4 stays zero. For
    ''' example, with a base of 100 (cap 500), SueldoDiario 400 and 9 hours give 900, split 450
    ''' exempt and 450 taxable; SueldoDiario 800 gives 1800, so 500 is exempt and 1300 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal Horas As Double,
    ByVal MontoAnterior As Double,
    ByVal nExentos As Integer,
    ByVal AcumEx As Double,
    ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim Arr(4) As Double
            With mTRABAJADOR
                If Horas > 0 Then

                    Dim MontoUMA As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    Arr(0) = ((.SueldoDiario / 8) * 2) * Horas
                    If Arr(0) / 2 <= MontoUMA Then
                        Arr(1) = Arr(0) / 2
                        Arr(2) = Arr(0) / 2
                        Arr(3) = Arr(0) / 2
                    Else
                        Arr(1) = MontoUMA
                        Arr(2) = Arr(0) - MontoUMA
                        Arr(3) = MontoUMA
                    End If
                End If
            End With
            Return Arr
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same split and slots as the doubles helper, but the rate is based on
    ''' SueldoDiario/7. For example, SueldoDiario 350 and 4 hours give 50 × 2 × 4 = 400, of which
    ''' 200 is exempt if the cap allows.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(
   ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal Horas As Double,
   ByVal MontoAnterior As Double,
   ByVal nExentos As Integer,
   ByVal AcumEx As Double,
   ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim Arr(4) As Double
            With mTRABAJADOR
                If Horas > 0 Then

                    Dim MontoUMA As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    Arr(0) = ((.SueldoDiario / 7) * 2) * Horas
                    If Arr(0) / 2 <= MontoUMA Then
                        Arr(1) = Arr(0) / 2
                        Arr(2) = Arr(0) / 2
                        Arr(3) = Arr(0) / 2
                    Else
                        Arr(1) = MontoUMA
                        Arr(2) = Arr(0) - MontoUMA
                        Arr(3) = MontoUMA
                    End If
                End If
            End With
            Return Arr
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays rest days at twice SueldoDiario per day, with a cap of five times the base multiplied
    ''' by nExentos. A zero nExentos therefore makes the whole amount taxable. For example,
    ''' SueldoDiario 300, 1 day, base 100 and nExentos 2 give 600, and half of it, 300, fits under
    ''' the cap of 1000.
    ''' </summary>
    Private Function SUB_DESCANSO_(
 ByVal mTRABAJADOR As CLS_TRABAJADORc,
 ByVal mPERIODO As CLS_PERIODO,
 ByVal Dias As Double,
 ByVal MontoAnterior As Double,
 ByVal nExentos As Double,
 ByVal AcumEx As Double,
 ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim Arr(4) As Double
            With mTRABAJADOR
                If Dias > 0 Then

                    Dim MontoUMA As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    Arr(0) = (.SueldoDiario * 2) * Dias
                    If Arr(0) / 2 <= MontoUMA Then
                        Arr(1) = Arr(0) / 2
                        Arr(2) = Arr(0) / 2
                        Arr(3) = Arr(0) / 2
                    Else
                        Arr(1) = MontoUMA
                        Arr(2) = Arr(0) - MontoUMA
                        Arr(3) = MontoUMA
                    End If
                End If
            End With
            Return Arr
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays holiday days at twice SueldoDiario per day. The incoming nExentos is discarded and
    ''' replaced by the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal Dias As Double,
    ByVal MontoAnterior As Double,
    ByVal nExentos As Double,
    ByVal AcumEx As Double,
    ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim Arr(4) As Double
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim MontoDefecto As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' Takes the ceiling of Dias by truncating and adding 1 for any fraction, so
                    ' 1.5 gives 2 and 2.0 stays 2. The cap then allows five times the base per
                    ' started day.
                    nExentos = CDbl(IIf(Dias - CDbl(Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))

                    Dim MontoUMA As Double = MontoDefecto * 5 * nExentos
                    Arr(0) = (.SueldoDiario * 2) * Dias
                    If Arr(0) / 2 <= MontoUMA Then
                        Arr(1) = Arr(0) / 2
                        Arr(2) = Arr(0) / 2
                        Arr(3) = Arr(0) / 2
                    Else
                        Arr(1) = MontoUMA
                        Arr(2) = Arr(0) - MontoUMA
                        Arr(3) = MontoUMA
                    End If
                End If
            End With
            Return Arr
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 10A takes its amount straight from Cap1 when captured and treats all of it as
    ''' taxable, so zero is added to EX10. When 10A is not captured, a Total set elsewhere is kept
    ''' and made fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mUMAHorasExtra As Double = CDbl(IIf(.Item("10A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                .Item("10A").Exento = 0
                .Item("10A").Gravado = 0

                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1

                End If
                If .Item("10A").Total <> 0 Then
                    .Item("10A").Exento = 0
                    .Item("10A").Gravado = .Item("10A").Total

                    .Item("EX10").Total += .Item("10A").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 10B's captured Cap1 amount is fully exempt when SueldoDiario does not exceed the
    ''' daily base; otherwise half is exempt, up to five times the base. For example, a total of
    ''' 1200 with base 100 has half 600, over the 500 cap, so 500 is exempt and 700 taxable.
    ''' </summary>
    Public Function p_10B_HorasDoblesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                With mTRABAJADOR

                    ' Here the base is chosen by the AplicaUma text equalling SI, not by the
                    ' Exento_UMA boolean that p_10_HORAS_EXTRAS_ reads.
                    Dim mUMAHorasExtra As Double = CDbl(IIf(mCONCEPTOS.Item("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim MontoTopeUma As Double = mUMAHorasExtra * 5 * 1


                    mCONCEPTOS.Item("10B").Exento = 0
                    mCONCEPTOS.Item("10B").Gravado = 0

                    If mCONCEPTOS.Item("10B").Capturado Then
                        mCONCEPTOS.Item("10B").Total = mCONCEPTOS.Item("10B").Cap1
                        If .SueldoDiario <= mUMAHorasExtra Then
                            mCONCEPTOS.Item("10B").Exento = CDbl(mCONCEPTOS.Item("10B").Total)
                            mCONCEPTOS.Item("10B").Gravado = 0
                        Else
                            If mCONCEPTOS.Item("10B").Total / 2 <= MontoTopeUma Then
                                mCONCEPTOS.Item("10B").Exento = CDbl(mCONCEPTOS.Item("10B").Total / 2)
                                mCONCEPTOS.Item("10B").Gravado = CDbl(mCONCEPTOS.Item("10B").Total / 2)

                            Else
                                mCONCEPTOS.Item("10B").Exento = CDbl(MontoTopeUma)
                                mCONCEPTOS.Item("10B").Gravado = CDbl(mCONCEPTOS.Item("10B").Total - MontoTopeUma)
                            End If
                        End If
                        mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10B").Exento
                    End If

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' In concept 10C, Cap1 is a number of hours paid at twice SueldoDiario/7. For example, 4 hours
    ''' at SueldoDiario 350 give 400. The exempt and taxable split then follows the same rule as
    ''' 10B. When captured, this overwrites the Total, Exento and Gravado that p_10_HORAS_EXTRAS_
    ''' may have written for 10C.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
  ByVal mPERIODO As CLS_PERIODO,
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("10C").Capturado Then
                        mCONCEPTOS.Item("10C").Total = mCONCEPTOS.Item("10C").Cap1 * (.SueldoDiario / 7) * 2
                        mCONCEPTOS.Item("10C").Exento = 0
                        mCONCEPTOS.Item("10C").Gravado = 0
                        Dim mUMAHorasExtra As Double = CDbl(IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Dim MontoTopeUma As Double = mUMAHorasExtra * 5
                        If mCONCEPTOS.Item("10C").Total <> 0 Then
                            If .SueldoDiario <= mUMAHorasExtra Then
                                mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total
                                mCONCEPTOS.Item("10C").Gravado = 0
                            Else
                                If mCONCEPTOS.Item("10C").Total / 2 <= MontoTopeUma Then
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total / 2
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total / 2
                                Else
                                    mCONCEPTOS.Item("10C").Exento = MontoTopeUma
                                    mCONCEPTOS.Item("10C").Gravado = CDbl(mCONCEPTOS.Item("10C").Total - MontoTopeUma)
                                End If
                                ' For salaries above the base, the exemption is dropped if 10, 17
                                ' and 18 together already hold more than five times the base as
                                ' exempt. The check reads values left by p_10_HORAS_EXTRAS_, so
                                ' its result depends on that method having run first.
                                If mCONCEPTOS.Item("10").Exento + mCONCEPTOS.Item("17").Exento + mCONCEPTOS.Item("18").Exento > MontoTopeUma Then
                                    mCONCEPTOS.Item("10C").Exento = 0
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total
                                End If
                            End If
                            ' The exempt part is added to both EX10 and EXEN directly.
                            mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10C").Exento
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("10C").Exento
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 11A copies captured Cap1 into Total and Gravado, making it fully taxable. Exento is
    ''' left as it was, and nothing changes when 11A is not captured.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mUMAHorasExtra As Double = CDbl(IIf(.Item("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))


                If .Item("11A").Capturado Then
                    .Item("11A").Total = .Item("11A").Cap1
                    .Item("11A").Gravado = .Item("11A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try
    End Function

#End Region
#Region "Anticipos"

    ''' <summary>
    ''' Salary advance: Cap1 counts days at SueldoDiario and Cap2 is an extra amount. For example, 3
    ''' days at 400 plus 100 give 1300. The result is fully taxable and is also added to PGR1.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' When Cap1 is zero, Total is not reset, so Cap2 is added onto whatever Total
                    ' already held.
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * (mTRABAJADOR.SueldoDiario)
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

#End Region

End Class
