' Computes the payroll perceptions for concepts 05 through 10C for one worker and period, writing
' Cap1, Total, Exento and Gravado into entries of the shared mCONCEPTOS collection, keyed by
' concept code. Several methods also add their totals into the aggregate entries PGR1, PGR2 and
' EXEN with +=, so calling a method twice in one run counts its amounts twice. p_08A reads the
' Total of concept 31, so that concept must already be computed. p_10 merges overtime records by
' week, splits the hours into double and triple, and calls private helpers that return amount
' arrays. Each week carries an exemption budget that is spent across concepts 10, 17, 18 and 10C.
' Every method catches its own exceptions, shows a message box and returns Nothing.
Imports CapaNegocio

Imports System
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO


    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String) As Object
        Try

            With mCONCEPTOS
                ' Both totals are zeroed first, so when no branch below applies, concept 05 ends
                ' with zero Total and zero Gravado.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' Priority order is a captured DPEND day count, then a captured 05 amount, then
                ' the automatic calculation. If DPEND is captured with Cap1 = 0, both totals stay
                ' 0 and a captured 05 is not consulted, because the checks are ElseIf.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then

                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Captured days are priced at the daily salary, e.g. 3 days × SueldoDiario
                        ' 300 = 900, and the day count is mirrored into 05.Cap1.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        ' A captured 05 is taken as an amount, not as days, and its Cap1 is left
                        ' unchanged.
                        .Item("05").Total = .Item("05").Cap1

                    End If
                ElseIf Operacion.Trim = "N" Then


                    ' The automatic path applies only when the worker received no perception in
                    ' the previous period and the last movement is "A" or "R". The next branch
                    ' handles workers with no movement, using the hire date instead.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then


                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff by DayOfYear gives the whole-day difference, e.g. movement
                            ' on the 10th and period start on the 16th gives 6 pending days. A
                            ' date after the period start gives a negative value, clamped to 0
                            ' below.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If

                            .Item("05").Cap1 = .Item("DPEND").Total

                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If


                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then

                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' Same day count as the movement branch, but measured from the hire
                            ' date, which must fall inside the previous period's date range.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)

                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If

                            .Item("05").Cap1 = .Item("DPEND").Total

                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If


                    End If

                End If
                ' Concept 05 is always fully taxed: Exento is forced to 0 on every path, so
                ' Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' When not captured, Total keeps whatever value it already holds, because this
                ' method never resets it.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' Concept 06 is the opposite of 05: the whole amount is exempt and Gravado is 0.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If

                ' The full Total, whether captured or pre-existing, is accumulated into PGR1
                ' before being marked as fully taxed.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If


                ' Same pattern as concept 07: the Total is added to PGR1 and left entirely taxed.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                With mTRABAJADOR
                    ' The worker's basic kardex is loaded before the amount is computed.
                    .LoadKardexBasico()
                End With


                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The base is UMA_Diario when the concept's AplicaUma is "SI", otherwise
                    ' SalarioMinimoDf, times 16. For example, a base of 100 gives 1600.
                    Dim mFonacoy As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 16


                    ' The amount is only computed when concept 31 has a nonzero Total. With a 1600
                    ' ceiling and 31 = 400, 08A = 1200. If 31 exceeds the ceiling the result is
                    ' negative, and if 31 is 0, 08A stays 0.
                    If .Item("31").Total <> 0 Then

                        .Item("08A").Total = mFonacoy - .Item("31").Total
                    End If

                End If


                ' Unlike 07 and 08, this concept accumulates into PGR2 rather than PGR1, and it is
                ' fully taxed.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' A Nothing overtime collection skips the whole calculation, leaving every concept
        ' untouched.
        If mCONCEPTOSHrs Is Nothing Then
        Else
            Try

                With mPERIODO
                    With mCONCEPTOS
                        ' Only the totals of 10, EX10 and 11 are zeroed. Cap1 and Exento of these
                        ' concepts, and all fields of 17, 18, 10C, EX17 and EX18, are accumulated
                        ' onto whatever they already hold.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim mTiemposExtra As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim HE_Semanas As CLS_TIEMPoEXTRA

                        Dim ExcedenteAnteriores As Double = 0
                        Dim _iSemana As Double
                        Dim SumaSalDob As Double
                        Dim Semana_Aux As Integer = 0
                        Dim kContador As Integer = 0


                        'Inicio de SemanasListas

                        For Each mTIEMPOEXTRA As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                            ' kContador ends as the count of raw records, not weeks, and is later
                            ' passed to every helper as nExentos.
                            kContador += 1
                            ' Records are merged only while consecutive ones share a week, so the
                            ' input must arrive ordered by Semana. Semana_Aux starts at 0, so the
                            ' first record opens a new accumulator unless its week is 0.
                            If mTIEMPOEXTRA.Semana <> Semana_Aux Then

                                HE_Semanas = New CLS_TIEMPoEXTRA
                                HE_Semanas.ClaveConcepto = mTIEMPOEXTRA.Semana.ToString

                            Else
                                HE_Semanas = mTiemposExtra.Item(mTIEMPOEXTRA.Semana.ToString)

                            End If

                            With HE_Semanas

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
                                ' A week counts as truncated if any of its records is truncated,
                                ' and truncated weeks receive no amounts in the second loop.
                                .IsSemanaTrunca = .IsSemanaTrunca Or mTIEMPOEXTRA.IsSemanaTrunca

                                .ClavePeriodo = mTIEMPOEXTRA.ClavePeriodo
                                .Semana = mTIEMPOEXTRA.Semana

                            End With

                            ' The accumulator is added only when it was created for a new week,
                            ' since an existing one was fetched from the collection by its week
                            ' key.
                            If mTIEMPOEXTRA.Semana <> Semana_Aux Then mTiemposExtra.Add(HE_Semanas)
                            Semana_Aux = mTIEMPOEXTRA.Semana

                        Next

                        'FIN DE SEMANAS LISTAS

                        Semana_Aux = 0
                        ' The daily exemption base follows concept 10's Exento_UMA flag:
                        ' UMA_Diario when True, else SalarioMinimoDf.
                        Dim _LimHorasExtra As Double = IIf(.Item("10").Exento_UMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)


                        For Each HorasExtra As CLS_TIEMPoEXTRA In mTiemposExtra

                            Dim factorDias As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                            ' The weekly exemption budget is the base times 10 for "Q" categories
                            ' or 5 otherwise, e.g. 100 × 5 = 500. It is recomputed for each week
                            ' and then spent down across concepts 10, 17, 18 and 10C.
                            Dim LimiteHEProporcional As Double = _LimHorasExtra * factorDias

                            ' The running exempt amount restarts when the week differs from the
                            ' last processed week. Semana_Aux is only updated for non-truncated
                            ' weeks.
                            If HorasExtra.Semana <> Semana_Aux Then

                                ExcedenteAnteriores = 0


                            End If

                            _iSemana = kContador


                            ' Hours up to the limit are paid double and the rest triple. For
                            ' example, 12 hours in a non-"Q" period give 9 double and 3 triple,
                            ' while a "Q" period allows 18 double.
                            Dim LimiteSemanal As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            HorasExtra.HorasExtraDobles += IIf(HorasExtra.HorasExtraActuales >= LimiteSemanal, LimiteSemanal, HorasExtra.HorasExtraActuales)
                            HorasExtra.HorasExtraTriples += IIf(HorasExtra.HorasExtraActuales >= LimiteSemanal, HorasExtra.HorasExtraActuales - LimiteSemanal, 0)

                            SumaSalDob = 0


                            If HorasExtra.IsSemanaTrunca = False Then
                                ' The helper returns [0] amount, [1] exempt candidate, [2] taxed
                                ' part and [3] the running exempt total. The running total
                                ' replaces nothing here; it is added to ExcedenteAnteriores.
                                Dim HEDobles() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtra.HorasExtraDobles, 0, _iSemana, ExcedenteAnteriores, mCONCEPTOS.Item("10").Exento_UMA)
                                .Item("10").Cap1 += HorasExtra.HorasExtraDobles
                                .Item("10").Total += HEDobles(0)
                                ExcedenteAnteriores += HEDobles(3)

                                SumaSalDob = HEDobles(1) 'SALDO DESPUES DE CALCULAR LOS GREVADOS DOBLES

                                ' If the exempt part reaches the remaining budget, only the budget
                                ' is exempted and the budget is exhausted. Otherwise the full
                                ' exempt part is used, its taxed part goes to PGR1, and the budget
                                ' shrinks, floored at 0.
                                If SumaSalDob >= LimiteHEProporcional Then
                                    .Item("EX10").Total += (LimiteHEProporcional)
                                    .Item("10").Exento += LimiteHEProporcional
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    LimiteHEProporcional = 0

                                Else

                                    .Item("EX10").Total = .Item("EX10").Total + HEDobles(1)
                                    .Item("PGR1").Total += HEDobles(2)
                                    .Item("10").Exento += HEDobles(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                    LimiteHEProporcional -= HEDobles(1)
                                    LimiteHEProporcional = IIf(LimiteHEProporcional <= 0, 0, LimiteHEProporcional)
                                End If




                                ' Triple hours are never exempt: their whole amount is added to
                                ' PGR1, and concept 11's Exento is reset to 0 each week.
                                Dim HETriples() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtra.HorasExtraTriples)
                                .Item("11").Cap1 += HorasExtra.HorasExtraTriples
                                .Item("11").Total += HETriples(0)
                                .Item("PGR1").Total += HETriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                                ' The holiday result is read as [0] amount, [1] exempt candidate
                                ' and [3] an amount added to the running exempt total, using
                                ' concept 17's Exento_UMA flag.
                                Dim DiasFestivos() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtra.FestivoActual, 0, _iSemana, ExcedenteAnteriores, mCONCEPTOS.Item("17").Exento_UMA)
                                .Item("17").Cap1 += HorasExtra.FestivoActual
                                .Item("17").Total += DiasFestivos(0)
                                ExcedenteAnteriores += DiasFestivos(3)

                                SumaSalDob = DiasFestivos(1)

                                ' With budget left, the whole [1] is exempted (not capped to the
                                ' budget) and the budget is then set to 0. The inner ElseIf only
                                ' refreshes Gravado and zeroes the budget without exempting
                                ' anything.
                                If SumaSalDob >= LimiteHEProporcional Or (LimiteHEProporcional > 0 And .Item("17").Total <> 0 And HorasExtra.FestivoActual > 0) Then

                                    If LimiteHEProporcional > 0 Then
                                        .Item("EX17").Total += (DiasFestivos(1))
                                        .Item("17").Exento += DiasFestivos(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteHEProporcional = 0
                                    ElseIf .Item("17").Total <> 0 And SumaSalDob > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteHEProporcional = 0
                                    End If

                                Else

                                    ' When holiday exempt stays below the remaining budget, it is
                                    ' exempted in full and subtracted from the budget, floored at
                                    ' 0.
                                    If SumaSalDob <> 0 Then
                                        .Item("EX17").Total += SumaSalDob
                                        .Item("17").Exento += SumaSalDob
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteHEProporcional -= SumaSalDob
                                        LimiteHEProporcional = IIf(LimiteHEProporcional <= 0, 0, LimiteHEProporcional)
                                    ElseIf .Item("17").Total <> 0 And SumaSalDob > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        LimiteHEProporcional = 0
                                    End If

                                End If

                                Dim DiasDescanso() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasExtra.DescansoActuales, 0, _iSemana, ExcedenteAnteriores, mCONCEPTOS.Item("18").Exento_UMA)
                                .Item("18").Cap1 += HorasExtra.DescansoActuales
                                .Item("18").Total += DiasDescanso(0)
                                ExcedenteAnteriores += DiasDescanso(3)
                                ' Unlike the other concepts, rest-day exemption is compared using
                                ' [3], the running total, rather than [1].
                                SumaSalDob = DiasDescanso(3)

                                ' Three cases apply. First, the running value reaches the budget,
                                ' so the remaining budget is exempted. Second, it fits inside the
                                ' budget, so [1] is exempted and the budget reduced. Otherwise, if
                                ' concept 18 has an amount, Gravado is refreshed with no new
                                ' exemption and the budget is zeroed.
                                If SumaSalDob >= LimiteHEProporcional And LimiteHEProporcional > 0 Then
                                    .Item("EX18").Total += (LimiteHEProporcional)
                                    .Item("18").Exento += LimiteHEProporcional
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    LimiteHEProporcional = 0

                                ElseIf SumaSalDob > 0 And LimiteHEProporcional > 0 And SumaSalDob < LimiteHEProporcional Then
                                    .Item("EX18").Total += (DiasDescanso(1))
                                    .Item("18").Exento += DiasDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    LimiteHEProporcional -= DiasDescanso(1)
                                    LimiteHEProporcional = IIf(LimiteHEProporcional <= 0, 0, LimiteHEProporcional)
                                Else
                                    If .Item("18").Total <> 0 And SumaSalDob >= 0 Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        LimiteHEProporcional = 0
                                    End If


                                End If


                                ' Fixed overtime hours use concept 10C's own UMA flag. Their
                                ' exempt share is recorded in EX10, shared with concept 10.
                                Dim HEFijas() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, HorasExtra.HorasExtra_fijas, 0, _iSemana, ExcedenteAnteriores, mCONCEPTOS.Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += HorasExtra.HorasExtra_fijas
                                .Item("10C").Total += HEFijas(0)
                                ' For fixed hours, [1], the exempt amount, is what feeds the
                                ' running total and the comparison, since this helper leaves [3]
                                ' equal to [1].
                                ExcedenteAnteriores += HEFijas(1)
                                SumaSalDob = HEFijas(1)

                                If SumaSalDob >= LimiteHEProporcional And LimiteHEProporcional > 0 Then
                                    .Item("EX10").Total += (LimiteHEProporcional)
                                    .Item("10C").Exento += LimiteHEProporcional
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    LimiteHEProporcional = 0

                                ElseIf SumaSalDob > 0 And LimiteHEProporcional > 0 And SumaSalDob < LimiteHEProporcional Then
                                    .Item("EX10").Total += (HEFijas(1))
                                    .Item("10C").Exento += HEFijas(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    LimiteHEProporcional -= DiasDescanso(1)
                                    LimiteHEProporcional = IIf(LimiteHEProporcional <= 0, 0, LimiteHEProporcional)
                                Else
                                    If .Item("10C").Total <> 0 And SumaSalDob >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        LimiteHEProporcional = 0
                                    End If


                                End If


                                Semana_Aux = HorasExtra.Semana
                            End If
                        Next

                        ' The three exempt accumulators are folded into EXEN. EX17 and EX18 are
                        ' not reset in this method, so any earlier values are included too.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total


                    End With
                End With


            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)

            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns [0] the amount and [2] the same amount as the taxed part. [1] and [3] stay 0, so
    ''' triple hours carry no exemption. On an exception it shows a message and returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim _Return(3) As Double
        Try
            With mTRABAJADOR
                'TRIPLES
                If Horas > 0 Then
                    ' The hourly rate is SueldoDiario / 8, tripled. For example, 400 / 8 = 50, so
                    ' 150 per hour, and 3 hours give 450.
                    _Return(0) = ((.SueldoDiario / 8) * 3) * Horas 'MONTO CALCULADO
                    _Return(2) = _Return(0)
                    _Return(2) = _Return(0)
                End If

            End With
            Return _Return
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Returns [0] the amount, [1] the exempt part, [2] the taxed part and [3] the running exempt
    ''' total after adding this week's exempt. Only indices 0 to 3 are set. With zero or negative
    ''' hours all four stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim _Return(4) As Double
        Try
            With mTRABAJADOR

                Dim MontoUnitarioExcedente As Double = 0
                'EXENTOS

                If Horas > 0 Then
                    Dim MontoXHE As Double = IIf(ExentoUMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)


                    ' The exemption cap is the daily base times 10 for "Q" categories or 5
                    ' otherwise, matching the caller's weekly budget.
                    Dim LimiteSemanal As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    MontoUnitarioExcedente = MontoXHE * LimiteSemanal

                    'DOBLES
                    _Return(0) = ((.SueldoDiario / 8) * 2) * Horas 'MONTO CALCULADO
                    ' En caso de que el salario diario del trabajador sea menor o igual al salario minimo, tiene exencion excedente
                    If .SueldoDiario <= LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        _Return(1) = _Return(0)
                        _Return(3) = _Return(0)
                    Else

                        ' Above minimum wage, half of the double-time amount is exempt up to the
                        ' cap. For example, SueldoDiario 400 with 9 hours gives 900; half is 450,
                        ' which is at most 500, so 450 is exempt and 450 taxed. At or below
                        ' minimum wage, the whole amount is exempt.
                        If (_Return(0) / 2) <= MontoUnitarioExcedente Then
                            _Return(1) = (_Return(0) / 2)
                            _Return(2) = (_Return(0) / 2)
                            _Return(3) = (_Return(0) / 2)
                        Else
                            _Return(1) = MontoUnitarioExcedente
                            _Return(2) = _Return(0) - MontoUnitarioExcedente
                            _Return(3) = MontoUnitarioExcedente

                        End If
                    End If

                    ' The cap also limits the total across calls. With AcumEx 200 and 450 exempt,
                    ' the sum of 650 exceeds 500, so [1] becomes 300 (floored at 0) and [3]
                    ' becomes 500.
                    If AcumEx + _Return(3) > MontoUnitarioExcedente Then
                        _Return(1) = (MontoUnitarioExcedente - AcumEx)
                        If _Return(1) < 0 Then _Return(1) = 0
                        _Return(3) = MontoUnitarioExcedente
                    Else
                        _Return(3) = AcumEx + _Return(3)
                    End If


                End If
            End With
            Return _Return
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like the double-hours helper, but the rate is SueldoDiario / 7 and the cap is always
    ''' the base times 5 regardless of category. AcumEx is not applied, so [3] equals [1].
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim _Return(4) As Double
        Try
            With mTRABAJADOR

                'EXENTOS

                If Horas > 0 Then
                    ' The cap ignores the period category, e.g. 100 × 5 = 500 even for "Q"
                    ' periods.
                    Dim MontoXHE As Double = (CDbl(IIf(ExentoUMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 5)
                    'DOBLES
                    _Return(0) = ((.SueldoDiario / 7) * 2) * Horas 'MONTO CALCULADO
                    ' En caso de que el salario diario del trabajador sea menor o igual al salario minimo, tiene exencion excedente
                    If .SueldoDiario <= LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        _Return(1) = _Return(0)
                        _Return(3) = _Return(0)
                    Else

                        ' For example, SueldoDiario 350 gives 50 × 2 = 100 per hour, so 4 hours
                        ' give 400; half is 200, which is within the cap, so 200 is exempt and 200
                        ' taxed.
                        If (_Return(0) / 2) <= MontoXHE Then
                            _Return(1) = (_Return(0) / 2)
                            _Return(2) = (_Return(0) / 2)
                            _Return(3) = (_Return(0) / 2)
                        Else
                            _Return(1) = MontoXHE
                            _Return(2) = _Return(0) - MontoXHE
                            _Return(3) = MontoXHE
                        End If
                    End If
                End If
            End With
            Return _Return
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function


End Class
