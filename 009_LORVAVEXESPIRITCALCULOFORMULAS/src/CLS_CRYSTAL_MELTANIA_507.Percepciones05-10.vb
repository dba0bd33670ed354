' Computes payroll concept amounts on a shared collection of concepts keyed by string codes such
' as "05", "10" or "PGR1". Each public method writes Total, Cap1, Exento and Gravado on its own
' items. Some methods also add into the accumulators PGR1, PGR2 and EXEN, so the caller must
' prepare those accumulators and the order of calls matters. A captured Cap1 value overrides the
' computed amount wherever Capturado is checked. The overtime method first merges time records
' into one aggregate per week. It then prices each full week through private helpers that return
' Double arrays, sharing one exempt budget per week. Errors are shown in a message box and not
' rethrown, and the public functions return Nothing.
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets DPEND to a day count and 05 to a money amount. The first source that applies wins: a
    ''' captured DPEND, then a captured 05, then a computed gap for operation "N". Parameters other
    ''' than the worker, the period, the concepts and Operacion are not read here.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal Operacion As String) As Object

        Try
            With mCONCEPTOS
                ' Both totals are cleared first, so if no branch below applies they end at zero.
                ' The Cap1 of 05 is not cleared.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured DPEND of zero leaves both totals at zero and does not fall
                    ' through to the other sources.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Example: Cap1 3 and SueldoDiario 250 give a DPEND total of 3, a 05 Cap1
                        ' of 3 and a 05 total of 750.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            ' A captured 05 value is taken as the amount itself and is not
                            ' multiplied by the daily salary.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        ' The automatic computation runs only when the trimmed Operacion is "N".
                        ' Any other operation leaves both totals at zero.
                        If Operacion.Trim = "N" Then
                            ' Applies only when there was no perception in the previous period,
                            ' the last movement is "A" or "R", and that movement falls inside the
                            ' previous period's date range.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' DateDiff with DayOfYear counts day boundaries between the
                                    ' movement date and the current period start. Example: a
                                    ' movement on the 10th and a period starting on the 16th give
                                    ' 6 days. A movement after the period start gives a negative
                                    ' count, which is clamped to 0.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0
                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then

                                ' With no last movement recorded, the hire date is used in the
                                ' same way, but only if it lies inside the previous period's
                                ' range.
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

                End If
                ' Concept 05 is fully taxable, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            ' On any exception the concept values stay as they were at the point of failure.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces the Total. Otherwise the Total already on the item is kept. In both
    ''' cases the whole amount is exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' A captured Cap1 replaces the Total. The amount is fully taxable and is also added into PGR1.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is accumulated and not reset here, so every call adds this total again.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the method above: a captured value overrides the Total, the amount is fully
    ''' taxable and it adds into PGR1.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' The 08A Total is cleared, then comes from a captured Cap1 or from a fixed allowance minus
    ''' concept 31. The result adds into PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                ' The worker's LoadKardexBasico is called before any amount is computed.
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    'monto
                    Dim db_Spd As Double = 0
                    ' The allowance is 16 times the daily UMA when AplicaUma is "SI", and 16 times
                    ' the minimum wage otherwise. Example: a daily base of 100 gives 1600.
                    db_Spd = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' Concept 31 must already be computed before this call. If its total is zero,
                    ' 08A stays at 0. The difference is not clamped, so a concept 31 larger than
                    ' the allowance gives a negative 08A.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = db_Spd - .Item("31").Total
                    End If
                End If

                ' PGR2 is accumulated and not reset here.
                .Item("PGR2").Total += .Item("08A").Total

                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing at once when there are no time records. Otherwise it builds one aggregate
    ''' per week and prices doubles, triples, holiday, rest-day and fixed hours for each full week.
    ''' Each week gets a fresh exempt budget, and the holiday, rest-day and fixed-hour steps draw on
    ''' what the double-hour step leaves of it.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Only these three totals are reset. The Cap1 and Exento of 10, and every
                    ' value for 17, 18, 10C, EX17 and EX18, are added onto whatever they already
                    ' hold.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    Dim i_PlazaAcumulada As Double = 0

                    Dim _coleccionH As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim mTiempoExtra As CLS_TIEMPoEXTRA
                    Dim mTiempoSemana As CLS_TIEMPoEXTRA = Nothing
                    Dim ContadorHrs As Integer = 0
                    Dim SemAnterior As Integer = 0
                    ' Grouping assumes that records of one week are adjacent. A change of Semana
                    ' from the previous record starts a new aggregate. Otherwise the aggregate
                    ' already stored under that week's key is fetched and added to.
                    For Each mTiempoExtra In mCONCEPTOSHrs
                        ' ContadorHrs counts raw records, not weeks. Later it is passed to each
                        ' helper as _ZM.
                        ContadorHrs += 1
                        If mTiempoExtra.Semana <> SemAnterior Then
                            mTiempoSemana = New CLS_TIEMPoEXTRA
                            mTiempoSemana.ClaveConcepto = mTiempoExtra.Semana.ToString
                        Else
                            mTiempoSemana = _coleccionH.Item(mTiempoExtra.Semana.ToString)
                        End If
                        mTiempoSemana.DescansoActuales += mTiempoExtra.DescansoActuales
                        mTiempoSemana.DescansoAnteriores += mTiempoExtra.DescansoAnteriores
                        mTiempoSemana.DescansoTotal += mTiempoExtra.DescansoTotal

                        mTiempoSemana.FestivoActual += mTiempoExtra.FestivoActual
                        mTiempoSemana.FestivoAnteriores += mTiempoExtra.FestivoAnteriores
                        mTiempoSemana.FestivoTotal += mTiempoExtra.FestivoTotal

                        mTiempoSemana.HorasExtraActuales += mTiempoExtra.HorasExtraActuales
                        mTiempoSemana.HorasExtraAnteriores += mTiempoExtra.HorasExtraAnteriores
                        mTiempoSemana.HorasExtraTotales += mTiempoExtra.HorasExtraTotales

                        mTiempoSemana.HorasExtra_fijas += mTiempoExtra.HorasExtra_fijas
                        ' One truncated record marks the whole week as truncated, and such a week
                        ' is skipped later.
                        mTiempoSemana.IsSemanaTrunca = mTiempoSemana.IsSemanaTrunca Or mTiempoExtra.IsSemanaTrunca
                        ' The period key and week of the last record in the week are the ones
                        ' kept.
                        mTiempoSemana.ClavePeriodo = mTiempoExtra.ClavePeriodo
                        mTiempoSemana.Semana = mTiempoExtra.Semana
                        ' The aggregate is added only at the week's first record. Later records of
                        ' that week change the same object that is already stored.
                        If mTiempoExtra.Semana <> SemAnterior Then _coleccionH.Add(mTiempoSemana)
                        SemAnterior = mTiempoExtra.Semana
                    Next
                    SemAnterior = 0
                    ' The daily base for the exempt budget is the UMA when concept 10 is flagged
                    ' Exento_UMA, and the minimum wage otherwise.
                    Dim _SueldoOExentoHE As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim _SueldoOExentoHE_Total As Double
                    For Each mTiempoExtra In _coleccionH
                        ' The budget covers 10 days when the period Categoria starts with "Q", and
                        ' 5 days otherwise. Example: a base of 100 gives 1000 or 500, reset at the
                        ' start of each week.
                        Dim ContDias As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        _SueldoOExentoHE_Total = _SueldoOExentoHE * ContDias
                        ' The accumulated exempt amount passed to the helpers restarts whenever
                        ' this week differs from the last full week processed.
                        If mTiempoExtra.Semana <> SemAnterior Then
                            i_PlazaAcumulada = 0
                        End If
                        Dim _ZM As Double = ContadorHrs
                        Dim TopeHrs As Integer = 36
                        ' Hours are split at 36: up to 36 become doubles and the rest become
                        ' triples. Example: 40 hours give 36 doubles and 4 triples; 20 hours give
                        ' 20 doubles and 0 triples.
                        mTiempoExtra.HorasExtraDobles += IIf(mTiempoExtra.HorasExtraActuales >= TopeHrs, TopeHrs, mTiempoExtra.HorasExtraActuales)
                        mTiempoExtra.HorasExtraTriples += IIf(mTiempoExtra.HorasExtraActuales >= TopeHrs, mTiempoExtra.HorasExtraActuales - TopeHrs, 0)
                        ' A truncated week produces no amounts and does not update SemAnterior.
                        If mTiempoExtra.IsSemanaTrunca = False Then
                            ' The helper's array holds the amount in [0], the exempt part in [1],
                            ' the taxable part in [2] and the running exempt accumulation in [3].
                            ' The last is added into i_PlazaAcumulada for the later helpers.
                            Dim HorasExtraDobles() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTiempoExtra.HorasExtraDobles, 0, _ZM, i_PlazaAcumulada, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += mTiempoExtra.HorasExtraDobles
                            .Item("10").Total += HorasExtraDobles(0)
                            i_PlazaAcumulada += HorasExtraDobles(3)
                            Dim _Exento As Double = HorasExtraDobles(1)
                            ' When the double-hour exempt part reaches the week's budget, only the
                            ' budget is exempt and the budget is used up. In that case nothing is
                            ' added to PGR1. Only the else branch adds the helper's taxable part
                            ' to PGR1.
                            If _Exento >= _SueldoOExentoHE_Total Then

                                .Item("EX10").Total += _SueldoOExentoHE_Total
                                .Item("10").Exento += _SueldoOExentoHE_Total
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                _SueldoOExentoHE_Total = 0
                            Else
                                ' Example: a budget of 1000 and an exempt part of 600 add 600 to
                                ' EX10 and leave 400 of budget for the holiday, rest-day and fixed
                                ' hours.
                                .Item("EX10").Total += HorasExtraDobles(1)
                                .Item("PGR1").Total += HorasExtraDobles(2)
                                .Item("10").Exento += HorasExtraDobles(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                _SueldoOExentoHE_Total -= HorasExtraDobles(1)
                                _SueldoOExentoHE_Total = IIf(_SueldoOExentoHE_Total <= 0, 0, _SueldoOExentoHE_Total)
                            End If
                            ' Triple hours are fully taxable, and the whole amount goes to PGR1.
                            Dim HorasExtraTriples() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTiempoExtra.HorasExtraTriples)
                            .Item("11").Cap1 += mTiempoExtra.HorasExtraTriples
                            .Item("11").Total += HorasExtraTriples(0)
                            .Item("PGR1").Total += HorasExtraTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            '17 FESTIVO
                            Dim Festivo() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTiempoExtra.FestivoActual, 0, _ZM, i_PlazaAcumulada, .Item("17").Exento_UMA)
                            ' From here the holiday amounts draw on whatever budget the double
                            ' hours left.
                            .Item("17").Cap1 += mTiempoExtra.FestivoActual
                            .Item("17").Total += Festivo(0)
                            i_PlazaAcumulada += Festivo(3)
                            Dim ExentoF As Double = Festivo(1)

                            ' While budget remains and a holiday amount exists, the helper's
                            ' exempt amount, up to what remains of the budget, is taken and the
                            ' budget is used up.
                            If ExentoF >= _SueldoOExentoHE_Total Or (_SueldoOExentoHE_Total > 0 And Not .Item("17").Total = 0 And mTiempoExtra.FestivoActual > 0) Then

                                If _SueldoOExentoHE_Total > 0 Then
                                    .Item("EX17").Total += Math.Min(ExentoF, _SueldoOExentoHE_Total)
                                    .Item("17").Exento += Math.Min(ExentoF, _SueldoOExentoHE_Total)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    _SueldoOExentoHE_Total = 0
                                ElseIf Not .Item("17").Total = 0 And ExentoF > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    _SueldoOExentoHE_Total = 0
                                End If
                            ElseIf ExentoF <> 0 Then
                                .Item("EX17").Total += ExentoF
                                .Item("17").Exento += ExentoF
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                _SueldoOExentoHE_Total -= ExentoF
                                _SueldoOExentoHE_Total = IIf(_SueldoOExentoHE_Total <= 0, 0, _SueldoOExentoHE_Total)
                            ElseIf Not .Item("17").Total = 0 And ExentoF > 0 Then
                                .Item("EX17").Total += 0
                                .Item("17").Exento += 0
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                _SueldoOExentoHE_Total = 0
                            End If
                            'DESCANSOS
                            Dim Descanso() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTiempoExtra.DescansoActuales, 0, _ZM, i_PlazaAcumulada, .Item("18").Exento_UMA)
                            ' Rest-day hours are priced with the same accumulated exempt amount
                            ' and then share the same weekly budget.
                            .Item("18").Cap1 += mTiempoExtra.DescansoActuales
                            .Item("18").Total += Descanso(0)
                            i_PlazaAcumulada += Descanso(3)

                            ' The comparisons below use the helper's [3] element, while the middle
                            ' branch credits its [1] element.
                            Dim ExentoD As Double = Descanso(3)

                            ' There are three cases: the budget is used up by the rest days, it is
                            ' partly used, or, when concept 18 has a total but no budget applies,
                            ' nothing is exempt and the budget is set to zero.
                            If ExentoD >= _SueldoOExentoHE_Total And _SueldoOExentoHE_Total > 0 Then
                                .Item("EX18").Total += _SueldoOExentoHE_Total
                                .Item("18").Exento += _SueldoOExentoHE_Total
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                _SueldoOExentoHE_Total = 0
                            ElseIf ExentoD > 0 And _SueldoOExentoHE_Total > 0 And ExentoD < _SueldoOExentoHE_Total Then
                                .Item("EX18").Total += Descanso(1)
                                .Item("18").Exento += Descanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                _SueldoOExentoHE_Total -= Descanso(1)
                                _SueldoOExentoHE_Total = IIf(_SueldoOExentoHE_Total <= 0, 0, _SueldoOExentoHE_Total)

                            ElseIf Not .Item("18").Total = 0 And ExentoD >= 0 Then
                                .Item("EX18").Total += 0
                                .Item("18").Exento += 0
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                _SueldoOExentoHE_Total = 0
                            End If
                            ''FIN DESCANSOS
                            Dim HorasExtraFijas() As Double = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mTiempoExtra.HorasExtra_fijas, 0, _ZM, i_PlazaAcumulada, .Item("10C").Exento_UMA)
                            ' For fixed hours, the helper's [1] element (its exempt part) is what
                            ' is added to the accumulation.
                            .Item("10C").Cap1 += mTiempoExtra.HorasExtra_fijas
                            .Item("10C").Total += HorasExtraFijas(0)
                            i_PlazaAcumulada += HorasExtraFijas(1)
                            Dim ExentoHEF As Double = HorasExtraFijas(1)

                            ' The fixed-hour exempt part is credited to EX10, so it reaches EXEN
                            ' together with the double hours.
                            If ExentoHEF >= _SueldoOExentoHE_Total And _SueldoOExentoHE_Total > 0 Then
                                .Item("EX10").Total += _SueldoOExentoHE_Total
                                .Item("10C").Exento += _SueldoOExentoHE_Total
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                _SueldoOExentoHE_Total = 0
                            ElseIf ExentoHEF > 0 And _SueldoOExentoHE_Total > 0 And ExentoHEF < _SueldoOExentoHE_Total Then
                                .Item("EX10").Total += HorasExtraFijas(1)
                                .Item("10C").Exento += HorasExtraFijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                _SueldoOExentoHE_Total -= Descanso(1)
                                _SueldoOExentoHE_Total = IIf(_SueldoOExentoHE_Total <= 0, 0, _SueldoOExentoHE_Total)

                            ElseIf Not .Item("10C").Total = 0 And ExentoHEF >= 0 Then
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                _SueldoOExentoHE_Total = 0
                            End If

                            ' SemAnterior moves only after a full week has been priced.
                            SemAnterior = mTiempoExtra.Semana
                        End If
                    Next
                    ' EXEN is accumulated. Because EX17 and EX18 are not reset by this method, any
                    ' earlier values in them are carried into EXEN as well.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The amount is the hourly rate (daily salary / 8) times 3 times the hours, and all of it is
    ''' taxable. Example: a daily salary of 400 gives 50 per hour and 150 per triple hour, so 4
    ''' hours give 600. Zero or negative hours return an array of zeros. On an exception it returns
    ''' Nothing, so the caller's indexing fails inside its own Try.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal Horas As Double) As Double()

        ' This array has four elements, indices 0 to 3, and [1] always stays 0.
        Dim Montos(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Montos(0) = ((.SueldoDiario / 8) * 3) * Horas
                    Montos(2) = Montos(0)
                    Montos(2) = Montos(0)

                End If
                Return Montos
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The amount is the hourly rate (daily salary / 8) times 2 times the hours. The exempt part is
    ''' capped by the daily base times 10 or 5 days, then capped again against the exemption already
    ''' accumulated by the caller.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal Horas As Double,
                                          ByVal MontoAnterior As Double,
                                          ByVal nExentos As Integer,
                                          ByVal AcumEx As Double,
                                          ByVal ExentoUMA As Boolean) As Double()

        ' This array has five elements. The caller reads [0] to [3].
        Dim Montos(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim _SueldoOExento As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ContDias As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    Dim _SueldoOExento_Total As Double = _SueldoOExento * ContDias
                    Montos(0) = ((.SueldoDiario / 8) * 2) * Horas
                    ' At or below the minimum wage, the whole amount is exempt and [2] stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0)
                        Montos(3) = Montos(0)

                    ElseIf (Montos(0) / 2) <= _SueldoOExento_Total Then
                        Montos(1) = (Montos(0) / 2)
                        Montos(2) = (Montos(0) / 2)
                        Montos(3) = (Montos(0) / 2)
                    Else
                        Montos(1) = _SueldoOExento_Total
                        Montos(2) = Montos(0) - _SueldoOExento_Total
                        Montos(3) = _SueldoOExento_Total
                    End If
                    ' If the earlier accumulation plus this part goes over the cap, the exempt
                    ' part shrinks to what is left of the cap, never below 0, and [3] becomes the
                    ' cap. Example: AcumEx 300, part 500 and cap 500 give an exempt part of 200.
                    ' [2] is not changed by this step.
                    If AcumEx + Montos(3) > _SueldoOExento_Total Then
                        Montos(1) = _SueldoOExento_Total - AcumEx
                        If Montos(1) < 0 Then
                            Montos(1) = 0
                        End If
                        Montos(3) = _SueldoOExento_Total
                    Else
                        Montos(3) = AcumEx + Montos(3)
                    End If
                End If
                Return Montos

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The amount is the daily salary / 7 times 2 times the hours. The cap is always 5 days of UMA
    ''' or minimum wage, whatever the period category, and the caller's accumulation plays no part.
    ''' Example: a salary of 350 and 10 hours give 1000. Half is 500, which fits a cap of 500, so
    ''' 500 is exempt and 500 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal Horas As Double,
                                          ByVal MontoAnterior As Double,
                                          ByVal nExentos As Integer,
                                          ByVal AcumEx As Double,
                                          ByVal ExentoUMA As Boolean) As Double()

        Dim Montos(4) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim _SueldoOExento As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    Montos(0) = ((.SueldoDiario / 7) * 2) * Horas
                    ' At or below the minimum wage, the whole amount is exempt and [2] stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0)
                        Montos(3) = Montos(0)

                    ElseIf (Montos(0) / 2) <= _SueldoOExento Then
                        Montos(1) = (Montos(0) / 2)
                        Montos(2) = (Montos(0) / 2)
                        Montos(3) = (Montos(0) / 2)
                    Else
                        Montos(1) = _SueldoOExento
                        Montos(2) = Montos(0) - _SueldoOExento
                        Montos(3) = _SueldoOExento
                    End If
                End If
                Return Montos

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
        ' Nothing is returned only after an exception has been shown in the message box.
        Return Nothing
    End Function

End Class
