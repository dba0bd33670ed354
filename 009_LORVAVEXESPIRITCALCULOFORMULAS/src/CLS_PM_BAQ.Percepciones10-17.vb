' Computes a worker's pay for overtime, worked holidays, rest days, fixed overtime and several
' captured perceptions, and writes the results into the concept collection under string codes.
' p_10_HORAS_EXTRAS_ is the main path. It merges time entries by week, then for each week runs the
' double-hour, triple-hour, holiday, rest-day and fixed-overtime helpers in that order. Each
' helper returns an array holding the pay and its exempt part, and the caller credits that exempt
' part against a weekly budget of five base days. The base daily amount comes from gPARAMS02, as
' UMA or minimum wage. The other public methods each fill a single concept, and every method
' reports errors through a message box instead of rethrowing.
#Region "Imports"

Imports MINETRA.ESPIRIT.MOD_NOMINASc.CLS_COLLECTION_CONCEPTOS
Imports MINETRA.ESPIRIT.CLS_COLLECTION_PERCEPCIONES
Imports MINETRA.ESPIRIT.CLS_SALDOS_COLLECTION
Imports System.Math
Imports MINETRA.ESPIRIT
Imports MINETRA.ESPIRIT.CLS_COLLECTION_JUBILADOS
Imports MINETRA.ESPIRIT.MOD_GLOBAL.gCURRENT
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.ESPIRIT.CLS_COLLECTION_DEDUCCIONES
Imports System.Windows.Forms
Imports MINETRA.ESPIRIT.CLS_COLLECTION_IMPUESTOS
Imports MINETRA.ESPIRIT.CLS_COLLECTION_VACIONES
Imports MINETRA.ESPIRIT.MOD_GLOBAL.gSelect
Imports MINETRA.ESPIRIT.MOD_GLOBAL.gInsert

