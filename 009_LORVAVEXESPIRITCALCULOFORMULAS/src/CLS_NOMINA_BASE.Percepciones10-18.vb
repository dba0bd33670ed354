' Computes one worker's overtime and premium-pay concepts for a period and writes Total, Exento
' and Gravado into the concept collection entries keyed by code. p_10_HORAS_EXTRAS_ first merges
' the overtime records by week. It then splits each week's hours into double and triple hours and
' spends one weekly exempt allowance across concepts 10, 11, 17, 18 and 10C, in that order, before
' adding the EX totals into EXEN. The private helpers each return an array of gross amount,
' exempt, taxed and running exempt, and the caller reads these by index. p_15, p_17 and p_18
' compute their concepts directly from the captured Cap1 and Cap2 values, and every method reports
' exceptions in a message box instead of raising them.
Imports System.Data.SqlClient
Imports LORVAVEX.Base_de_Datos

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO

    '-------------------------------------------------------
    'CALCULO DE LOS EXTRAS ( HRS DOBLES, HRS TRIPLES )
    '
    '*************************************************************
    Public Overridable Function p_10_HORAS_EXTRAS_(
                                            ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' With no overtime records the method leaves before any concept is reset, and it returns
        ' Nothing, as it does on every path.
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            '**********************************************************
            Dim nPERIODO As CLS_PERIODO = mPERIODO
            Dim nCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '**********************************************************
            nCONCEPTOS("10").Total = 0
            nCONCEPTOS("EX10").Total = 0
            nCONCEPTOS("11").Total = 0
            Dim nMtoDistrExento As Double = 0
            Dim mTIEMPOEXTRA As CLS_TIEMPoEXTRA
            Dim mTieXtra As CLS_TIEMPoEXTRA = Nothing
            Dim mTIEMPOEXTRA_COLL As New CLS_TIEMPoEXTRA_COLLECTION
            ' nSemana holds the week of the previous record. nSemanaTotal counts raw input
            ' records, not distinct weeks, and later scales the descanso exempt cap.
            Dim nSemana As Integer = 0
            Dim nSemanaTotal As Integer = 0
            For Each mTIEMPOEXTRA In mCONCEPTOSHrs
                nSemanaTotal += 1
                ' A new accumulator is made only when the week differs from the previous record's
                ' week, so merging depends on records of one week arriving consecutively. The key
                ' is the week as a string, e.g. week 3 gives "3".
                If mTIEMPOEXTRA.Semana <> nSemana Then
                    mTieXtra = New CLS_TIEMPoEXTRA
                    mTieXtra.ClaveConcepto = CType(mTIEMPOEXTRA.Semana, Integer).ToString
                Else
                    mTieXtra = mTIEMPOEXTRA_COLL(CType(mTIEMPOEXTRA.Semana, Integer).ToString)
                End If

                mTieXtra.DescansoActuales += mTIEMPOEXTRA.DescansoActuales
                mTieXtra.DescansoAnteriores += mTIEMPOEXTRA.DescansoAnteriores
                mTieXtra.DescansoTotal += mTIEMPOEXTRA.DescansoTotal
                mTieXtra.FestivoActual += mTIEMPOEXTRA.FestivoActual
                mTieXtra.FestivoAnteriores += mTIEMPOEXTRA.FestivoAnteriores
                mTieXtra.FestivoTotal += mTIEMPOEXTRA.FestivoTotal
                mTieXtra.HorasExtraActuales += mTIEMPOEXTRA.HorasExtraActuales
                mTieXtra.HorasExtraAnteriores += mTIEMPOEXTRA.HorasExtraAnteriores
                mTieXtra.HorasExtraTotales += mTIEMPOEXTRA.HorasExtraTotales
                mTieXtra.HorasExtra_fijas += mTIEMPOEXTRA.HorasExtra_fijas
                ' A merged week counts as truncated if any one of its records is.
                mTieXtra.IsSemanaTrunca = mTieXtra.IsSemanaTrunca Or mTIEMPOEXTRA.IsSemanaTrunca


                mTieXtra.ClavePeriodo = mTIEMPOEXTRA.ClavePeriodo
                mTieXtra.Semana = mTIEMPOEXTRA.Semana
                ' The accumulator is added once, on the first record of its week. Later records of
                ' that week change the same object already held in the collection.
                If mTIEMPOEXTRA.Semana <> nSemana Then mTIEMPOEXTRA_COLL.Add(mTieXtra)
                nSemana = mTIEMPOEXTRA.Semana
            Next
            nSemana = 0
            ' The exempt basis comes from concept 10's Exento_UMA flag and is used for every
            ' concept in the loop below.
            Dim MontoExentoDiario As Double = CDbl(IIf(
                    nCONCEPTOS("10").Exento_UMA,
                    gPARAMS02.UMA_Diario,
                    gPARAMS02.SalarioMinimoDf))
            Dim MontoExentoMax As Double
            Dim nDiaMultipl As Double
            Dim SiExentos As Double

            For Each mTIEMPOEXTRA In mTIEMPOEXTRA_COLL

                ' A period category starting with "Q" gets 10 times the daily basis, others 5. For
                ' example, basis 100 gives a weekly allowance of 1000 or 500. The allowance is
                ' reset each week, and concepts 10, 17, 18 and 10C draw it down in that order, so
                ' earlier concepts consume it first.
                Dim nCatMultiplo As Integer = IIf(Mid(nPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                MontoExentoMax = MontoExentoDiario * nCatMultiplo
                ' nMtoDistrExento is the running exempt amount handed to the helpers as AcumEx. It
                ' resets when the week changes, and nSemana advances only for weeks that are not
                ' truncated.
                If mTIEMPOEXTRA.Semana <> nSemana Then
                    nMtoDistrExento = 0
                End If
                nDiaMultipl = nSemanaTotal

                ' The first 9 hours of a week count as double and the rest as triple. For example,
                ' 12 hours give 9 doubles and 3 triples, while 5 hours give 5 doubles and 0
                ' triples.
                Dim MdEx As Integer = 9
                mTIEMPOEXTRA.HorasExtraDobles += IIf(mTIEMPOEXTRA.HorasExtraActuales >= MdEx, MdEx, mTIEMPOEXTRA.HorasExtraActuales)
                mTIEMPOEXTRA.HorasExtraTriples += IIf(mTIEMPOEXTRA.HorasExtraActuales >= MdEx, mTIEMPOEXTRA.HorasExtraActuales - MdEx, 0)

                ' Truncated weeks still get the double/triple split, but no amount or exemption is
                ' posted for them.
                If Not mTIEMPOEXTRA.IsSemanaTrunca Then
                    Dim resultado1() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.HorasExtraDobles, 0, nSemanaTotal, nMtoDistrExento, nCONCEPTOS("10").Exento_UMA)
                    nCONCEPTOS("10").Cap1 += mTIEMPOEXTRA.HorasExtraDobles
                    nCONCEPTOS("10").Total += resultado1(0)
                    ' Element 3 from the helper already includes the AcumEx passed in, or equals
                    ' the cap, and that whole figure is added to the running amount.
                    nMtoDistrExento += resultado1(3)

                    SiExentos = resultado1(1)
                    ' When the reported exempt part reaches the remaining allowance, only the
                    ' remainder is exempt and the allowance is spent. Gravado is recomputed from
                    ' the running Total, so it stays Total minus Exento across weeks.
                    If SiExentos >= MontoExentoMax Then
                        nCONCEPTOS("EX10").Total += MontoExentoMax
                        nCONCEPTOS("10").Exento += MontoExentoMax
                        nCONCEPTOS("10").Gravado = nCONCEPTOS("10").Total - nCONCEPTOS("10").Exento
                        MontoExentoMax = 0
                    Else
                        nCONCEPTOS("EX10").Total += resultado1(1)
                        nCONCEPTOS("10").Exento += resultado1(1)
                        nCONCEPTOS("10").Gravado = nCONCEPTOS("10").Total - nCONCEPTOS("10").Exento

                        MontoExentoMax -= resultado1(1)
                        MontoExentoMax = CDbl(IIf(MontoExentoMax <= 0, 0, MontoExentoMax))

                    End If

                    ' Triple hours are fully taxed: their Exento is forced to 0 every week.
                    Dim resultado2() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPOEXTRA.HorasExtraTriples)
                    nCONCEPTOS("11").Cap1 += mTIEMPOEXTRA.HorasExtraTriples
                    nCONCEPTOS("11").Total += resultado2(0)
                    nCONCEPTOS("11").Exento = 0
                    nCONCEPTOS("11").Gravado = nCONCEPTOS("11").Total - nCONCEPTOS("11").Exento

                    ' SUB_FESTIVO_ recomputes its own day count from Dias, so the nDiaMultipl
                    ' passed here does not change its cap.
                    Dim resultado3() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.FestivoActual, 0, nDiaMultipl, nMtoDistrExento, nCONCEPTOS("17").Exento_UMA)
                    nCONCEPTOS("17").Cap1 += mTIEMPOEXTRA.FestivoActual
                    nCONCEPTOS("17").Total += resultado3(0)
                    nMtoDistrExento += resultado3(3)

                    SiExentos = resultado3(1)
                    ' This branch is also taken when the allowance is already 0. In that case, if
                    ' the concept has a total, only Gravado is refreshed, because the += 0 lines
                    ' add nothing.
                    If SiExentos >= MontoExentoMax Then
                        If MontoExentoMax > 0 Then
                            nCONCEPTOS("EX17").Total += MontoExentoMax
                            nCONCEPTOS("17").Exento += MontoExentoMax
                            nCONCEPTOS("17").Gravado = nCONCEPTOS("17").Total - nCONCEPTOS("17").Exento
                            MontoExentoMax = 0
                        ElseIf nCONCEPTOS("17").Total <> 0 Then
                            nCONCEPTOS("EX17").Total += 0
                            nCONCEPTOS("17").Exento += 0
                            nCONCEPTOS("17").Gravado = nCONCEPTOS("17").Total - nCONCEPTOS("17").Exento
                            MontoExentoMax = 0
                        End If
                    ElseIf SiExentos <> 0 Then
                        nCONCEPTOS("EX17").Total += SiExentos
                        nCONCEPTOS("17").Exento += SiExentos
                        nCONCEPTOS("17").Gravado = nCONCEPTOS("17").Total - nCONCEPTOS("17").Exento

                        MontoExentoMax -= SiExentos
                        MontoExentoMax = IIf(MontoExentoMax <= 0, 0, MontoExentoMax)

                    ElseIf nCONCEPTOS("17").Total <> 0 And SiExentos >= 0 Then
                        nCONCEPTOS("EX17").Total += 0
                        nCONCEPTOS("17").Exento += 0
                        nCONCEPTOS("17").Gravado = nCONCEPTOS("17").Total - nCONCEPTOS("17").Exento
                        MontoExentoMax = 0
                    End If

                    ' The descanso cap is multiplied by nDiaMultipl, which is the count of raw
                    ' input records.
                    Dim resultado4() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.DescansoActuales, 0, nDiaMultipl, nMtoDistrExento, nCONCEPTOS("18").Exento_UMA)
                    nCONCEPTOS("18").Cap1 += mTIEMPOEXTRA.DescansoActuales
                    nCONCEPTOS("18").Total += resultado4(0)
                    nMtoDistrExento += resultado4(3)

                    SiExentos = resultado4(1)
                    ' Unlike concept 17, both exempt branches here require some allowance to
                    ' remain.
                    If SiExentos >= MontoExentoMax And MontoExentoMax > 0 Then
                        nCONCEPTOS("EX18").Total += MontoExentoMax
                        nCONCEPTOS("18").Exento += MontoExentoMax
                        nCONCEPTOS("18").Gravado = nCONCEPTOS("18").Total - nCONCEPTOS("18").Exento
                        MontoExentoMax = 0
                    ElseIf SiExentos > 0 And MontoExentoMax > 0 And SiExentos < MontoExentoMax Then
                        nCONCEPTOS("EX18").Total += resultado4(1)
                        nCONCEPTOS("18").Exento += resultado4(1)
                        nCONCEPTOS("18").Gravado = nCONCEPTOS("18").Total - nCONCEPTOS("18").Exento

                        MontoExentoMax -= resultado4(1)
                        MontoExentoMax = CDbl(IIf(MontoExentoMax <= 0, 0, MontoExentoMax))

                    ElseIf nCONCEPTOS("18").Total <> 0 And SiExentos >= 0 Then
                        nCONCEPTOS("EX18").Total += 0
                        nCONCEPTOS("18").Exento += 0
                        nCONCEPTOS("18").Gravado = nCONCEPTOS("18").Total - nCONCEPTOS("18").Exento
                        MontoExentoMax = 0
                    End If

                    ' Fixed hours post their exempt part to EX10, the same accumulator used by
                    ' concept 10.
                    Dim resultado5() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.HorasExtra_fijas, 0, nSemanaTotal, nMtoDistrExento, nCONCEPTOS("10C").Exento_UMA)
                    nCONCEPTOS("10C").Cap1 += mTIEMPOEXTRA.HorasExtra_fijas
                    nCONCEPTOS("10C").Total += resultado5(0)
                    ' For this concept the exempt amount in element 1 is accumulated, not the
                    ' running figure in element 3 that the other concepts use.
                    nMtoDistrExento += resultado5(1)
                    SiExentos = resultado5(1)
                    If SiExentos >= MontoExentoMax And MontoExentoMax > 0 Then
                        nCONCEPTOS("EX10").Total += MontoExentoMax
                        nCONCEPTOS("10C").Exento += MontoExentoMax
                        nCONCEPTOS("10C").Gravado = nCONCEPTOS("10C").Total - nCONCEPTOS("10C").Exento
                        MontoExentoMax = 0
                    ElseIf SiExentos > 0 And MontoExentoMax > 0 And SiExentos < MontoExentoMax Then
                        nCONCEPTOS("EX10").Total += resultado5(1)
                        nCONCEPTOS("10C").Exento += resultado5(1)
                        nCONCEPTOS("10C").Gravado = nCONCEPTOS("10C").Total - nCONCEPTOS("10C").Exento

                        MontoExentoMax -= resultado5(1)
                        MontoExentoMax = CDbl(IIf(MontoExentoMax <= 0, 0, MontoExentoMax))

                    ElseIf nCONCEPTOS("10C").Total <> 0 And SiExentos >= 0 Then
                        nCONCEPTOS("EX10").Total += 0
                        nCONCEPTOS("10C").Exento += 0
                        nCONCEPTOS("10C").Gravado = nCONCEPTOS("10C").Total - nCONCEPTOS("10C").Exento
                        MontoExentoMax = 0
                    End If


                    nSemana = mTIEMPOEXTRA.Semana
                End If
            Next
            ' EXEN receives the full EX totals. EX17 and EX18 are not reset by this method, so any
            ' value they held before the call is included.
            nCONCEPTOS("EXEN").Total += nCONCEPTOS("EX10").Total
            nCONCEPTOS("EXEN").Total += nCONCEPTOS("EX17").Total
            nCONCEPTOS("EXEN").Total += nCONCEPTOS("EX18").Total
        Catch ex As Exception
            ' On an exception, amounts posted before the failure stay in the collection.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a 5-element array: (0) gross pay, (1) exempt part, (2) taxed part, (3) running
    ''' exempt including AcumEx, capped at the limit. When Horas is 0 or less, every element is 0.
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
            Dim nTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim nPERIODO As CLS_PERIODO = mPERIODO

            Dim Resultado(4) As Double
            Dim nTotalExentos As Double
            If Horas > 0 Then
                Dim MontoExentoMax As Double = CDbl(
                    IIf(ExentoUMA,
                        gPARAMS02.UMA_Diario,
                        gPARAMS02.SalarioMinimoDf))

                ' The cap is the daily basis times 10 for "Q" categories and times 5 otherwise,
                ' matching the allowance in the caller.
                Dim nCatMultiplo As Double = IIf(Mid(nPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                nTotalExentos = MontoExentoMax * nCatMultiplo

                ' The hourly rate is the daily wage over 8, paid double. For example, a daily wage
                ' of 800 and 6 hours gives 800/8*2*6 = 1200.
                Resultado(0) = nTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                ' At or below the minimum wage the whole amount is exempt and the taxed part stays
                ' 0. Otherwise half is exempt, limited by the cap.
                If nTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)
                ElseIf Resultado(0) / 2 <= nTotalExentos Then
                    Resultado(1) = Resultado(0) / 2
                    Resultado(2) = Resultado(0) / 2
                    Resultado(3) = Resultado(0) / 2
                Else
                    ' For example, with 1200 gross and a cap of 500, half (600) exceeds the cap,
                    ' so 500 is exempt and 700 is taxed.
                    Resultado(1) = nTotalExentos
                    Resultado(2) = Resultado(0) - nTotalExentos
                    Resultado(3) = nTotalExentos
                End If

                ' The exempt part is trimmed to what the cap still allows after AcumEx. For
                ' example, with cap 500, AcumEx 200 and 500 exempt, this gives 300 exempt and a
                ' running total of 500. The taxed part in element 2 is not adjusted here.
                If AcumEx + Resultado(3) > nTotalExentos Then
                    Resultado(1) = nTotalExentos - AcumEx
                    Resultado(1) = If(Resultado(1) < 0, 0, Resultado(1))
                    Resultado(3) = nTotalExentos
                Else
                    Resultado(3) = AcumEx + Resultado(3)
                End If
            End If
            SUB_HORAS_EXTRAS_DOBLES_P_ = Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns a 4-element array whose gross and taxed elements both equal the daily wage over 8,
    ''' times 3, times the hours. The exempt element stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(
                            ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal Horas As Double) As Double()

        Try
            Dim nTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim Resultado(3) As Double
            If Horas > 0 Then
                Resultado(0) = nTRABAJADOR.SueldoDiario / 8 * 3 * Horas
                Resultado(2) = Resultado(0)
                Resultado(2) = Resultado(0)
            End If
            SUB_HORAS_EXTRAS_TRIPLES_01_ = Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    Private Function SUB_FESTIVO_(
                            ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal Dias As Double,
                            ByVal MontoAnterior As Double,
                            ByVal nExentos As Double,
                            ByVal AcumEx As Double,
                            ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim nTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR


            Dim Resultado(4) As Double
            If Dias > 0 Then
                Dim MontoExentoMax As Double = CDbl(
                        IIf(ExentoUMA,
                            gPARAMS02.UMA_Diario,
                            gPARAMS02.SalarioMinimoDf))
                Dim nTotalExentos As Double
                ' Dias is rounded up to whole days: 1.5 becomes 2 and 2 stays 2. The incoming
                ' nExentos value is replaced.
                nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                ' The cap is 5 times the daily basis per rounded day. For example, basis 100 and
                ' 1.5 days give 1000.
                nTotalExentos = MontoExentoMax * 5 * nExentos


                ' Pay is the daily wage doubled per day. The exempt split and the cumulative
                ' trimming follow the same rules as the double-hours helper.
                Resultado(0) = nTRABAJADOR.SueldoDiario * 2 * Dias
                If nTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)
                ElseIf Resultado(0) / 2 <= nTotalExentos Then
                    Resultado(1) = Resultado(0) / 2
                    Resultado(2) = Resultado(0) / 2
                    Resultado(3) = Resultado(0) / 2
                Else
                    Resultado(1) = nTotalExentos
                    Resultado(2) = Resultado(0) - nTotalExentos
                    Resultado(3) = nTotalExentos
                End If


                If AcumEx + Resultado(3) > nTotalExentos Then
                    Resultado(1) = nTotalExentos - AcumEx
                    Resultado(1) = If(Resultado(1) < 0, 0, Resultado(1))
                    Resultado(3) = nTotalExentos
                Else
                    Resultado(3) = AcumEx + Resultado(3)
                End If
            End If
            SUB_FESTIVO_ = Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    Private Function SUB_DESCANSO_(
                            ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal Dias As Double,
                            ByVal MontoAnterior As Double,
                            ByVal nExentos As Double,
                            ByVal AcumEx As Double,
                            ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim nTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim Resultado(4) As Double
            If Dias > 0 Then
                ' The basis times 5 is multiplied by the caller's nExentos, so the cap grows with
                ' that count. For example, basis 100 and 3 gives 1500.
                Dim MontoExentoMax As Double = CDbl(
                        IIf(ExentoUMA,
                            gPARAMS02.UMA_Diario,
                            gPARAMS02.SalarioMinimoDf)) * 5
                Dim nTotalExentos As Double
                nTotalExentos = MontoExentoMax * nExentos


                ' Pay is the daily wage doubled per day, with the same split and cumulative
                ' trimming as the festivo helper.
                Resultado(0) = nTRABAJADOR.SueldoDiario * 2 * Dias
                If nTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)
                ElseIf Resultado(0) / 2 <= nTotalExentos Then
                    Resultado(1) = Resultado(0) / 2
                    Resultado(2) = Resultado(0) / 2
                    Resultado(3) = Resultado(0) / 2
                Else
                    Resultado(1) = nTotalExentos
                    Resultado(2) = Resultado(0) - nTotalExentos
                    Resultado(3) = nTotalExentos
                End If

                If AcumEx + Resultado(3) > nTotalExentos Then
                    Resultado(1) = nTotalExentos - AcumEx
                    Resultado(1) = If(Resultado(1) < 0, 0, Resultado(1))
                    Resultado(3) = nTotalExentos
                Else
                    Resultado(3) = AcumEx + Resultado(3)
                End If
            End If
            SUB_DESCANSO_ = Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(
                            ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal Horas As Double,
                            ByVal MontoAnterior As Double,
                            ByVal nExentos As Integer,
                            ByVal AcumEx As Double,
                            ByVal ExentoUMA As Boolean) As Double()

        Try
            Dim nTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim Resultado(4) As Double
            If Horas > 0 Then
                Dim MontoExentoMax As Double = CDbl(
                    IIf(ExentoUMA,
                        gPARAMS02.UMA_Diario,
                        gPARAMS02.SalarioMinimoDf)) * 5

                ' The hourly rate here divides the daily wage by 7, not 8, and is paid double.
                Resultado(0) = nTRABAJADOR.SueldoDiario / 7 * 2 * Horas
                If nTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    Resultado(1) = Resultado(0)
                    Resultado(3) = Resultado(0)
                ElseIf Resultado(0) / 2 <= MontoExentoMax Then
                    Resultado(1) = Resultado(0) / 2
                    Resultado(2) = Resultado(0) / 2
                    Resultado(3) = Resultado(0) / 2
                Else
                    Resultado(1) = MontoExentoMax
                    Resultado(2) = Resultado(0) - MontoExentoMax
                    Resultado(3) = MontoExentoMax
                End If

            End If
            SUB_HORAS_EXTRAS_FIJAS_P_ = Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    Public Function _
          p_15_TURNOS_DOBLES_(
                        ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                ' When the concept is captured, Cap1 is a count of shifts paid at twice the daily
                ' wage; otherwise Cap2 is used as a fixed amount, and with neither set the total
                ' is 0. When it is not captured, Cap1 alone is used.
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
                ' Double shifts are fully taxed.
                .Item("15").Exento = 0

                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The basis is the daily UMA only when AplicaUma equals "SI"; any other value
                ' selects the minimum wage.
                Dim MontoExentoMax As Double = CDbl(
                    IIf(.Item("17").AplicaUma = "SI",
                        gPARAMS02.UMA_Diario,
                        gPARAMS02.SalarioMinimoDf))

                ' Cap1 days at double the daily wage plus Cap2 as an extra amount. For example,
                ' Cap1 1, a daily wage of 300 and Cap2 0 give 600.
                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                ' PGR1 accumulates with +=, so each call adds this total to it again.
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                ' Fewer than 2 days allow 5 times the basis, otherwise 10 times, and the exempt
                ' part is half the total up to that cap. For example, 600 with basis 100 gives
                ' min(300, 500) = 300 exempt and 300 taxed.
                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total / 2) > (MontoExentoMax * 5) Then
                        .Item("17").Exento = (MontoExentoMax * 5)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                Else
                    If (.Item("17").Total / 2) > (MontoExentoMax * 10) Then
                        .Item("17").Exento = (MontoExentoMax * 10)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                End If
                ' EX17 is overwritten here, whereas p_10_HORAS_EXTRAS_ adds to it.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim MontoExentoMax As Double = CDbl(
                    IIf(.Item("18").AplicaUma = "SI",
                        gPARAMS02.UMA_Diario,
                        gPARAMS02.SalarioMinimoDf))

                ' The total is recomputed only for captured concepts. Otherwise the Total already
                ' in the collection is kept and the exemption is derived from it.
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 Then
                        .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    Else
                        .Item("18").Total = 0
                    End If
                End If
                .Item("18").Exento = 0
                ' The same day-count caps as concept 17 apply: 5 times the basis below 2 days and
                ' 10 times from 2 days, on half the total.
                If .Item("18").Cap1 < 2 Then
                    If (.Item("18").Total / 2) > (MontoExentoMax * 5) Then
                        .Item("18").Exento = (MontoExentoMax * 5)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                Else
                    If (.Item("18").Total / 2) > (MontoExentoMax * 10) Then
                        .Item("18").Exento = (MontoExentoMax * 10)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                End If
                ' EX18 is overwritten with this concept's exempt amount, not added to.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

End Class
