' Computes payroll concepts for one worker inside a shared concept collection keyed by codes such
' as "05", "06", "07", "08", "08A", "10", "11", "17", "18" and "10C", filling each concept's
' Total, Cap1, Exento and Gravado. Each routine gives priority to a captured value (Capturado with
' Cap1) and otherwise derives the amount from the worker's daily salary, dates and the global
' parameters in gPARAMS02. Several routines also add into running concepts "PGR1", "PGR2" and
' "EXEN" with += and never reset them, so each must run once per calculation, and p_08A reads
' "31".Total, which must already hold its value. The overtime routine groups time-extra records
' into weekly buckets, then for each week calls the private helpers, which return arrays of
' amount, exempt, taxed and accumulated-exempt slots, and spreads one weekly exemption budget
' across concepts 10, 17, 18 and 10C.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_MELTANIA

    Implements I_FORMULARIO

    '' ---------------------------------------------------------------------------------------
    '' DIAS PENDIENTES AL MOMENTO DE DAR DE ALTA AL TRABAJADOR EN LA EMPRESA
    '' ---------------------------------------------------------------------------------------
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String) As Object
        ' Any exception is shown in a message box and swallowed; the function never assigns a
        ' return value, so it returns Nothing and the caller only sees the concept fields set
        ' before the failure.
        Try
            With mCONCEPTOS
                ' Both totals are zeroed first so that, when no branch below applies, "05" ends at
                ' 0 instead of keeping an earlier result.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' Priority order: captured pending days in "DPEND", then a captured amount in
                ' "05", and only then the automatic calculation, which runs just for operation
                ' "N".
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        ' Captured days become the DPEND total; "05" mirrors the days in Cap1 and
                        ' pays days times SueldoDiario, e.g. 3 days × 250 = 750. A captured value
                        ' of 0 leaves both totals at 0.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If .Item("05").Capturado Then
                        ' Here Cap1 is taken as a money amount, not as days, and a captured 0
                        ' leaves the total at 0.
                        If .Item("05").Cap1 <> 0 Then .Item("05").Total = .Item("05").Cap1
                    Else
                        ' Any Operacion other than "N" (after trimming) leaves "05" at 0 unless a
                        ' value was captured.
                        If Operacion.Trim = "N" Then
                            ' Applies when the previous period paid nothing and the last movement
                            ' is "A" or "R"; the movement date must fall inside the previous
                            ' period's dates, otherwise nothing is paid.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' DateDiff by DayOfYear counts whole days from the movement to
                                    ' the current period start, e.g. movement on the 10th and
                                    ' period starting on the 16th gives 6 days; with SueldoDiario
                                    ' 200 the amount is 1200.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' A movement dated after the period start gives a negative
                                    ' count, clamped to 0 days.
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            Else
                                ' Reached also when PercPeriodoAnt is not 0, in which case this
                                ' test fails too and nothing is paid; with a blank movement the
                                ' hire date FechaIngreso replaces the movement date in the same
                                ' day count.
                                If mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                    If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                        .Item("05").Cap1 = .Item("DPEND").Total
                                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Every path ends here, so "05" is always fully taxable: Exento 0 and Gravado
                ' equal to Total, including captured amounts.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    '' ---------------------------------------------------------------------------------------
    '' REMBOLSO INFONAVIT
    '' ---------------------------------------------------------------------------------------
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' Without a capture the Total is left as the collection already holds it; it is
                ' not reset here.
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1

                ' Unlike the other concepts here, "06" is entirely exempt and nothing of it is
                ' taxable.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    '' ------------------------------------------------------------------
    '' COMPENSACION AL RET
    '' ------------------------------------------------------------------
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' An uncaptured "07" keeps whatever Total it already had, since nothing resets it
                ' in this method.
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1
                ' The amount is added into the running "PGR1" total, so calling this more than
                ' once per calculation counts it again.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_07 for concept "08": a captured Cap1 replaces the Total, the Total is
    ''' added into "PGR1", and the whole amount is taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "08A" as the gap between a cap of 16 daily base amounts and what concept "31"
    ''' already paid, clamped at zero, unless a value is captured; the result is added into "PGR2"
    ''' and is fully taxable, so "31" must be computed before this runs.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' AplicaUma "SI" picks UMA_Diario as the daily base, anything else
                    ' SalarioMinimoDf. With a base of 100 the cap is 1600; "31" at 1200 gives 400,
                    ' and "31" at 1700 gives -100, clamped to 0.
                    Dim TOPE As Double = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' When "31" is exactly 0 no amount is computed at all, so "08A" stays 0 rather
                    ' than taking the full cap.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = TOPE - .Item("31").Total
                        If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                    End If
                End If
                ' Added into the running "PGR2" total, so a second call counts it again.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays doubles, triples, festive, rest-day and fixed overtime from time-extra records, sharing
    ''' one weekly exemption budget. If mCONCEPTOSHrs is Nothing nothing runs and no concept is
    ''' reset. Errors are shown and then rethrown to the caller.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        Dim CierreSemana, IdxSemanaTotales, nExentos As Integer
                        Dim IdxSemana, AcumuladoEx As Double

                        Dim mHorasExtras As CLS_TIEMPoEXTRA
                        Dim mHorasSemana As CLS_TIEMPoEXTRA
                        Dim mHorasxSemanas As CLS_TIEMPoEXTRA_COLLECTION
                        Dim KF_HorasExtras, KF_HorasExtrasTRIPLE, KF_FESTIVO, KF_DESCANSO, KF_HorasExtrasFIJAS As Double()
                        ' Only "10", "EX10" and "11" totals are reset here; the Cap1 and Exento of
                        ' these concepts and all fields of "17", "18", "10C", "EX17" and "EX18"
                        ' are only added to, so they must start empty for each calculation.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        AcumuladoEx = 0
                        mHorasxSemanas = New CLS_TIEMPoEXTRA_COLLECTION
                        IdxSemanaTotales = 0
                        ' First pass: merges the incoming records into one bucket per week,
                        ' collected in mHorasxSemanas under the week number as key.
                        For Each mHorasExtras In mCONCEPTOSHrs
                            ' Counts every record, not distinct weeks; the final count is what
                            ' each week later passes to the helpers.
                            IdxSemanaTotales += 1
                            ' A new bucket opens whenever the week differs from the previous
                            ' record's week, so records of one week are merged only when they
                            ' arrive consecutively.
                            If mHorasExtras.Semana <> CierreSemana Then
                                mHorasSemana = New CLS_TIEMPoEXTRA
                                'Se cambio porque vinieron horas de otras semanas y ya no se realizan sus sumas , en lugar de usar el indice directamente usar la propiedad Semana 
                                mHorasSemana.ClaveConcepto = mHorasExtras.Semana.ToString
                            Else
                                'Se cambio porque vinieron horas de otras semanas y ya no se realizan sus sumas , en lugar de usar el indice directamente usar la propiedad Semana 
                                mHorasSemana = mHorasxSemanas.Item(mHorasExtras.Semana.ToString)
                            End If
                            ' Hours are summed into the bucket; the truncation flag is OR-ed, so
                            ' one truncated record marks the whole week truncated, while
                            ' ClavePeriodo and Semana take the last record's values.
                            With mHorasSemana
                                .DescansoActuales += mHorasExtras.DescansoActuales
                                .DescansoAnteriores += mHorasExtras.DescansoAnteriores
                                .DescansoTotal += mHorasExtras.DescansoTotal
                                .FestivoActual += mHorasExtras.FestivoActual
                                .FestivoAnteriores += mHorasExtras.FestivoAnteriores
                                .FestivoTotal += mHorasExtras.FestivoTotal
                                .HorasExtraActuales += mHorasExtras.HorasExtraActuales
                                .HorasExtraAnteriores += mHorasExtras.HorasExtraAnteriores
                                .HorasExtraTotales += mHorasExtras.HorasExtraTotales
                                .HorasExtra_fijas += mHorasExtras.HorasExtra_fijas
                                .IsSemanaTrunca = .IsSemanaTrunca Or mHorasExtras.IsSemanaTrunca
                                .ClavePeriodo = mHorasExtras.ClavePeriodo
                                .Semana = mHorasExtras.Semana
                                ' The bucket is added only when it was just created; later records
                                ' of the same week update the object already held in the
                                ' collection.
                                If mHorasExtras.Semana <> CierreSemana Then mHorasxSemanas.Add(mHorasSemana)
                            End With
                            CierreSemana = mHorasExtras.Semana
                        Next
                        ' Reset so the second pass can tell when the week changes.
                        CierreSemana = 0
                        ' Daily base for the exemption budget: UMA_Diario when "10".Exento_UMA is
                        ' set, otherwise SalarioMinimoDf.
                        Dim Dias As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each mHorasExtras In mHorasxSemanas
                            ' Weekly exemption budget is 10 daily bases for a category starting
                            ' with "Q", otherwise 5; with a base of 100 and another category it is
                            ' 500, rebuilt for each week.
                            nExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim MontoExentoxSemana As Double = Dias * nExentos
                            ' AcumuladoEx restarts when this bucket's week differs from the last
                            ' non-truncated week processed.
                            If mHorasExtras.Semana <> CierreSemana Then
                                AcumuladoEx = 0
                            End If

                            IdxSemana = IdxSemanaTotales
                            ' nExentos is reused as an hour threshold, 18 for "Q" and 9 otherwise:
                            ' with 12 actual hours and threshold 9, 9 hours are doubles and 3 are
                            ' triples.
                            nExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            mHorasExtras.HorasExtraDobles += IIf(mHorasExtras.HorasExtraActuales >= nExentos, nExentos, mHorasExtras.HorasExtraActuales)
                            mHorasExtras.HorasExtraTriples += IIf(mHorasExtras.HorasExtraActuales >= nExentos, mHorasExtras.HorasExtraActuales - nExentos, 0)

                            ' Truncated weeks are skipped entirely, so none of their hours are
                            ' paid in 10, 11, 17, 18 or 10C by this method.
                            If Not mHorasExtras.IsSemanaTrunca Then
                                ' The result holds the amount in slot 0, the exempt part in slot
                                ' 1, the taxed part in slot 2 and the week's accumulated exemption
                                ' in slot 3.
                                KF_HorasExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasExtras.HorasExtraDobles, 0, CInt(IdxSemana), AcumuladoEx, .Item("10").Exento_UMA)

                                .Item("10").Cap1 += mHorasExtras.HorasExtraDobles
                                .Item("10").Total += KF_HorasExtras(0)
                                AcumuladoEx += KF_HorasExtras(3)

                                Dim actexentos As Double = KF_HorasExtras(1)

                                ' If the helper's exempt part reaches the remaining budget, only
                                ' the budget is exempt and the budget is used up; otherwise the
                                ' whole exempt part counts, e.g. budget 500 and exempt 300 leave
                                ' 200 for the other concepts of the week.
                                If actexentos >= MontoExentoxSemana Then
                                    .Item("EX10").Total += MontoExentoxSemana
                                    .Item("10").Exento += MontoExentoxSemana
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoExentoxSemana = 0
                                Else
                                    .Item("EX10").Total += KF_HorasExtras(1)
                                    .Item("PGR1").Total += KF_HorasExtras(2)

                                    .Item("10").Exento += KF_HorasExtras(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    MontoExentoxSemana -= KF_HorasExtras(1)
                                    MontoExentoxSemana = IIf(MontoExentoxSemana <= 0, 0, MontoExentoxSemana)

                                End If

                                ' Triple hours are fully taxable, and their amount is also added
                                ' into "PGR1" from slot 2.
                                KF_HorasExtrasTRIPLE = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasExtras.HorasExtraTriples)

                                .Item("11").Cap1 += mHorasExtras.HorasExtraTriples
                                .Item("11").Total += KF_HorasExtrasTRIPLE(0)
                                .Item("PGR1").Total += KF_HorasExtrasTRIPLE(2)

                                ' "11".Exento is zeroed each week and Gravado recomputed from the
                                ' running total, so "11" stays entirely taxable.
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                ''------------------------------------------------------------------
                                ''FESTIVO Y DESCANSO
                                ''------------------------------------------------------------------
                                KF_FESTIVO = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHorasExtras.FestivoActual, 0, IdxSemana, AcumuladoEx, .Item("17").Exento_UMA)
                                ' Festive hours accumulate in "17".Cap1; slot 0 of the helper's
                                ' result adds to the total, slot 3 to AcumuladoEx, and slot 1 is
                                ' the exempt candidate checked against the budget.
                                .Item("17").Cap1 += mHorasExtras.FestivoActual
                                .Item("17").Total += KF_FESTIVO(0)
                                AcumuladoEx += KF_FESTIVO(3)
                                actexentos = KF_FESTIVO(1)

                                ' With budget left and festive pay present, the helper's full
                                ' exempt amount is recorded and the budget closed, e.g. budget 200
                                ' and exempt 300 post 300 to "EX17"; with no budget left nothing
                                ' is exempt and Gravado is just recomputed.
                                If actexentos >= MontoExentoxSemana Or (MontoExentoxSemana > 0 And .Item("17").Total <> 0 And mHorasExtras.FestivoActual > 0) Then
                                    If MontoExentoxSemana > 0 Then
                                        .Item("EX17").Total += KF_FESTIVO(1)
                                        .Item("17").Exento += KF_FESTIVO(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExentoxSemana = 0
                                    ElseIf .Item("17").Total <> 0 And actexentos > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExentoxSemana = 0
                                    End If
                                ElseIf actexentos <> 0 Then
                                    ' The exempt amount fits below the budget, so it is posted and
                                    ' the budget reduced, never below 0.
                                    .Item("EX17").Total += actexentos
                                    .Item("17").Exento += actexentos
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    MontoExentoxSemana -= actexentos
                                    MontoExentoxSemana = IIf(MontoExentoxSemana <= 0, 0, MontoExentoxSemana)
                                Else
                                    If .Item("17").Total <> 0 And actexentos > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        MontoExentoxSemana = 0
                                    End If
                                End If

                                KF_DESCANSO = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHorasExtras.DescansoActuales, 0, IdxSemana, AcumuladoEx, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += mHorasExtras.DescansoActuales
                                .Item("18").Total += KF_DESCANSO(0)
                                AcumuladoEx += KF_DESCANSO(3)
                                actexentos = KF_DESCANSO(1)

                                ' For rest days the exemption is capped at the remaining budget:
                                ' budget 150 and exempt 200 post 150 and close the budget.
                                If actexentos >= MontoExentoxSemana And MontoExentoxSemana > 0 Then
                                    .Item("EX18").Total += MontoExentoxSemana
                                    .Item("18").Exento += MontoExentoxSemana
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    MontoExentoxSemana = 0
                                Else
                                    ' An exempt amount below the budget is posted in full and
                                    ' subtracted from the budget.
                                    If actexentos > 0 And MontoExentoxSemana > 0 And actexentos < MontoExentoxSemana Then
                                        .Item("EX18").Total += KF_DESCANSO(1)
                                        .Item("18").Exento += KF_DESCANSO(1)
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        MontoExentoxSemana -= KF_DESCANSO(1)
                                        MontoExentoxSemana = IIf(MontoExentoxSemana <= 0, 0, MontoExentoxSemana)
                                    ' With no usable budget, rest-day pay gets no exemption;
                                    ' Gravado is recomputed and the budget closed.
                                    ElseIf .Item("18").Total <> 0 And actexentos >= 0 Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        MontoExentoxSemana = 0
                                    End If
                                End If

                                ''------------------------------------------------------------------
                                ''HORAS EXTRAS FIJAS X5
                                ''------------------------------------------------------------------


                                KF_HorasExtrasFIJAS = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mHorasExtras.HorasExtra_fijas, 0, CInt(IdxSemana), AcumuladoEx, .Item("10C").Exento_UMA)

                                ' Fixed hours accumulate in "10C"; here AcumuladoEx grows by slot
                                ' 1 of the result, the exempt part.
                                .Item("10C").Cap1 += mHorasExtras.HorasExtra_fijas
                                .Item("10C").Total += KF_HorasExtrasFIJAS(0)
                                AcumuladoEx += KF_HorasExtrasFIJAS(1)

                                actexentos = KF_HorasExtrasFIJAS(1)
                                ' Same capping rule as rest days, but the exemption is posted to
                                ' "EX10", the bucket shared with double hours, and to
                                ' "10C".Exento.
                                If actexentos >= MontoExentoxSemana And MontoExentoxSemana > 0 Then
                                    .Item("EX10").Total += MontoExentoxSemana
                                    .Item("10C").Exento += MontoExentoxSemana
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    MontoExentoxSemana = 0
                                Else

                                    If actexentos > 0 And MontoExentoxSemana > 0 And actexentos < MontoExentoxSemana Then
                                        .Item("EX10").Total += KF_HorasExtrasFIJAS(1)
                                        .Item("10C").Exento += KF_HorasExtrasFIJAS(1)
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        MontoExentoxSemana -= KF_HorasExtrasFIJAS(1)
                                        MontoExentoxSemana = IIf(MontoExentoxSemana <= 0, 0, MontoExentoxSemana)
                                    ElseIf .Item("10C").Total <> 0 And actexentos >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        MontoExentoxSemana = 0
                                    End If
                                End If

                                ' Remembers the week so the next bucket of a different week
                                ' restarts AcumuladoEx.
                                CierreSemana = mHorasExtras.Semana
                            End If
                        Next
                        ' The week-by-week exempt totals are added into "EXEN"; since "EX17" and
                        ' "EX18" are not reset here, any value they held before is included.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
                ' Unlike the other routines, the error is rethrown after the message so the caller
                ' sees the failure.
                Throw
            End Try
        End If

    End Function

    ''' <summary>
    ''' Returns four slots: slot 0 the triple-hour amount and slot 2 the same amount as taxed, with
    ''' slots 1 and 3 left at 0; zero or negative hours give all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            Dim mKF(3) As Double

            With mTRABAJADOR

                If Horas > 0 Then
                    ' Triple rate on an 8-hour day: SueldoDiario 240 gives 30 per hour, 90 triple,
                    ' and 3 hours give 270.
                    mKF(0) = ((.SueldoDiario / 8) * 3) * Horas
                    mKF(2) = mKF(0)

                    mKF(2) = mKF(0)
                End If
            End With

            Return mKF

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns five slots: slot 0 double-hour amount, slot 1 exempt part, slot 2 taxed part, slot 3
    ''' the week's accumulated exemption after this amount. Zero or negative hours give all zeros;
    ''' on error it shows a message and returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                       , ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal Horas As Double, _
                                       ByVal MontoAnterior As Double, _
                                       ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mKF(4), MontoMaximoX10, TOPE As Double
            Dim nTopes As Double

            With mTRABAJADOR
                With mPERIODO

                    If Horas > 0 Then
                        ' The exemption cap is the daily base times 10 for a category starting
                        ' with "Q", otherwise times 5.
                        TOPE = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        nTopes = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        MontoMaximoX10 = TOPE * nTopes
                        ' Double rate on an 8-hour day: SueldoDiario 400 gives 50 per hour, 100
                        ' double, and 9 hours give 900.
                        mKF(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas

                        ' At or below the minimum wage the whole amount is exempt and the taxed
                        ' slot stays 0.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mKF(1) = mKF(0)
                            mKF(3) = mKF(0)
                        Else
                            ''----------------------------------------------------------
                            '' CONCEPTO EXENTO FAVOR
                            ''----------------------------------------------------------
                            If mKF(0) / 2 <= MontoMaximoX10 Then
                                ' When half the amount fits under the cap, half is exempt and half
                                ' taxed, e.g. 900 with cap 500 gives 450 each.
                                mKF(1) = CDbl(mKF(0) / 2)
                                mKF(2) = CDbl(mKF(0) / 2)
                                mKF(3) = CDbl(mKF(0) / 2)
                            Else
                                ' Above the cap only the cap is exempt: 1200 with cap 500 gives
                                ' 500 exempt and 700 taxed.
                                mKF(1) = MontoMaximoX10
                                mKF(2) = mKF(0) - MontoMaximoX10
                                mKF(3) = MontoMaximoX10
                            End If
                        End If

                        ''------------------------------------------
                        '' CONTROL POR SEMANA Y EXENCION DE IMPUESTOS:
                        ''------------------------------------------
                        If AcumEx + mKF(3) > MontoMaximoX10 Then
                            ' Weekly control: if the week's earlier exemptions plus this one pass
                            ' the cap, the exemption shrinks to what remains, e.g. accumulated
                            ' 300, this 450, cap 500 leaves 200 exempt and slot 3 pinned at 500.
                            mKF(1) = CDbl(MontoMaximoX10 - AcumEx)
                            If mKF(1) < 0 Then mKF(1) = 0
                            mKF(3) = MontoMaximoX10
                        Else
                            ' Otherwise slot 3 becomes the new accumulated exemption for the week.
                            mKF(3) = CDbl(AcumEx + mKF(3))
                        End If


                    End If
                End With
            End With

            Return mKF

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works like the double-hour helper but on a 7-hour divisor, with the cap always 5 daily bases
    ''' whatever the category, and without checking the week's accumulated exemption; it returns
    ''' amount, exempt, taxed and exempt again in slots 0 to 3.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal Horas As Double, _
                                           ByVal MontoAnterior As Double, _
                                           ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mKF(4), MontoMaximoX10, TOPE As Double

            With mTRABAJADOR

                If Horas > 0 Then
                    TOPE = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    MontoMaximoX10 = TOPE * 5

                    ' Fixed-hour rate: SueldoDiario 350 gives 50 per hour, 100 double, and 4 hours
                    ' give 400.
                    mKF(0) = ((.SueldoDiario / 7) * 2) * Horas


                    ' At or below the minimum wage the whole amount is exempt and nothing is
                    ' taxed.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        mKF(1) = mKF(0)
                        mKF(3) = mKF(0)
                    Else
                        ''----------------------------------------------------------
                        '' CONCEPTO EXENTO FAVOR
                        ''----------------------------------------------------------
                        '06 Ago 2014
                        If mKF(0) / 2 <= MontoMaximoX10 Then
                            ' Half fits under the cap of 5 bases, so the amount splits evenly into
                            ' exempt and taxed.
                            mKF(1) = CDbl(mKF(0) / 2)
                            mKF(2) = CDbl(mKF(0) / 2)
                            mKF(3) = CDbl(mKF(0) / 2)
                        Else
                            ' Over the cap, the cap is exempt and the rest taxed, e.g. 1000 with
                            ' cap 400 gives 400 and 600.
                            mKF(1) = MontoMaximoX10
                            mKF(2) = mKF(0) - MontoMaximoX10
                            mKF(3) = MontoMaximoX10
                        End If
                    End If
                End If
            End With

            Return mKF

        Catch ex As Exception
            ' On error the message is shown and the function returns Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function
End Class