#End Region

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO
    ''' <summary>
    ''' Only concepts 10, EX10 and 11 are zeroed here. Concepts 17, 18, 10C, PGR1, EX17, EX18 and
    ''' EXEN are added onto whatever they already hold, so running this twice, or after
    ''' p_17_FESTIVOTRABAJADO_, stacks the amounts. When mCONCEPTOSHrs is Nothing nothing changes.
    ''' An exception shows a message and keeps every update made up to that point.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                With mCONCEPTOS
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim HoraDoble_ACUM As Double = 0
                    Dim x_THE As CLS_TIEMPoEXTRA
                    Dim xTIEMPoEXTRA As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim i As Integer
                    Dim tmpTiempoExtra As CLS_TIEMPoEXTRA
                    Dim SemanaAnterior As Integer

                    i = 0
                    ' The first pass merges consecutive entries that share a Semana into one
                    ' summed entry keyed by the week number as text. A new entry starts whenever
                    ' the week differs from the previous entry's week. i counts the raw entries,
                    ' not the weeks.
                    For Each x_THE In mCONCEPTOSHrs
                        i += 1

                        If x_THE.Semana <> SemanaAnterior Then
                            tmpTiempoExtra = New CLS_TIEMPoEXTRA
                            tmpTiempoExtra.ClaveConcepto = x_THE.Semana.ToString

                        Else
                            tmpTiempoExtra = xTIEMPoEXTRA.Item(x_THE.Semana.ToString)

                        End If
                        tmpTiempoExtra.DescansoActuales += x_THE.DescansoActuales
                        tmpTiempoExtra.DescansoAnteriores += x_THE.DescansoAnteriores
                        tmpTiempoExtra.DescansoTotal += x_THE.DescansoTotal
                        tmpTiempoExtra.FestivoActual += x_THE.FestivoActual
                        tmpTiempoExtra.FestivoAnteriores += x_THE.FestivoAnteriores
                        tmpTiempoExtra.FestivoTotal += x_THE.FestivoTotal
                        tmpTiempoExtra.HorasExtraActuales += x_THE.HorasExtraActuales
                        tmpTiempoExtra.HorasExtraAnteriores += x_THE.HorasExtraAnteriores
                        tmpTiempoExtra.HorasExtraTotales += x_THE.HorasExtraTotales
                        tmpTiempoExtra.HorasExtra_fijas += x_THE.HorasExtra_fijas
                        ' The merged week counts as truncated if any one of its entries is
                        ' truncated.
                        tmpTiempoExtra.IsSemanaTrunca = tmpTiempoExtra.IsSemanaTrunca Or x_THE.IsSemanaTrunca

                        tmpTiempoExtra.ClavePeriodo = x_THE.ClavePeriodo
                        tmpTiempoExtra.Semana = x_THE.Semana
                        ' A continuing week reuses the object already in the collection, so this
                        ' check keeps it from being added a second time.
                        If Not xTIEMPoEXTRA.Contains(tmpTiempoExtra) Then xTIEMPoEXTRA.Add(tmpTiempoExtra)
                        SemanaAnterior = x_THE.Semana

                    Next
                    ' Reset so that the second pass treats its first grouped week as new.
                    SemanaAnterior = 0

                    Dim HoraDoble As Double
                    Dim HoraTriple As Double

                    ' The base daily amount is the UMA when concept 10 is flagged Exento_UMA, and
                    ' the minimum wage otherwise. Five times this amount is the weekly exempt
                    ' budget.
                    HoraDoble = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    For Each x_THE In xTIEMPoEXTRA

                        ' HoraTriple is the exempt budget left for the current week. It is
                        ' recomputed at each grouped entry and then drawn down by doubles,
                        ' holidays, rest days and fixed overtime, in that order. Example: a base
                        ' of 100 gives a budget of 500.
                        HoraTriple = HoraDoble * 5

                        ' HoraDoble_ACUM holds the exempt amount already counted this week and is
                        ' passed to each helper for its own cap check. It is cleared when the week
                        ' changes.
                        If x_THE.Semana <> SemanaAnterior Then
                            HoraDoble_ACUM = 0
                        End If

                        Dim HORAS_DOBLES As Double, Horas As Double, DIAS As Double
                        Dim TOPE_HORAS_DOBLES As Integer
                        '************************' DOBLES *********************************************

                        DIAS = i
                        TOPE_HORAS_DOBLES = 18
                        Horas = x_THE.HorasExtraActuales
                        ' At most 18 hours in the week are paid as doubles. Example: 20 hours
                        ' gives 18 double hours and 2 remaining.
                        HORAS_DOBLES = IIf(Horas > TOPE_HORAS_DOBLES, TOPE_HORAS_DOBLES, Horas)
                        Horas = Horas - HORAS_DOBLES
                        Horas = IIf(Horas <= 0, 0, Horas)

                        ' Each grouped entry is checked against its own truncated-week flag.
                        If Not x_THE.IsSemanaTrunca Then
                            Dim matrizHrsDblsEx() As Double
                            ' Index 0 of the result is the full pay and index 1 is the exempt
                            ' part, already clamped against HoraDoble_ACUM inside the helper.
                            matrizHrsDblsEx = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HORAS_DOBLES, _
                                                                      0, DIAS, HoraDoble_ACUM, .Item("10").Exento_UMA)

                            .Item("10").Cap1 += x_THE.HorasExtraDobles
                            .Item("10").Total += matrizHrsDblsEx(0)
                            HoraDoble_ACUM += matrizHrsDblsEx(1)

                            Dim Cantidad As Double
                            Cantidad = matrizHrsDblsEx(1)
                            ' The exemption credited is the smaller of the helper's exempt amount
                            ' and the budget left. Example: with a budget of 500, an exempt amount
                            ' of 300 credits 300 and leaves 200. An exempt amount of 600 credits
                            ' 500 and leaves 0.
                            If Cantidad >= HoraTriple Then
                                .Item("EX10").Total += HoraTriple
                                .Item("10").Exento += HoraTriple
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                HoraTriple = 0
                            Else
                                .Item("EX10").Total += matrizHrsDblsEx(1)
                                .Item("10").Exento += matrizHrsDblsEx(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                HoraTriple -= matrizHrsDblsEx(1)
                                HoraTriple = IIf(HoraTriple <= 0, 0, HoraTriple)
                            End If

                            '*************************** TRIPLES **************************************
                            HORAS_DOBLES = IIf(x_THE.HorasExtraActuales > TOPE_HORAS_DOBLES, x_THE.HorasExtraActuales - TOPE_HORAS_DOBLES, 0)
                            Horas = Horas - HORAS_DOBLES
                            Horas = IIf(Horas <= 0, 0, Horas)

                            Dim matrizHrsTrplssEx() As Double
                            ' Triples get no exemption: Exento of 11 is forced to 0, and the
                            ' triple pay is also added to PGR1 through index 2.
                            matrizHrsTrplssEx = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HORAS_DOBLES)

                            .Item("11").Cap1 += x_THE.HorasExtraTriples
                            .Item("11").Total += matrizHrsTrplssEx(0)
                            .Item("PGR1").Total += matrizHrsTrplssEx(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '*************************'FESTIVOS*****************************************

                            Dim matrizFest() As Double
                            ' Holiday pay uses the week's FestivoActual days. Its cap check
                            ' already sees the exempt amount from the doubles inside
                            ' HoraDoble_ACUM.
                            matrizFest = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, x_THE.FestivoActual, _
                                                    0, DIAS, HoraDoble_ACUM, .Item("17").Exento_UMA)

                            .Item("17").Cap1 = .Item("17").Cap1 + x_THE.FestivoActual
                            .Item("17").Total = .Item("17").Total + matrizFest(0)
                            HoraDoble_ACUM = HoraDoble_ACUM + matrizFest(1)

                            Dim Cantidad_Festivo As Double
                            Cantidad_Festivo = matrizFest(1)

                            ' The draw on the budget works as for doubles, but only while budget
                            ' is left. The third branch is reached only when the budget is zero,
                            ' and there it refreshes Gravado without crediting any exemption.
                            ' Example: a budget of 200 with a holiday exempt amount of 250 adds
                            ' 200 to EX17.
                            If Cantidad_Festivo >= HoraTriple And HoraTriple > 0 Then
                                .Item("EX17").Total += HoraTriple
                                .Item("17").Exento += HoraTriple
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                HoraTriple = 0
                            ElseIf Cantidad_Festivo > 0 And HoraTriple > 0 And Cantidad_Festivo < HoraTriple Then
                                .Item("EX17").Total += matrizFest(1)
                                .Item("17").Exento += matrizFest(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                HoraTriple = HoraTriple - matrizFest(1)
                                HoraTriple = IIf(HoraTriple <= 0, 0, HoraTriple)
                            ElseIf .Item("17").Total <> 0 And Cantidad_Festivo > 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If

                            '*************************************************************************
                            '*************************'DESCANSOS**************************************
                            Dim matrizDescans() As Double
                            ' Rest-day pay uses DescansoActuales. This helper's cap scales with
                            ' DIAS, the raw entry count.
                            matrizDescans = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, x_THE.DescansoActuales, _
                                                    0, DIAS, HoraDoble_ACUM, .Item("18").Exento_UMA)

                            .Item("18").Cap1 = .Item("18").Cap1 + x_THE.DescansoActuales
                            .Item("18").Total = .Item("18").Total + matrizDescans(0)
                            HoraDoble_ACUM = HoraDoble_ACUM + matrizDescans(1)
                            Dim Cantidad_Descanso As Double
                            Cantidad_Descanso = matrizDescans(1)

                            ' Only the part of the weekly budget that the holiday step left can be
                            ' credited here.
                            If Cantidad_Descanso >= HoraTriple And HoraTriple > 0 Then
                                .Item("EX18").Total += HoraTriple
                                .Item("18").Exento += HoraTriple
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                HoraTriple = 0
                            ElseIf Cantidad_Descanso > 0 And HoraTriple > 0 And Cantidad_Descanso < HoraTriple Then
                                .Item("EX18").Total += matrizDescans(1)
                                .Item("18").Exento += matrizDescans(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                HoraTriple = HoraTriple - matrizDescans(1)
                                HoraTriple = IIf(HoraTriple <= 0, 0, HoraTriple)
                            ' Matches when this week has a rest day exemption but no budget
                            ' is left. The budget stays cleared.
                            ElseIf .Item("18").Total <> 0 And Cantidad_Descanso > 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                HoraTriple = 0
                            End If

                            '*************************************************************************
                            '*************************'HORAS EXTRAS FIJAS*****************************************
                            Dim matrizHrsExtraFijas() As Double
                            ' Fixed overtime has its own helper. Its exemption is credited to EX10
                            ' together with the doubles, but it is recorded in Exento of 10C.
                            matrizHrsExtraFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, x_THE.HorasExtra_fijas, _
                                                                   0, DIAS, HoraDoble_ACUM, .Item("10C").Exento_UMA)

                            .Item("10C").Cap1 = .Item("10C").Cap1 + x_THE.HorasExtra_fijas
                            .Item("10C").Total = .Item("10C").Total + matrizHrsExtraFijas(0)
                            HoraDoble_ACUM = HoraDoble_ACUM + matrizHrsExtraFijas(1)

                            Dim Cantidad_Extras_Fijas As Double
                            Cantidad_Extras_Fijas = matrizHrsExtraFijas(1)

                            If Cantidad_Extras_Fijas >= HoraTriple And HoraTriple > 0 Then
                                .Item("EX10").Total += HoraTriple
                                .Item("10C").Exento += HoraTriple
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                HoraTriple = 0
                            ElseIf Cantidad_Extras_Fijas > 0 And HoraTriple > 0 And Cantidad_Extras_Fijas < HoraTriple Then
                                .Item("EX10").Total += matrizHrsExtraFijas(1)
                                .Item("10C").Exento += matrizHrsExtraFijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                HoraTriple = HoraTriple - matrizHrsExtraFijas(1)
                                HoraTriple = IIf(HoraTriple <= 0, 0, HoraTriple)
                            ' This last branch also accepts a zero amount, so a nonzero 10C total
                            ' gets its Gravado refreshed even in a week with no fixed hours.
                            ElseIf .Item("10C").Total <> 0 And Cantidad_Extras_Fijas >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                HoraTriple = 0
                            End If


                            ' SemanaAnterior advances only for entries that are not truncated, so
                            ' a truncated entry never becomes the previous week for the reset
                            ' check.
                            SemanaAnterior = x_THE.Semana
                        End If
                    Next
                    ' EXEN receives the three exempt accumulators. EX17 and EX18 were not zeroed
                    ' at the start, so any value they held before is added as well.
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
    ''' Returns five slots: 0 is the pay, 1 is the exempt part, 2 is the taxable part, and 3 is the
    ''' running exempt total for the week. When Horas is zero or less, every slot is 0. After an
    ''' exception it shows a message and returns Nothing, so the caller's indexing then fails into
    ''' the caller's own catch.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim retorno(4) As Double
        Try
            With mTRABAJADOR
                Dim TopeMaxExento As Double
                If Horas > 0 Then


                    Dim SalarioBase As Double = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' The cap is five base days, or ten when the period category starts with "Q".
                    ' Example: a base of 100 gives 500 or 1000.
                    Dim DiasPorSemana As Double = CDbl(IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5))
                    TopeMaxExento = SalarioBase * DiasPorSemana

                    ' The hourly rate is the daily wage divided by 8, then doubled. Example: a
                    ' wage of 400 and 9 hours gives 50 × 2 × 9 = 900.
                    retorno(0) = ((.SueldoDiario / 8) * 2) * Horas

                    ' A wage at or below the minimum makes all of the pay exempt, and index 2
                    ' stays 0. Otherwise half the pay is exempt up to the cap and the rest is
                    ' taxable. Example: 900 pay with a 500 cap gives 450 exempt and 450 taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        retorno(1) = retorno(0)
                        retorno(3) = retorno(0)
                    ElseIf (retorno(0) / 2) <= TopeMaxExento Then

                        retorno(1) = retorno(0) / 2
                        retorno(2) = retorno(0) / 2
                        retorno(3) = retorno(0) / 2

                    Else

                        retorno(1) = TopeMaxExento
                        retorno(2) = retorno(0) - TopeMaxExento
                        retorno(3) = TopeMaxExento

                    End If

                    ' The exemption is clamped again against what the week has already used.
                    ' Continuing the example, AcumEx 100 + 450 exceeds 500, so the exempt part
                    ' becomes 400 and index 3 becomes 500. Index 2 keeps the earlier split, and
                    ' the exempt part never goes below 0.
                    If AcumEx + retorno(3) > TopeMaxExento Then
                        retorno(1) = TopeMaxExento - AcumEx
                        If retorno(1) < 0 Then
                            retorno(1) = 0
                        End If
                        retorno(3) = TopeMaxExento
                    Else
                        retorno(3) = AcumEx + retorno(3)
                    End If
                End If

                SUB_HORAS_EXTRAS_DOBLES_P_ = retorno

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple pay is the daily wage divided by 8, times 3, times the hours. Example: a wage of 400
    ''' and 2 hours gives 300. Index 2 mirrors the pay for the caller's PGR1, and index 1 stays 0,
    ''' so there is no exemption.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim retorno(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    retorno(0) = ((.SueldoDiario / 8) * 3) * Horas
                    retorno(2) = retorno(0)
                    retorno(2) = retorno(0)
                End If
                SUB_HORAS_EXTRAS_TRIPLES_01_ = retorno

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays each day at twice the daily wage and splits the pay into exempt and taxable parts in
    ''' the same way as the double-hour helper.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim retorno(4) As Double
        Try


            With mTRABAJADOR
                Dim TopeMaxExento As Double

                If Dias > 0 Then
                    Dim SalarioBase As Double = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' The day count is rounded up to whole days for the cap: 1.5 becomes 2 and 2
                    ' stays 2. The cap is then base × 5 × that count. Example: a base of 100 with
                    ' 1.5 days gives a cap of 1000.
                    nExentos = CDbl(IIf(Dias - Convert.ToDouble(Decimal.Truncate(Dias)) > 0, (Decimal.Truncate(Dias)) + 1, Decimal.Truncate(Dias)))

                    TopeMaxExento = SalarioBase * 5 * nExentos

                    retorno(0) = (.SueldoDiario * 2) * Dias

                    ' The minimum-wage, half-exempt and weekly-clamp rules here match
                    ' SUB_HORAS_EXTRAS_DOBLES_P_.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        retorno(1) = retorno(0)
                        retorno(3) = retorno(0)
                    ElseIf (retorno(0) / 2) <= TopeMaxExento Then

                        retorno(1) = retorno(0) / 2
                        retorno(2) = retorno(0) / 2
                        retorno(3) = retorno(0) / 2

                    Else

                        retorno(1) = TopeMaxExento
                        retorno(2) = retorno(0) - TopeMaxExento
                        retorno(3) = TopeMaxExento

                    End If

                    If AcumEx + retorno(3) > TopeMaxExento Then
                        retorno(1) = TopeMaxExento - AcumEx
                        If retorno(1) < 0 Then
                            retorno(1) = 0
                        End If
                        retorno(3) = TopeMaxExento
                    Else
                        retorno(3) = AcumEx + retorno(3)
                    End If

                End If

                SUB_FESTIVO_ = retorno

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like SUB_FESTIVO_, except that the cap uses the caller's nExentos as given instead of
    ''' deriving it from Dias. With nExentos at 0, the cap is 0, so a worker above the minimum wage
    ''' gets an exempt part of 0 and all of the pay is taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim retorno(4) As Double
        Try
            With mTRABAJADOR
                Dim TopeMaxExento As Double
                If Dias > 0 Then


                    ' Example: a base of 100 and nExentos of 3 give a cap of 1500.
                    TopeMaxExento = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                    retorno(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        retorno(1) = retorno(0)
                        retorno(3) = retorno(0)
                    ElseIf (retorno(0) / 2) <= TopeMaxExento Then

                        retorno(1) = retorno(0) / 2
                        retorno(2) = retorno(0) / 2
                        retorno(3) = retorno(0) / 2

                    Else

                        retorno(1) = TopeMaxExento
                        retorno(2) = retorno(0) - TopeMaxExento
                        retorno(3) = TopeMaxExento

                    End If

                    If AcumEx + retorno(3) > TopeMaxExento Then
                        retorno(1) = TopeMaxExento - AcumEx
                        If retorno(1) < 0 Then
                            retorno(1) = 0
                        End If
                        retorno(3) = TopeMaxExento
                    Else
                        retorno(3) = AcumEx + retorno(3)
                    End If


                End If
                SUB_DESCANSO_ = retorno

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses an hourly rate of the daily wage divided by 7 and a flat cap of five base days. There
    ''' is no weekly clamp step, so AcumEx, the period and nExentos do not change the result, and
    ''' index 3 holds only this call's exempt part. Example: a wage of 350 and 4 hours gives 400
    ''' pay, of which 200 is exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim retorno(4) As Double
        Try

            With mTRABAJADOR
                Dim TopeMaxExento As Double

                If Horas > 0 Then
                    TopeMaxExento = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    retorno(0) = ((.SueldoDiario / 7) * 2) * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        retorno(1) = retorno(0)
                        retorno(3) = retorno(0)
                    ElseIf (retorno(0) / 2) <= TopeMaxExento Then

                        retorno(1) = retorno(0) / 2
                        retorno(2) = retorno(0) / 2
                        retorno(3) = retorno(0) / 2

                    Else

                        retorno(1) = TopeMaxExento
                        retorno(2) = retorno(0) - TopeMaxExento
                        retorno(3) = TopeMaxExento

                    End If

                End If
                SUB_HORAS_EXTRAS_FIJAS_P_ = retorno
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When the concept is captured, Cap1 hours are paid at triple the hourly rate, which is the
    ''' daily wage divided by 8. Example: a wage of 400 and 2 hours gives 300. When it is not
    ''' captured, Total keeps its current value. The amount is always fully taxable.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("11A").Capturado Then
                    .Item("11A").Total = (CDbl(mTRABAJADOR.SueldoDiario) / 8) * 3 * .Item("11A").Cap1
                End If
                .Item("11A").Exento = 0
                .Item("11A").Gravado = .Item("11A").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Pays Cap1 shifts at twice the daily wage. Example: 2 shifts at a wage of 400 give 1600. A
    ''' captured entry with Cap1 at 0 falls back to Cap2 as a fixed amount, and then to 0. The
    ''' result is fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A captured Cap1 is copied into Total, and an entry that is not captured keeps its previous
    ''' Total. The whole amount is taxable.
    ''' </summary>
    Public Function p_15B_Tarjeta_One_Card_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Follows the same rule as p_15B: a captured Cap1 becomes Total, and the result is fully
    ''' taxable.
    ''' </summary>
    Public Function p_15C_Beneficios_Sociales_Sindicales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Total is Cap1 days at twice the daily wage plus Cap2 as an extra amount, and it is also
    ''' added to PGR1. Here the base is chosen by AplicaUma = "SI", not by Exento_UMA. EX17 is
    ''' overwritten, not added to.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim TopeMaxExento As Double
                TopeMaxExento = CDbl(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                ' Half of Total is exempt, capped at five base days when there are fewer than 2
                ' days and at ten otherwise. Example: 3 days at a wage of 400 give 2400, half is
                ' 1200, and a base of 100 caps it at 1000.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > TopeMaxExento * 5 Then
                        .Item("17").Exento = TopeMaxExento * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2

                    End If
                Else
                    If .Item("17").Total / 2 > TopeMaxExento * 10 Then
                        .Item("17").Exento = TopeMaxExento * 10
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
End Class
