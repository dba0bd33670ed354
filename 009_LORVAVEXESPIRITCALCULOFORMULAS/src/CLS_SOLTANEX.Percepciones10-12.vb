' Computes pay concept amounts in a CLS_COLLECTION_CONCEPTOS keyed by codes such as "10", "11",
' "17", "18", "10C" and "12", using the worker's SueldoDiario and gPARAMS02 daily bases.
' p_10_HORAS_EXTRAS_ merges the time records into one record per week. It then calls the SUB_
' helpers, whose returned arrays hold the amount at index 0 and the Exento share at index 1. A
' weekly budget of five daily bases is shared across keys 10, 17, 18 and 10C in that order. The
' p_10A, p_10B, p_10C, p_11A and p_12 methods work from captured values (Capturado, Cap1, Cap2);
' p_10C reads the Exento already held by keys 10, 17 and 18, so its result depends on what ran
' before it. Every method catches exceptions, shows them in a MessageBox and returns without a
' value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.LOGICA
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works in two passes: first it folds the records into one CLS_TIEMPoEXTRA per week, then it
    ''' prices each week and splits the amounts into Exento and Gravado against a five-base weekly
    ''' budget.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Leaves the collection untouched, with no totals reset, when there are no time records.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mCONCEPTOS
                ' Only these three totals are cleared; Cap1, Exento and the totals of keys 17, 18,
                ' 10C, EX17, EX18 and PGR1 accumulate onto whatever they already hold.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                Dim LimiteEx As Double
                Dim AcumulEx As Double = 0
                Dim SubHOrasDobles() As Double
                Dim SubHOrasTriples() As Double
                Dim SubFestivo() As Double
                Dim SubDescanso() As Double
                Dim SubExtrasFijas() As Double
                Dim Semana As Integer
                Dim mHorasx As CLS_TIEMPoEXTRA
                Dim mHorasxC As New CLS_TIEMPoEXTRA_COLLECTION
                Dim indx As Integer = 0
                For Each Horas As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                    ' Counts raw records, not weeks; the final count is passed to every SUB_
                    ' helper as nrEx.
                    indx += 1
                    ' Semana holds the previous record's week, so records are merged only while
                    ' consecutive records share a week; a new week starts a fresh object keyed by
                    ' the week number as text.
                    If Horas.Semana <> Semana Then mHorasx = New CLS_TIEMPoEXTRA : mHorasx.ClaveConcepto = Horas.Semana.ToString Else mHorasx = mHorasxC.Item(Horas.Semana.ToString)
                    With mHorasx
                        .DescansoActuales += Horas.DescansoActuales
                        .DescansoAnteriores += Horas.DescansoAnteriores
                        .DescansoTotal += Horas.DescansoTotal

                        .FestivoActual += Horas.FestivoActual
                        .FestivoAnteriores += Horas.FestivoAnteriores
                        .FestivoTotal += Horas.FestivoTotal

                        .HorasExtraActuales += Horas.HorasExtraActuales
                        .HorasExtraAnteriores += Horas.HorasExtraAnteriores
                        .HorasExtraTotales += Horas.HorasExtraTotales
                        .HorasExtra_fijas += Horas.HorasExtra_fijas

                        .ClavePeriodo = Horas.ClavePeriodo
                        .Semana = Horas.Semana
                        ' The merged week stays flagged if any of its records carries
                        ' IsSemanaTrunca.
                        .IsSemanaTrunca = .IsSemanaTrunca Or Horas.IsSemanaTrunca
                        ' The merged object is added only on the first record of its week, before
                        ' Semana is updated below.
                        If Horas.Semana <> Semana Then mHorasxC.Add(mHorasx)
                    End With
                    Semana = Horas.Semana
                Next
                ' Resets the week tracker so the pricing pass starts comparing from 0.
                Semana = 0
                ' The base for the shared weekly budget comes from key 10's Exento_UMA flag, even
                ' though it also limits keys 17, 18 and 10C.
                LimiteEx = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                For Each Hrs As CLS_TIEMPoEXTRA In mHorasxC
                    ' The budget is rebuilt for every merged week; with a base of 100 each week
                    ' starts with 500.
                    Dim Exentos = LimiteEx * 5
                    ' AcumulEx restarts when the week changes and grows as each helper's Exento
                    ' share is added within the week.
                    If Hrs.Semana <> Semana Then AcumulEx = 0
                    ' nrEx is the total record count from the first pass; only SUB_DESCANSO_ uses
                    ' it, as a multiplier on its Tope.
                    Dim nrEx As Double = indx
                    Dim TopHorasExtras As Integer = 9
                    '*******HORAS EXTRAS DOBLES
                    Hrs.HorasExtraDobles += IIf(Hrs.HorasExtraActuales >= TopHorasExtras, TopHorasExtras, Hrs.HorasExtraActuales)
                    ' Hours up to 9 are double and the rest are triple; 12 HorasExtraActuales give
                    ' 9 double and 3 triple, while 7 give 7 and 0.
                    Hrs.HorasExtraTriples += IIf(Hrs.HorasExtraActuales >= TopHorasExtras, Hrs.HorasExtraActuales - TopHorasExtras, 0)
                    ' Nothing is computed for a week when its flag is set.
                    If Not (Hrs.IsSemanaTrunca) Then
                        ' The doubles helper returns the amount at index 0 and its Exento share at
                        ' index 1, the latter already capped at five bases.
                        SubHOrasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hrs.HorasExtraDobles, 0, nrEx, AcumulEx, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += Hrs.HorasExtraDobles
                        .Item("10").Total += SubHOrasDobles(0)
                        AcumulEx += SubHOrasDobles(1)
                        Dim IExXx As Double = SubHOrasDobles(1)
                        ' When the doubles share meets the whole budget, all of the budget becomes
                        ' Exento and nothing is left for later keys; with a budget of 500 and a
                        ' share of 600, Exento grows by 500.
                        If IExXx >= Exentos Then
                            .Item("EX10").Total += Exentos
                            .Item("10").Exento += Exentos
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Exentos = 0
                        ' Otherwise the share is taken from the budget; a share of 300 leaves 200
                        ' for keys 17, 18 and 10C. The test is on the accumulated Total, not on
                        ' the share.
                        ElseIf .Item("10").Total > 0 Then
                            .Item("EX10").Total += SubHOrasDobles(1)
                            .Item("10").Exento += SubHOrasDobles(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            Exentos -= SubHOrasDobles(1)
                            Exentos = IIf(Exentos <= 0, 0, Exentos)
                        End If

                        ' Triple hours get no Exento: index 0 goes to key 11 and index 2, the same
                        ' amount, is added to PGR1.
                        SubHOrasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hrs.HorasExtraTriples)
                        .Item("11").Cap1 += Hrs.HorasExtraTriples
                        .Item("11").Total += SubHOrasTriples(0)
                        .Item("PGR1").Total += SubHOrasTriples(2)
                        ' Exento is forced to 0 so Gravado always equals the accumulated Total of
                        ' key 11.
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento



                        ' Festive days are priced after the doubles, with AcumulEx already holding
                        ' the doubles share.
                        SubFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Hrs.FestivoActual, 0, nrEx, AcumulEx, .Item("17").Exento_UMA)
                        .Item("17").Cap1 += Hrs.FestivoActual
                        .Item("17").Total += SubFestivo(0)
                        AcumulEx += SubFestivo(1)
                        Dim IExXx1 As Double = SubFestivo(1)

                        ' Each of the three branches below spends only what is left of this week's
                        ' budget; once it reaches 0, only Gravado is refreshed.
                        If (IExXx1 >= Exentos) And (Exentos > 0) Then
                            .Item("EX17").Total += Exentos
                            .Item("17").Exento += Exentos
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Exentos = 0
                        ElseIf (IExXx1 > 0) And (Exentos > 0) And (IExXx1 < Exentos) Then
                            .Item("EX17").Total += SubFestivo(1)
                            .Item("17").Exento += SubFestivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Exentos -= SubFestivo(1)
                            Exentos = IIf(Exentos <= 0, 0, Exentos)
                        ElseIf (.Item("17").Total <> 0) And (IExXx1 > 0) Then
                            .Item("EX17").Total += 0
                            .Item("17").Exento += 0
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                        ' Rest days use nrEx as a multiplier on their own Tope inside
                        ' SUB_DESCANSO_.
                        SubDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Hrs.DescansoActuales, 0, nrEx, AcumulEx, .Item("18").Exento_UMA)
                        .Item("18").Cap1 += Hrs.DescansoActuales
                        .Item("18").Total += SubDescanso(0)
                        AcumulEx += SubDescanso(1)
                        Dim IExXx2 As Double = SubDescanso(1)
                        If IExXx2 >= Exentos And Exentos > 0 Then
                            .Item("EX18").Total += Exentos
                            .Item("18").Exento += Exentos
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Exentos = 0
                        ElseIf (IExXx2 > 0) And (Exentos > 0) And (IExXx2 < Exentos) Then
                            .Item("EX18").Total += SubDescanso(1)
                            .Item("18").Exento += SubDescanso(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Exentos -= SubDescanso(1)
                            Exentos = IIf(Exentos <= 0, 0, Exentos)
                        ElseIf (.Item("18").Total <> 0) And (IExXx2 >= 0) Then
                            .Item("EX18").Total += 0
                            .Item("18").Exento += 0
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            Exentos = 0
                        End If


                        '******HORAS_EXTRAS_FIJAS
                        SubExtrasFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, Hrs.HorasExtra_fijas, 0, nrEx, AcumulEx, .Item("10C").Exento_UMA)
                        ' Fixed extra hours are priced on a seven-part day, and their Exento share
                        ' is recorded under EX10, not under a key of their own.
                        .Item("10C").Cap1 += Hrs.HorasExtra_fijas
                        .Item("10C").Total += SubExtrasFijas(0)
                        AcumulEx += SubExtrasFijas(1)
                        Dim IExXx3 As Double = SubExtrasFijas(1)
                        If (IExXx3 >= Exentos) And (Exentos > 0) Then
                            .Item("EX10").Total += Exentos
                            .Item("10C").Exento += Exentos
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            Exentos = 0
                        ElseIf (IExXx3 > 0) And (Exentos > 0) And (IExXx3 < Exentos) Then
                            .Item("EX10").Total += SubExtrasFijas(1)
                            .Item("10C").Exento += SubExtrasFijas(1)
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            Exentos -= SubDescanso(1)
                            Exentos = IIf(Exentos <= 0, 0, Exentos)
                        ElseIf (.Item("10C").Total <> 0) And (IExXx3 >= 0) Then
                            .Item("EX10").Total += 0
                            .Item("10C").Exento += 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            Exentos = 0
                        End If

                        ' Semana advances only for weeks that were priced, so a flagged week does
                        ' not reset AcumulEx for the next one.
                        Semana = Hrs.Semana
                    End If
                Next
                ' EXEN receives the full current totals of EX10, EX17 and EX18; EX17 and EX18 are
                ' not cleared by this method, so their earlier values are included too.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With

        Catch Exx As Exception
            ' Any amounts updated before the failure stay in the collection.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & Exx.Message)
        End Try

    End Function

    ''' <summary>
    ''' Triple hours cost SueldoDiario / 8 × 3 per hour; with SueldoDiario 400 and 3 hours the
    ''' amount is 450. Index 1 stays 0 and index 2 copies the amount; for zero or negative hours all
    ''' four elements stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Dim Arr(3) As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    Arr(0) = .SueldoDiario / 8 * 3 * Horas
                    Arr(2) = Arr(0)
                    Arr(2) = Arr(0)
                End If
            End With
            Return Arr
        Catch Exx As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & Exx.Message)
        End Try

    End Function
    ''' <summary>
    ''' Double hours cost SueldoDiario / 8 × 2 per hour, and half the amount is Exento up to Tope.
    ''' With SueldoDiario 400 and 9 hours the amount is 900; a base of 100 gives Tope 500, so index
    ''' 1 is 450. A base of 80 gives Tope 400, so index 1 is 400 and index 2 is 500. Index 2 is
    ''' always the amount minus index 1, and index 3 repeats index 1.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim Arr(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then

                    ' Tope is five daily bases, the same value as the weekly budget in the caller.
                    Dim Tope As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 'Factor semanas * Uma

                    Arr(0) = .SueldoDiario / 8 * 2 * Horas
                    If (Arr(0) / 2) <= Tope Then

                        Arr(1) = (Arr(0) / 2)
                        Arr(2) = (Arr(0) / 2)
                        Arr(3) = (Arr(0) / 2)
                    Else

                        Arr(1) = Tope

                        Arr(2) = (Arr(0) - Tope)
                        Arr(3) = Tope
                    End If
                End If
            End With
            Return Arr
        Catch Exx As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_P_ : " & Exx.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same split as the doubles helper, but the hourly rate is SueldoDiario / 7; SueldoDiario 350
    ''' and 2 hours give 200, of which up to 100 is Exento.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Horas As Double, MontoAnterior As Double, nExentos As Integer, AcumEx As Double, ExentoUMA As Boolean) As Double()

        Dim Arr(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim Tope As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 'Factor semanas * Uma
                    Arr(0) = .SueldoDiario / 7 * 2 * Horas
                    If (Arr(0) / 2) <= Tope Then
                        Arr(1) = (Arr(0) / 2)
                        Arr(2) = (Arr(0) / 2)
                        Arr(3) = (Arr(0) / 2)
                    Else
                        Arr(1) = Tope
                        Arr(2) = (Arr(0) - Tope)
                        Arr(3) = Tope
                    End If
                End If
            End With
            Return Arr
        Catch Exx As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & Exx.Message)
        End Try

    End Function

    ''' <summary>
    ''' A rest day costs SueldoDiario × 2, half of it Exento up to a Tope scaled by nExentos;
    ''' SueldoDiario 300, 1 day, base 100 and nExentos 3 give an amount of 600, Tope 1500 and an
    ''' Exento share of 300.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim Arr(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then

                    Dim Tope As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos 'Factor semanas * Uma
                    Arr(0) = .SueldoDiario * 2 * Dias
                    If (Arr(0) / 2) <= Tope Then
                        Arr(1) = (Arr(0) / 2)
                        Arr(2) = (Arr(0) / 2)
                        Arr(3) = (Arr(0) / 2)
                    Else
                        Arr(1) = Tope
                        Arr(2) = (Arr(0) - Tope)
                        Arr(3) = Tope
                    End If

                End If
            End With
            Return Arr
        Catch Exx As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & Exx.Message)
        End Try

    End Function
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, Dias As Double, MontoAnterior As Double, nExentos As Double, AcumEx As Double, ExentoUMA As Boolean) As Double()
        Dim Arr(4) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim UMADiario As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds the day count up to whole days and overwrites the passed nExentos, so
                    ' the caller's count has no effect here; 1.5 days give 2, and 2 days stay 2.
                    nExentos = IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    ' With a base of 100 and 1.5 days, Tope is 100 × 5 × 2 = 1000, against an
                    ' amount of SueldoDiario × 3.
                    Dim Tope As Double = UMADiario * 5 * nExentos 'Factor semanas * Uma
                    Arr(0) = .SueldoDiario * 2 * Dias
                    If (Arr(0) / 2) <= Tope Then
                        Arr(1) = (Arr(0) / 2)
                        Arr(2) = (Arr(0) / 2)
                        Arr(3) = (Arr(0) / 2)
                    Else
                        Arr(1) = Tope
                        Arr(2) = (Arr(0) - Tope)
                        Arr(3) = Tope
                    End If

                End If
            End With
            Return Arr
        Catch Exx As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & Exx.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 10A always ends with Exento 0, so its whole Total is Gravado.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim PrecioUma As Double = IIf(.Item("10A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Exento and Gravado are reset first; when the key is not captured, Total keeps
                ' whatever value it already had.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = 0
                If .Item("10A").Capturado Then 'horas dobles capturadas
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                If .Item("10A").Total <> 0 Then
                    .Item("10A").Exento = 0
                    .Item("10A").Gravado = .Item("10A").Total
                    ' EX10 grows by key 10A's Exento, which is 0 at this point.
                    .Item("EX10").Total += +.Item("10A").Exento
                End If
            End With
        Catch Exx As Exception
            MessageBox.Show("p_10A_HorasDobles : " & Exx.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured amounts are split three ways, using the 10B AplicaUma flag to pick the base: with a
    ''' base of 100, a SueldoDiario of 100 or less makes the whole Total Exento. Otherwise a Total
    ''' of 800 splits 400/400, and a Total of 1200 gives Exento 500 and Gravado 700.
    ''' </summary>
    Public Function p_10B_HorasDoblesCapturadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Uma As Double = IIf(.Item("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UmaExentos As Double = Uma * 5 * 1

                .Item("10B").Exento = 0
                .Item("10B").Gravado = 0

                If .Item("10B").Capturado Then 'horas dobles capturadas

                    .Item("10B").Total = .Item("10B").Cap1

                    If mTRABAJADOR.SueldoDiario <= Uma Then
                        .Item("10B").Exento = .Item("10B").Total
                        .Item("10B").Gravado = 0
                    ElseIf (.Item("10B").Total / 2) <= UmaExentos Then
                        .Item("10B").Exento = (.Item("10B").Total / 2)
                        .Item("10B").Gravado = (.Item("10B").Total / 2)
                    Else
                        .Item("10B").Exento = UmaExentos
                        .Item("10B").Gravado = .Item("10B").Total - UmaExentos
                    End If
                    ' Only captured amounts add to EX10; unlike key 10C, nothing is added to EXEN
                    ' here.
                    .Item("EX10").Total += .Item("10B").Exento
                End If
            End With
        Catch Exx As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & Exx.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is replaced, not added to, by Cap1 × SueldoDiario / 7 × 2; 3 hours at
    ''' SueldoDiario 350 give 300. Nothing happens when the key is not captured.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim Uma As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim UmaExentos As Double = Uma * 5
                    If .Item("10C").Total <> 0 Then
                        If mTRABAJADOR.SueldoDiario <= Uma Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            'Mucho cuidado con esta validacion 
                            'Para la Prestacion CM esta validacion debe dejarse en 2 para asi poder hacer la validacion correcta
                            'para no artimetizar mas la logica se tuvo que dejar asi, sin embargo, esto puede afectar al concepto 10
                            '17 y 18.
                            If (.Item("10C").Total / 2) <= UmaExentos Then
                                .Item("10C").Exento = (.Item("10C").Total / 2)
                                .Item("10C").Gravado = (.Item("10C").Total / 2)
                            Else
                                .Item("10C").Exento = UmaExentos
                                .Item("10C").Gravado = .Item("10C").Total - UmaExentos
                            End If

                            'REGLA AGREGADA PARA LAS PSL
                            If (.Item("10").Exento + .Item("17").Exento + .Item("18").Exento) > UmaExentos Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' The Exento goes to both EX10 and EXEN. p_10_HORAS_EXTRAS_ clears EX10 at
                        ' its start, so a 10C Exento added here before that method runs is dropped
                        ' from EX10 but stays in EXEN.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += +.Item("10C").Exento
                    End If
                End If
            End With
        Catch Exx As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & Exx.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount becomes both Total and Gravado; Exento is not changed, and when the key is
    ''' not captured nothing is written.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Uma As Double = IIf(.Item("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("11A").Capturado Then 'horas dobles capturadas
                    .Item("11A").Total = .Item("11A").Cap1
                    .Item("11A").Gravado = .Item("11A").Cap1
                End If
            End With
        Catch Exx As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & Exx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total becomes Cap1 days × SueldoDiario when Cap1 is non-zero, and Cap2 is then added on
    ''' every call; when Cap1 is 0, Total is not reset first, so Cap2 adds to its existing value.
    ''' Cap1 2, SueldoDiario 400 and Cap2 150 give 950, which also goes to PGR1 and is entirely
    ''' Gravado.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch exx As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & exx.Message)
        End Try
    End Function

End Class
