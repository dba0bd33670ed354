' Computes payroll amounts for several perception concepts. Each method reads and writes the
' Total, Cap1, Exento and Gravado fields of entries in the concept collection, looked up by key. A
' captured value (Capturado) replaces the calculated one. Several methods add into shared
' accumulator entries (PGR1, PGR2, EXEN), so each one must run only once per calculation, and
' p_08A needs item "31" to be computed first. The overtime method groups time records into weeks
' and then draws exempt amounts for doubles, holidays, rest days and fixed hours from one exempt
' budget per week. Its private helpers return fixed-index Double arrays. Every method catches its
' own exceptions and shows them in a message box.
#Region "Imports"

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CrystalMaker.EngineInvert.Engine
Imports LORVAVEX.ESPIRIT.CrystalMaker.EngineInvert
Imports LORVAVEX.DATOS.CrystalMaker.DataInvert.Engine
Imports LORVAVEX.DATOS.CrystalMaker.DataInvert
Imports LORVAVEX.ESPIRIT.INVERT
Imports LORVAVEX.DATOS.SQLInvert.Engine
Imports LORVAVEX.DATOS
Imports System.Data.SqlClient
Imports System.Math

#End Region

#Region "Espacio de Nombres"
#End Region

#Region "Clase CLS_CRYSTAL_LORRITOR"
Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO
#Region "metodos"

#Region "Percepciones"

#Region "Dias"
    ''' <summary>
    ''' Takes the days value from one of three sources, in priority order: captured DPEND days, then
    ''' a captured 05 amount, and finally, for Operacion "N" only, days derived from dates in the
    ''' previous period. Days become money as days × SueldoDiario.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            With mCONCEPTOS
                ' Both totals are reset first, so any path that assigns nothing leaves zero. For
                ' example, a captured DPEND with Cap1 = 0 leaves 05 at zero.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' A captured DPEND wins over a captured 05, even when the 05 entry is also marked
                ' captured.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Cap1 of DPEND is read as a day count. With 3 days and SueldoDiario 300,
                        ' 05.Cap1 = 3 and 05.Total = 900.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        ' A captured 05 Cap1 is taken directly as an amount, not as days. 05.Cap1
                        ' stays as captured.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' Operacion is trimmed, so "N " also matches. Any other value leaves both
                    ' totals at zero.
                    If Operacion.Trim = "N" Then  ''tipo de nomina normal
                        'faltas 
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The date check is inclusive at both ends of the previous period. The
                            ' days are derived only when PercPeriodoAnt is zero and the last
                            ' movement is "A" or "R".
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' Counts calendar days from the movement date to the current
                                ' period start. For example, from the 10th to the 16th gives 6
                                ' days, and 6 × 300 = 1800.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the current period start gives a negative
                                ' difference, which is clamped to zero days.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' With PercPeriodoAnt zero and a blank UltimoMovimiento, the hire date
                            ' takes the place of the movement date, using the same inclusive
                            ' window and clamp.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If

                ' Whatever path was taken, concept 05 is treated as fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = (.Item("05").Total - .Item("05").Exento)
            End With

        Catch ex As Exception
            ' The exception is swallowed. Entries keep whatever values were written before the
            ' failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "06 Rembolso de Infonavit"
    ''' <summary>
    ''' A captured Cap1 replaces Total. Otherwise the Total already on the entry is kept. Either way
    ''' the whole amount is exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' Exento mirrors Total and Gravado is forced to zero, so Exento + Gravado = Total.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Compensacion de ISR (07)"
    ''' <summary>
    ''' A captured Cap1 replaces Total. The concept is fully taxable and is also added to the PGR1
    ''' accumulator.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' This is an addition, not an assignment, so a second call in the same calculation
                ' adds the amount to PGR1 twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0.0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
#End Region

