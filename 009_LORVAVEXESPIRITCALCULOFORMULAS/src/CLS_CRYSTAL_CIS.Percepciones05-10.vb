' Computes payroll perception concepts for one worker by writing Cap1, Total, Exento and Gravado
' on items of a concept collection looked up by code. Each public method handles one concept, and
' a captured value, when present, replaces the calculation. Taxable amounts are added to the
' running concepts PGR1 or PGR2, and overtime exemptions end up in EXEN. None of the methods reset
' those accumulators, so each method should run once per calculation, and p_08A_CompensacionCCT
' needs concept 31 computed first. The overtime method groups records by week and calls private
' helpers that return arrays of amount, exempt, taxable and running-exempt values, sharing one
' exemption budget per week across several concepts.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays days between a hire or reentry in the previous period and the start of the current one,
    ''' valued at SueldoDiario. The result goes into concept 05, with the day count in DPEND and
    ''' copied to 05.Cap1. Like the other methods, it returns nothing and only changes the concept
    ''' items.
    ''' </summary>
    Public Function p_05_DiasPendientes( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals start at zero, so a branch that assigns nothing leaves concept 05 at
                ' zero.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND is a day count and is multiplied by the daily wage. A captured
                ' 05 is taken as an amount as it stands, and a zero capture in either case yields
                ' zero.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    ' The automatic calculation applies only when the worker had no perception in
                    ' the previous period and the last movement is an entry ("A") or a reentry
                    ' ("R"). These two codes are compared untrimmed, while the blank case below is
                    ' trimmed.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear in DateDiff counts calendar days. For example, a movement
                            ' on 25 June and a period starting 1 July gives 6 days, and with a
                            ' SueldoDiario of 300 the amount is 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' Clamps the count to zero when the movement date falls after the
                            ' start of the current period.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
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
                ' The whole pending-days amount is taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' Any exception only shows a message. Items already changed keep their partial values,
            ' and the same applies in every catch in this class.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Makes concept 06 fully exempt. If the concept was not captured, it keeps whatever Total it
    ''' already had, because this method does not reset it.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07 takes the captured amount if there is one, is fully taxable, and is added to
    ''' PGR1. Since Total is not reset, an uncaptured 07 adds its existing Total to PGR1.
    ''' </summary>
    Public Function p_07_CompensacionRET( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is only incremented here, so calling this method twice adds the amount
                ' twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_07_CompensacionRET, for concept 08.
    ''' </summary>
    Public Function p_08_CompensacionEXT( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado = True Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 08A as the gap between 16 daily reference amounts and the Total of concept
    ''' 31, and adds the result to PGR2 as a fully taxable amount.
    ''' </summary>
    Public Function p_08A_CompensacionCCT( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                ' Loads worker data before the calculation. The values used below come only from
                ' the concepts and global parameters.
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                    ' A captured value skips the limit calculation but still goes through the
                    ' accumulation at SETCAPS08A.
                    GoTo SETCAPS08A
                End If
                ' The base is the daily UMA when the concept's AplicaUma is "SI", and the DF
                ' minimum wage otherwise. For example, a base of 100 gives a limit of 1600.
                Dim LimiteSMG As Double = IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 16
                ' With a limit of 1600 and concept 31 at 1200, 08A becomes 400. When concept 31 is
                ' zero, 08A stays at the zero set above.
                If .Item("31").Total <> 0 Then
                    .Item("08A").Total = LimiteSMG - .Item("31").Total
                End If

SETCAPS08A:
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Values overtime, holidays (17), rest days (18) and fixed hours (10C) week by week, with one
    ''' exemption budget per week. Only the totals of 10, EX10 and 11 are reset here. Cap1, Exento
    ''' and the other concepts accumulate with +=, so they must start from zero, and the method does
    ''' nothing when no overtime collection is passed.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim RedimEXCRD As Double = 0
                        Dim oCol As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim oItem As CLS_TIEMPoEXTRA, oItemNew As CLS_TIEMPoEXTRA, nSem As Integer = 0, xnfds As Integer = 0
                        ' Merges the raw records into one item per week, keyed by the week number
                        ' as text. This relies on records of the same week arriving consecutively,
                        ' because only a change from the previous Semana creates a new item.
                        For Each oItem In mCONCEPTOSHrs

                            ' xnfds counts the raw records, not the weeks.
                            xnfds += 1
                            If oItem.Semana <> nSem Then
                                oItemNew = New CLS_TIEMPoEXTRA
                                oItemNew.ClaveConcepto = oItem.Semana.ToString
                            Else
                                oItemNew = oCol.Item(oItem.Semana.ToString)
                            End If
                            oItemNew.DescansoActuales += oItem.DescansoActuales
                            oItemNew.DescansoAnteriores += oItem.DescansoAnteriores
                            oItemNew.DescansoTotal += oItem.DescansoTotal
                            oItemNew.FestivoActual += oItem.FestivoActual
                            oItemNew.FestivoAnteriores += oItem.FestivoAnteriores
                            oItemNew.FestivoTotal += oItem.FestivoTotal
                            oItemNew.HorasExtraActuales += oItem.HorasExtraActuales
                            oItemNew.HorasExtraAnteriores += oItem.HorasExtraAnteriores
                            oItemNew.HorasExtraTotales += oItem.HorasExtraTotales
                            oItemNew.HorasExtra_fijas += oItem.HorasExtra_fijas
                            ' A merged week counts as truncated if any of its records is
                            ' truncated. ClavePeriodo and Semana come from the last record.
                            oItemNew.IsSemanaTrunca = oItemNew.IsSemanaTrunca Or oItem.IsSemanaTrunca
                            oItemNew.ClavePeriodo = oItem.ClavePeriodo
                            oItemNew.Semana = oItem.Semana
                            If oItem.Semana <> nSem Then oCol.Add(oItemNew)
                            nSem = oItem.Semana
                        Next

                        ' Restarts week tracking for the valuation pass.
                        nSem = 0
                        Dim TmpArray1() As Double
                        Dim TmpArray2() As Double, TmpArray3() As Double, TmpArray4() As Double, TmpArray5() As Double
                        Dim Registro As Double

                        '*******HORAS EXTRA DOBLES********'
                        Dim LimiteUMA_INFRINGIBLE As Double = IIf(mCONCEPTOS.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim SMA_PRFL As Double = 0
                        For Each oItem In oCol
                            ' The budget is rebuilt for each week: 10 times the base for
                            ' categories starting with "Q", and 5 times otherwise. With a base of
                            ' 100, a weekly period allows 500 of exemption per week.
                            Dim Multiplicador As Integer = IIf(Microsoft.VisualBasic.Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim LimiteUMAxVeces As Double = LimiteUMA_INFRINGIBLE * Multiplicador
                            ' RedimEXCRD is the exempt amount accumulated within the week, passed
                            ' to the helpers as AcumEx.
                            If oItem.Semana <> nSem Then
                                RedimEXCRD = 0
                            End If
                            Registro = xnfds
                            ' The first 9 extra hours (18 for "Q" categories) are paid double and
                            ' the rest triple. For example, 12 hours in a weekly period give 9
                            ' double hours and 3 triple hours.
                            Dim NoFactor As Integer = IIf(Microsoft.VisualBasic.Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            oItem.HorasExtraDobles += IIf(oItem.HorasExtraActuales >= NoFactor, NoFactor, oItem.HorasExtraActuales)
                            oItem.HorasExtraTriples += IIf(oItem.HorasExtraActuales >= NoFactor, oItem.HorasExtraActuales - NoFactor, 0)
                            ' Truncated weeks are skipped entirely, and nSem is only updated for
                            ' weeks that are valued.
                            If oItem.IsSemanaTrunca = False Then
                                TmpArray1 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, oItem.HorasExtraDobles, 0, Registro, RedimEXCRD, mCONCEPTOS.Item("10").Exento_UMA)
                                .Item("10").Cap1 += oItem.HorasExtraDobles
                                .Item("10").Total += TmpArray1(0)
                                RedimEXCRD += TmpArray1(3)
                                SMA_PRFL = TmpArray1(1)
                                ' If the exempt part reaches the week's budget, only the budget is
                                ' exempted and the budget becomes zero. In that case no taxable
                                ' part is added to PGR1. Otherwise the exempt part is used, the
                                ' taxable part goes to PGR1, and the budget shrinks, floored at
                                ' zero.
                                If SMA_PRFL >= LimiteUMAxVeces Then
                                    .Item("EX10").Total += LimiteUMAxVeces
                                    .Item("10").Exento += LimiteUMAxVeces
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    LimiteUMAxVeces = 0
                                Else
                                    .Item("EX10").Total += TmpArray1(1)
                                    .Item("PGR1").Total += TmpArray1(2)
                                    .Item("10").Exento += TmpArray1(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    LimiteUMAxVeces = LimiteUMAxVeces - TmpArray1(1)
                                    LimiteUMAxVeces = IIf(LimiteUMAxVeces <= 0, 0, LimiteUMAxVeces)
                                End If


                                ' Triple hours are fully taxable and do not touch the exemption
                                ' budget.
                                TmpArray2 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, oItem.HorasExtraTriples)
                                .Item("11").Cap1 += oItem.HorasExtraTriples
                                .Item("11").Total += TmpArray2(0)
                                .Item("PGR1").Total += TmpArray2(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                ' Holiday pay comes from SUB_FESTIVO_, which uses index 0 for the
                                ' amount, index 1 for the exempt part, and index 3, which is added
                                ' to RedimEXCRD.
                                TmpArray3 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, oItem.FestivoActual, 0, Registro, RedimEXCRD, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += oItem.FestivoActual
                                .Item("17").Total += TmpArray3(0)
                                RedimEXCRD += TmpArray3(3)
                                SMA_PRFL = TmpArray3(1)
                                ' When budget remains and holiday pay exists, the whole exempt
                                ' figure returned is exempted and the budget is emptied. When the
                                ' budget is already exhausted, nothing is exempted. Only outside
                                ' those cases is the exempt figure subtracted from the budget.
                                If SMA_PRFL >= LimiteUMAxVeces Or (LimiteUMAxVeces > 0 And .Item("17").Total <> 0 And oItem.FestivoActual > 0) Then
                                    If LimiteUMAxVeces > 0 Then
                                        .Item("EX17").Total += TmpArray3(1)
                                        .Item("17").Exento += TmpArray3(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteUMAxVeces = 0
                                    ElseIf .Item("17").Total <> 0 And SMA_PRFL > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteUMAxVeces = 0
                                    End If
                                Else
                                    If SMA_PRFL <> 0 Then
                                        .Item("EX17").Total += SMA_PRFL
                                        .Item("17").Exento += SMA_PRFL
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteUMAxVeces = LimiteUMAxVeces - SMA_PRFL
                                        LimiteUMAxVeces = IIf(LimiteUMAxVeces <= 0, 0, LimiteUMAxVeces)
                                    ElseIf .Item("17").Total <> 0 And SMA_PRFL > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteUMAxVeces = 0
                                    End If
                                End If


                                ' Rest-day pay follows the same pattern. Here the budget is
                                ' compared with index 3 of the result, but the amount exempted in
                                ' the partial case is index 1.
                                TmpArray4 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, oItem.DescansoActuales, 0, Registro, RedimEXCRD, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += oItem.DescansoActuales
                                .Item("18").Total += TmpArray4(0)
                                RedimEXCRD += TmpArray4(3)
                                SMA_PRFL = TmpArray4(3)
                                If SMA_PRFL >= LimiteUMAxVeces And LimiteUMAxVeces > 0 Then
                                    .Item("EX18").Total += LimiteUMAxVeces
                                    .Item("18").Exento += LimiteUMAxVeces
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    LimiteUMAxVeces = 0
                                ElseIf SMA_PRFL > 0 And LimiteUMAxVeces > 0 And SMA_PRFL < LimiteUMAxVeces Then
                                    .Item("EX18").Total += TmpArray4(1)
                                    .Item("18").Exento += TmpArray4(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    LimiteUMAxVeces = LimiteUMAxVeces - TmpArray4(1)
                                    LimiteUMAxVeces = IIf(LimiteUMAxVeces <= 0, 0, LimiteUMAxVeces)
                                ' With pay but no budget left, rest-day pay stays fully taxable
                                ' and the budget is closed.
                                ElseIf .Item("18").Total <> 0 And SMA_PRFL >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    LimiteUMAxVeces = 0
                                End If

                                ' Fixed hours draw on the same weekly budget, after holidays and
                                ' rest days. Their exempt part is added to EX10 rather than to a
                                ' separate exempt concept.
                                TmpArray5 = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, oItem.HorasExtra_fijas, 0, Registro, RedimEXCRD, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += oItem.HorasExtra_fijas
                                .Item("10C").Total += TmpArray5(0)
                                ' Index 1 is the helper's exempt part, which is also what is
                                ' compared with the budget.
                                RedimEXCRD += TmpArray5(1)
                                SMA_PRFL = TmpArray5(1)
                                If SMA_PRFL >= LimiteUMAxVeces And LimiteUMAxVeces > 0 Then
                                    .Item("EX10").Total += LimiteUMAxVeces
                                    .Item("10C").Exento += LimiteUMAxVeces
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    LimiteUMAxVeces = 0
                                ElseIf SMA_PRFL > 0 And LimiteUMAxVeces > 0 And SMA_PRFL < LimiteUMAxVeces Then
                                    .Item("EX10").Total += TmpArray5(1)
                                    .Item("10C").Exento += TmpArray5(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    LimiteUMAxVeces = LimiteUMAxVeces - TmpArray5(1)
                                    LimiteUMAxVeces = IIf(LimiteUMAxVeces <= 0, 0, LimiteUMAxVeces)
                                ElseIf .Item("10C").Total <> 0 And SMA_PRFL >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    LimiteUMAxVeces = 0
                                End If
                                nSem = oItem.Semana
                            End If

                        Next

                        ' EXEN receives EX10, which already includes the exempt part of 10C, plus
                        ' EX17 and EX18. It is added to, not replaced.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With

            Catch ex As Exception
                Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Triple-hour pay is the hourly wage (SueldoDiario / 8) times 3 times the hours, all taxable.
    ''' The array returns the amount at index 0 and the taxable part at index 2, with index 1 and
    ''' index 3 left at zero. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim Sumas(3) As Double

                If Horas > 0 Then
                    Sumas(0) = (.SueldoDiario / 8) * 3 * Horas
                    Sumas(2) = Sumas(0)
                    Sumas(2) = Sumas(0)
                End If

                ' After an exception the message is shown and the function returns Nothing.
                ' Indexing that result in p_10_HORAS_EXTRAS_ then fails into its catch, and the
                ' same holds for the other helpers.
                Return Sumas
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double-hour pay is SueldoDiario / 8 × 2 × hours. It returns the amount, exempt part, taxable
    ''' part and the week's running exempt total at indexes 0 to 3.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal Horas As Double, _
ByVal MontoAnterior As Double, _
ByVal nExentos As Integer, _
ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim rValor As Double, LimiteUMA As Double
                    Dim Sumas(4) As Double
                    If Horas > 0 Then

                        LimiteUMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim M As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ' rValor is the weekly exemption cap: 10 times the base for "Q" categories
                        ' and 5 times otherwise.
                        rValor = LimiteUMA * M

                        Sumas(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        ' A worker earning at most the DF minimum wage has the whole amount
                        ' exempt. Otherwise half is exempt up to rValor. For example, with
                        ' SueldoDiario 400 and 6 hours the amount is 600, and with rValor 500 the
                        ' result is 300 exempt and 300 taxable.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Sumas(1) = Sumas(0)
                            Sumas(3) = Sumas(0)
                        ElseIf Sumas(0) / 2 <= rValor Then
                            Sumas(1) = Sumas(0) / 2
                            Sumas(2) = Sumas(0) / 2
                            Sumas(3) = Sumas(0) / 2
                        Else
                            Sumas(1) = rValor
                            Sumas(2) = Sumas(0) - rValor
                            Sumas(3) = rValor
                        End If

                        ' Caps against exemption already used this week. With AcumEx at 250 and
                        ' 300 exempt, the total of 550 exceeds 500, so only 250 is exempt and
                        ' index 3 becomes 500. The taxable part at index 2 is not recomputed.
                        If AcumEx + Sumas(3) > rValor Then
                            Sumas(1) = rValor - AcumEx
                            If Sumas(1) < 0 Then Sumas(1) = 0
                            Sumas(3) = rValor
                        Else
                            Sumas(3) = AcumEx + Sumas(3)
                        End If

                    End If

                    Return Sumas
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed-hour pay uses SueldoDiario / 7 × 2 × hours, and its cap is 5 times the base regardless
    ''' of period category. Unlike SUB_HORAS_EXTRAS_DOBLES_P_, it does not apply AcumEx, so index 3
    ''' holds only this call's exempt part.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal Horas As Double, _
ByVal MontoAnterior As Double, _
ByVal nExentos As Integer, _
ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR

                Dim rValor As Double
                Dim Sumas(4) As Double
                If Horas > 0 Then

                    rValor = (IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5)

                    Sumas(0) = (.SueldoDiario / 7) * 2 * Horas

                    ' Uses the same split as for double hours. For example, SueldoDiario 350 and 4
                    ' hours give 400, and with a cap of 500 the result is 200 exempt and 200
                    ' taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Sumas(1) = Sumas(0)
                        Sumas(3) = Sumas(0)
                    ElseIf Sumas(0) / 2 <= rValor Then
                        Sumas(1) = Sumas(0) / 2
                        Sumas(2) = Sumas(0) / 2
                        Sumas(3) = Sumas(0) / 2
                    Else
                        Sumas(1) = rValor
                        Sumas(2) = Sumas(0) - rValor
                        Sumas(3) = rValor
                    End If

                End If
                Return Sumas
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