#Region "08 Compensacion Extraordinaria"
    ''' <summary>
    ''' Same pattern as concept 07: a captured Cap1 replaces Total, the amount is added to PGR1, and
    ''' it is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                ' PGR1 is shared with concept 07 and the overtime method, so it holds their
                ' combined contributions.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset, then filled either from the captured Cap1 or as a base of 16 daily units
    ''' minus item 31's total. The result is added to PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                ' LoadKardexBasico is called on the worker before the concept values are read.
                mTRABAJADOR.LoadKardexBasico()

                Dim mSalario As Double
                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' IIf returns Object, hence the CDbl. AplicaUma must equal exactly "SI" to
                    ' pick the UMA. For example, a daily value of 200 gives a base of 3200.
                    mSalario = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' When item 31's total is zero, 08A stays at the zero set above. Otherwise,
                    ' for example, 3200 − 2500 = 700. Item 31 must already be computed when this
                    ' runs.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = (mSalario - .Item("31").Total)
                    End If
                End If
                ' PGR2 accumulates, so calling this twice adds 08A twice.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
#End Region

#Region "10 Horas Extras"
    ''' <summary>
    ''' Does nothing when mCONCEPTOSHrs is Nothing. First it merges time records into one aggregate
    ''' per week. Then, for each week not marked truncated, it prices double and triple hours,
    ''' holidays, rest days and fixed hours, granting exempt amounts from a weekly budget until the
    ''' budget runs out.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iExentos As Integer
            Dim AcumEx, nExentos As Double
            Dim Factor As Integer
            Dim Salario As Double
            Dim nRegistros As Double

            If Not mCONCEPTOSHrs Is Nothing Then
                With mPERIODO
                    With mCONCEPTOS
                        ' Only the totals of 10, EX10 and 11 are reset. The Cap1 and Exento of 10
                        ' and 11, and every field of 17, 18, 10C, EX17 and EX18, build on values
                        ' already on the entries.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        AcumEx = 0

                        Dim oHrxs As CLS_TIEMPoEXTRA
                        Dim oHrx As CLS_TIEMPoEXTRA
                        ' oColHrx holds the weekly aggregates keyed by the week number as text. k
                        ' counts the raw input records.
                        Dim oColHrx As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim Resultado(), Resultado1(), Resultado2(), Resultado3(), Resultado4() As Double
                        Dim Semana, k As Integer
                        Semana = 0
                        k = 0
                        ' Only adjacent records with the same Semana are merged. A week that
                        ' reappears after a different week starts a new aggregate under the same
                        ' key.
                        For Each oHrx In mCONCEPTOSHrs
                            k += 1
                            If oHrx.Semana <> Semana Then
                                oHrxs = New CLS_TIEMPoEXTRA
                                oHrxs.ClaveConcepto = oHrx.Semana.ToString
                            Else
                                ' Later records of the same week fetch the aggregate stored under
                                ' the week key and add their values into it.
                                oHrxs = oColHrx.Item(oHrx.Semana.ToString)
                            End If

                            oHrxs.DescansoActuales += oHrx.DescansoActuales
                            oHrxs.DescansoAnteriores += oHrx.DescansoAnteriores
                            oHrxs.DescansoTotal += oHrx.DescansoTotal

                            oHrxs.FestivoActual += oHrx.FestivoActual
                            oHrxs.FestivoAnteriores += oHrx.FestivoAnteriores
                            oHrxs.FestivoTotal += oHrx.FestivoTotal

                            oHrxs.HorasExtraActuales += oHrx.HorasExtraActuales
                            oHrxs.HorasExtraAnteriores += oHrx.HorasExtraAnteriores
                            oHrxs.HorasExtraTotales += oHrx.HorasExtraTotales

                            oHrxs.HorasExtra_fijas += oHrx.HorasExtra_fijas
                            ' One truncated record marks the whole week as truncated, and that
                            ' week is then skipped in the pricing loop.
                            oHrxs.IsSemanaTrunca = oHrxs.IsSemanaTrunca Or oHrx.IsSemanaTrunca

                            oHrxs.ClavePeriodo = oHrx.ClavePeriodo
                            oHrxs.Semana = oHrx.Semana

                            ' The aggregate is added only when it was created in this iteration,
                            ' after its first sums, so each run of a week is added once.
                            If oHrx.Semana <> Semana Then
                                oColHrx.Add(oHrxs)
                            End If

                            Semana = oHrx.Semana
                        Next

                        Semana = 0
                        ' The budget salary comes from item 10's Exento_UMA flag. Holidays, rest
                        ' days and fixed hours pass their own flags to their helpers, but they all
                        ' draw from this one budget.
                        Salario = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each oHrx In oColHrx
                            ' The factor is 10 for a category starting with "Q" and 5 otherwise.
                            ' The budget is recomputed for every week: for example, 200 × 5 =
                            ' 1000.
                            Factor = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            nExentos = Salario * Factor

                            'separando las 2 primeras horas extra

                            If oHrx.Semana <> Semana Then
                                ' AcumEx restarts when the week number changes from the last week
                                ' that was processed.
                                AcumEx = 0
                            End If

                            ' nRegistros is the total raw record count, not the count for this
                            ' week.
                            nRegistros = k

                            ' This is the number of hours paid at the double rate: 18 for "Q"
                            ' categories, 9 otherwise.
                            iExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            'Horas extra dobles y triples
                            oHrx.HorasExtraDobles += IIf(oHrx.HorasExtraActuales >= iExentos, iExentos, oHrx.HorasExtraActuales)
                            ' For example, with 12 actual hours and a non-"Q" category, 9 hours
                            ' are double and 3 are triple. With a "Q" category all 12 are double.
                            ' These values are added onto the aggregate's existing fields.
                            oHrx.HorasExtraTriples += IIf(oHrx.HorasExtraActuales >= iExentos, (oHrx.HorasExtraActuales - iExentos), 0)

                            ' A truncated week contributes nothing and does not update Semana.
                            If Not oHrx.IsSemanaTrunca Then

                                ' The returned array holds the amount, the exempt part, the
                                ' taxable part, and the week's accumulated exempt value, at
                                ' indexes 0 to 3.
                                Resultado = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, oHrx.HorasExtraDobles, 0, CInt(nRegistros), AcumEx, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += oHrx.HorasExtraDobles
                                .Item("10").Total += Resultado(0)
                                AcumEx += Resultado(3)

                                Dim montoExento As Double
                                montoExento = Resultado(1)

                                ' When the exempt part reaches the remaining budget, only the
                                ' budget is granted and the budget is closed. In this branch PGR1
                                ' does not receive the taxable part.
                                If montoExento >= nExentos Then
                                    .Item("EX10").Total += nExentos
                                    .Item("10").Exento += nExentos
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    nExentos = 0
                                Else
                                    ' The exempt part fits within the budget. For example, with a
                                    ' budget of 1000 and an exempt part of 600, EX10 gets 600 and
                                    ' 400 remains. The taxable part goes to PGR1.
                                    .Item("EX10").Total += Resultado(1)
                                    .Item("PGR1").Total += Resultado(2)

                                    .Item("10").Exento += Resultado(1)
                                    .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)

                                    nExentos -= Resultado(1)
                                    ' Clamps the budget so it never goes negative for the
                                    ' categories that follow.
                                    nExentos = IIf(nExentos <= 0, 0, nExentos)
                                End If

                                'TRIPLES
                                Resultado1 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, oHrx.HorasExtraTriples)
                                ' Triple hours are fully taxable. Exento is overwritten with zero
                                ' each week rather than accumulated.
                                .Item("11").Cap1 += oHrx.HorasExtraTriples
                                .Item("11").Total += Resultado1(0)
                                .Item("PGR1").Total += Resultado1(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                'DIAS FESTIVOS
                                Resultado2 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, oHrx.FestivoActual, 0, nRegistros, AcumEx, .Item("17").Exento_UMA)
                                ' The holiday helper's index 0 is added to item 17's total, index
                                ' 3 feeds AcumEx, and index 1 is the exempt candidate.
                                .Item("17").Cap1 += oHrx.FestivoActual
                                .Item("17").Total += Resultado2(0)
                                AcumEx += Resultado2(3)

                                montoExento = Resultado2(1)
                                ' Whenever budget remains and a holiday was paid, the exempt
                                ' part of the holiday is taken up to the remaining budget and
                                ' the budget closes for the week.
                                If montoExento >= nExentos Or (nExentos > 0 And .Item("17").Total <> 0 And oHrx.FestivoActual > 0) Then
                                    ' While budget remains, the exempt amount is the smaller of
                                    ' the candidate and the budget. For example, a candidate of
                                    ' 300 against a budget of 200 grants 200, and the budget
                                    ' closes.
                                    If nExentos > 0 Then
                                        .Item("EX17").Total += Min(Resultado2(1), nExentos)
                                        .Item("17").Exento += Min(Resultado2(1), nExentos)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        nExentos = 0
                                    ' With no budget left, nothing is exempted. Gravado is
                                    ' recomputed and the budget stays closed.
                                    ElseIf .Item("17").Total <> 0 And montoExento > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        nExentos = 0
                                    End If
                                Else
                                    ' The candidate is under the budget and no holiday amount
                                    ' qualifies for the branch above, so the whole candidate is
                                    ' exempt and is subtracted from the budget.
                                    If montoExento <> 0 Then
                                        .Item("EX17").Total += montoExento
                                        .Item("17").Exento += montoExento
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        nExentos -= montoExento
                                        nExentos = IIf(nExentos <= 0, 0, nExentos)
                                    ElseIf .Item("17").Total <> 0 And montoExento > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        nExentos = 0
                                    End If
                                End If

                                'DESCANSO
                                Resultado3 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, oHrx.DescansoActuales, 0, nRegistros, AcumEx, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += oHrx.DescansoActuales
                                .Item("18").Total += Resultado3(0)
                                AcumEx += Resultado3(3)

                                ' For rest days the comparison uses index 3. The amount credited
                                ' in the partial branch below is index 1.
                                montoExento = Resultado3(3)
                                ' When the candidate covers the remaining budget, the rest of the
                                ' budget is granted and the budget closes.
                                If montoExento >= nExentos And nExentos > 0 Then
                                    .Item("EX18").Total += nExentos
                                    .Item("18").Exento += nExentos
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    nExentos = 0
                                ElseIf montoExento > 0 And nExentos > 0 And montoExento < nExentos Then
                                    .Item("EX18").Total += Resultado3(1)
                                    .Item("18").Exento += Resultado3(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    nExentos -= Resultado3(1)
                                    nExentos = IIf(nExentos <= 0, 0, nExentos)
                                Else
                                    ' With the budget exhausted or no candidate, nothing is
                                    ' exempted for rest days, Gravado is refreshed, and the budget
                                    ' is set to zero.
                                    If .Item("18").Total <> 0 And montoExento >= 0 Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        nExentos = 0
                                    End If
                                End If

                                'Horas extra fijas dobles
                                Resultado4 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, oHrx.HorasExtra_fijas, 0, CInt(nRegistros), AcumEx, .Item("10C").Exento_UMA)
                                ' The exempt amount of fixed hours is credited to EX10, which is
                                ' shared with double hours. AcumEx grows by the helper's index 1.
                                .Item("10C").Cap1 += oHrx.HorasExtra_fijas
                                .Item("10C").Total += Resultado4(0)
                                AcumEx += Resultado4(1)

                                montoExento = Resultado4(1)
                                If montoExento >= nExentos And nExentos > 0 Then
                                    .Item("EX10").Total += nExentos
                                    .Item("10C").Exento += nExentos
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    nExentos = 0
                                ElseIf montoExento > 0 And nExentos > 0 And montoExento < nExentos Then
                                    .Item("EX10").Total += Resultado4(1)
                                    .Item("10C").Exento += Resultado4(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    nExentos -= Resultado3(1)
                                    nExentos = IIf(nExentos <= 0, 0, nExentos)
                                Else
                                    If .Item("10C").Total <> 0 And montoExento >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        nExentos = 0
                                    End If
                                End If

                                ' Semana records the last processed week, so the next distinct
                                ' week resets AcumEx.
                                Semana = oHrx.Semana
                            End If
                        Next
                        ' EXEN is accumulated, not assigned. EX17 and EX18 are not reset in this
                        ' method, so any prior values carry into EXEN as well.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple hours at three times an eighth of SueldoDiario. For example, 400 / 8 = 50,
    ''' times 3 is 150 per hour, and 3 hours give 450. Index 2 copies index 0 (fully taxable) and
    ''' index 1 stays zero. Zero or negative hours return a zero array.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Resultado(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Resultado(0) = (((.SueldoDiario) / 8) * 3) * Horas
                    Resultado(2) = Resultado(0)
                    Resultado(2) = Resultado(0)
                End If
            End With

            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours at twice an eighth of SueldoDiario. For example, SueldoDiario 400 and 6
    ''' hours give 50 × 2 × 6 = 600. Above the minimum salary, half of it, 300, is exempt up to the
    ''' limit of Salario × Factor, and the rest is taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Dim mLimiteExento, Factor, Salario As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Salario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Inside the nested With, .Categoria refers to mPERIODO. The factor rule
                        ' matches the caller's budget rule.
                        Factor = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        mLimiteExento = Salario * Factor

                        Resultado(0) = (((mTRABAJADOR.SueldoDiario) / 8) * 2) * Horas
                        ' A worker earning at most the minimum salary gets the whole amount
                        ' exempt, with index 2 left at zero.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Resultado(1) = Resultado(0)
                            Resultado(3) = Resultado(0)
                        Else
                            If Resultado(0) / 2 <= mLimiteExento Then
                                Resultado(1) = Resultado(0) / 2
                                Resultado(2) = Resultado(0) / 2
                                Resultado(3) = Resultado(0) / 2
                            Else
                                Resultado(1) = mLimiteExento
                                Resultado(2) = Resultado(0) - mLimiteExento
                                Resultado(3) = mLimiteExento
                            End If
                        End If
                        ' This caps the week's accumulated exemption. With a limit of 1000, AcumEx
                        ' 800 and a new 300, the exempt part becomes 200 and index 3 becomes 1000.
                        ' Index 2 is not adjusted here.
                        If ((AcumEx + Resultado(3)) > mLimiteExento) Then
                            Resultado(1) = mLimiteExento - AcumEx
                            If Resultado(1) < 0 Then
                                Resultado(1) = 0
                            End If
                            Resultado(3) = mLimiteExento
                        Else
                            ' Under the cap, index 3 returns the running total, AcumEx plus this
                            ' call's exempt part.
                            Resultado(3) = ((AcumEx + Resultado(3)))
                        End If
                    End If
                End With
            End With

            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed hours at twice a seventh of SueldoDiario. The limit is always 5 daily units,
    ''' whatever the category. For example, SueldoDiario 350 and 4 hours give 50 × 2 × 4 = 400, and
    ''' half of it, 200, is exempt when that is within the limit.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Resultado(4) As Double
        Dim mLimiteExento As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mLimiteExento = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    Resultado(0) = ((.SueldoDiario / 7) * 2) * Horas

                    ' At or below the minimum salary the whole amount is exempt. Unlike the
                    ' doubles helper, AcumEx plays no part here and index 3 holds only this call's
                    ' exempt part.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Resultado(1) = Resultado(0)
                        Resultado(3) = Resultado(0)
                    Else
                        If Resultado(0) / 2 <= mLimiteExento Then
                            Resultado(1) = Resultado(0) / 2
                            Resultado(2) = Resultado(0) / 2
                            Resultado(3) = Resultado(0) / 2
                        Else
                            Resultado(1) = mLimiteExento
                            Resultado(2) = Resultado(0) - mLimiteExento
                            Resultado(3) = mLimiteExento
                        End If
                    End If
                End If
            End With

            Return Resultado
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#End Region

End Class
#End Region

#Region "Fin de Namespace"
#End Region
