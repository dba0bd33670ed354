' Computes payroll concept amounts for one worker and one period, writing Cap1, Total, Exento and
' Gravado of concepts looked up by key in a shared concept collection. Each concept routine takes
' captured values (Capturado, Cap1 to Cap3) when present, and otherwise derives the amount from
' days and the worker's daily salary. Most routines add their result into the running "PGR1"
' total, so each extra call adds again. The overtime routine sums the weekly records and splits
' the hours into double and triple pay, holiday days and rest days. It uses private helpers that
' return [total, exempt, taxed] arrays and adds the exempt parts into "EXEN". Exceptions are
' caught and shown in a message box rather than passed on, so the caller keeps running.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CLS_FORMULARIO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills concept "01" by one of three routes: captured "01" (Cap1 as days, or Cap2 as a fixed
    ''' amount, otherwise zero), captured "DVIG" days, or the default that takes the days from DVIG.
    ''' For example, Cap1 = 7 and SueldoDiario = 300 give Total = 2100, and DVIG.Total is set to 7.
    ''' Unlike most routines here, it does not add to PGR1.
    ''' </summary>
    Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' Captured days are written back to DVIG, so anything that reads DVIG
                            ' afterwards sees the same day count.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ' When no days are captured, Cap2 is taken as a ready amount and is not
                        ' multiplied by the salary.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    ElseIf .Item("DVIG").Capturado Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                        mTRABAJADOR.LoadKardexBasico()
                        ' The vigencia path needs both the company and payroll-type check to pass
                        ' and modo = "N". Because `And` is used, the check runs even when modo is
                        ' something else.
                        If (mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim())) And (modo = "N") Then
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())
                            ' The amount is vig_sueldo_diario as it stands after the call above,
                            ' used as is and not multiplied by Cap1.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If


                    End If
                    ' The concept is fully taxed: with Exento at zero, Gravado equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept "02P". A captured Cap1 is taken directly as the amount, not as days. Otherwise
    ''' the day count comes from DPXP.Total times the daily salary, for example 5 × 300 = 1500. The
    ''' result is fully taxed and is not added to PGR1.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 keeps the day count so the captured and derived cases both leave the
                    ' days visible on the concept.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total for concept "03" is the first nonzero value among Cap1, Cap2 and Cap3. For example,
    ''' Cap1 = 0 and Cap2 = 500 give 500. When all three are zero, Total keeps its previous value
    ''' and that value is still added to PGR1.
    ''' </summary>
    Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' PGR1 is a running sum, so calling this routine twice in one calculation adds
                ' 03's total twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same Cap1/Cap2/Cap3 rule to the same concept "03" and also adds to PGR1. If both
    ''' routines for "03" run in one calculation, PGR1 receives the total once per call.
    ''' </summary>
    Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "04" is the captured quantity times the global CuartosExtras rate, for example 3 ×
    ''' 150 = 450. When nothing is captured or Cap1 is zero, Total is left as it was but is still
    ''' added to PGR1 and taxed in full.
    ''' </summary>
    Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * LORVAVEX.ESPIRIT.gPARAMS02.CuartosExtras
                    End If
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "04A" copies a captured Cap1 as the amount, including zero. When not captured, the
    ''' existing Total is kept and added to PGR1.
    ''' </summary>
    Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("04A").Capturado Then
                    .Item("04A").Total = .Item("04A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("04A").Total
                .Item("04A").Exento = 0
                .Item("04A").Gravado = .Item("04A").Total - .Item("04A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays pending days through concept "05" using "DPEND" as the day count. Captured nonzero
    ''' DPEND.Cap1 days are used directly. Otherwise days are derived only when the worker had no
    ''' perceptions last period, the last movement is "A" or "R", and it falls inside the previous
    ''' period. The amount is days × SueldoDiario.
    ''' </summary>
    Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' Both bounds are inclusive, so a movement on the first or last day of the
                    ' previous period still qualifies.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts whole days between the two dates. For
                        ' example, a movement on the 10th and a period start on the 16th give 6
                        ' days, which at 300 per day gives 1800.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' This is added even when neither branch set "05", in which case its previous
                ' Total is carried into PGR1.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes overtime (10 doubles, 11 triples), holiday (17) and rest day (18) pay from the
    ''' weekly records, and does nothing if the collection is Nothing. The exempt share is tracked
    ''' in EX10, EX17 and EX18, and the taxed share goes to PGR1. The non-truncated branch uses the
    ''' current-week fields; the truncated branch uses the previous-week fields.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mCONCEPTOS
                    Dim MontoAnterior As Double
                    Dim MontoExento As Double
                    Dim MontoGravado As Double
                    Dim Horas As Double
                    Dim Dias As Double
                    Dim MontosDobles() As Double
                    Dim MontosTriples() As Double
                    ' Pre-sized so the truncated branch can still read MontosFestivo(1) further
                    ' down when a captured holiday amount skips the holiday helper; the value read
                    ' is then 0.
                    Dim MontosFestivo(3) As Double
                    Dim MontosDescanso() As Double
                    Dim TotalHoras As Double
                    Dim nExentos As Double
                    Dim TotalHorasSem1 As Integer

                    .Item("10").Cap1 = 0
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    ' Captured triple hours are saved before "11" is cleared, so a manual count
                    ' can later replace the computed excess.
                    Dim nTriplesCapturadas As Double = .Item("11").Cap1
                    .Item("11").Cap1 = 0
                    .Item("11").Total = 0
                    .Item("BIMS").Total = 0

                    ' One aggregate object collects all weekly records; each sum starts from the
                    ' values of a new instance.
                    Dim mHorasExtra As New CLS_TIEMPoEXTRA
                    For Each mHorasExtraAux As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        With mHorasExtra
                            .DescansoActuales = .DescansoActuales + mHorasExtraAux.DescansoActuales
                            .DescansoAnteriores = .DescansoAnteriores + mHorasExtraAux.DescansoAnteriores
                            .DescansoTotal = .DescansoTotal + mHorasExtraAux.DescansoTotal
                            .FestivoActual = .FestivoActual + mHorasExtraAux.FestivoActual
                            .FestivoAnteriores = .FestivoAnteriores + mHorasExtraAux.FestivoAnteriores
                            .FestivoTotal = .FestivoTotal + mHorasExtraAux.FestivoTotal
                            .HorasExtraActuales = .HorasExtraActuales + mHorasExtraAux.HorasExtraActuales
                            .HorasExtraAnteriores = .HorasExtraAnteriores + mHorasExtraAux.HorasExtraAnteriores
                            .HorasExtraTotales = .HorasExtraTotales + mHorasExtraAux.HorasExtraTotales
                            .ClavePeriodo = mHorasExtraAux.ClavePeriodo
                            ' Total is used as a week counter. It goes up each time a record's
                            ' Semana differs from the one seen before it (for the first record,
                            ' from the new instance's Semana). Records for weeks 5 and 6 therefore
                            ' count 2 when the starting Semana matches neither.
                            .Total += IIf(mHorasExtra.Semana <> mHorasExtraAux.Semana, 1, 0)
                            ' After the loop, Semana and ClavePeriodo hold the last record's
                            ' values.
                            .Semana = mHorasExtraAux.Semana
                        End With
                    Next

                    TotalHoras = 0
                    ' Hours up to this threshold are paid double; anything above it is paid
                    ' triple.
                    TotalHorasSem1 = 18
                    ' More than one week doubles the weekly exempt cap in the helpers. For
                    ' example, records from two different weeks give nExentos = 2.
                    nExentos = IIf(mHorasExtra.Total > 1, 2, 1)
                    ' The week count is cleared after deciding nExentos, so the aggregate's Total
                    ' does not carry it.
                    mHorasExtra.Total = 0

                    If mHorasExtra.IsSemanaTrunca = False Then
                        'Semana Actual
                        If (mHorasExtra.HorasExtraActuales > TotalHorasSem1) Then
                            ' For example, 22 current hours split into 18 double and 4 triple. At
                            ' SueldoDiario 400 that gives 400/8×2×18 = 1800 double and 400/8×3×4 =
                            ' 600 triple.
                            Horas = TotalHorasSem1

                            MontosDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nExentos, .Item("10").Exento_UMA)
                            .Item("10").Cap1 = .Item("10").Cap1 + Horas
                            .Item("10").Total = .Item("10").Total + MontosDobles(0)
                            .Item("EX10").Total = .Item("EX10").Total + MontosDobles(1)
                            ' Only the taxed part (index 2) goes to PGR1; the exempt part (index
                            ' 1) goes to EX10 and the concept's Exento.
                            .Item("PGR1").Total = .Item("PGR1").Total + MontosDobles(2)
                            .Item("10").Exento = .Item("10").Exento + MontosDobles(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            Horas = mHorasExtra.HorasExtraActuales - TotalHorasSem1
                            ' A captured triple count overrides the computed excess over 18 hours.
                            If nTriplesCapturadas <> 0 Then Horas = nTriplesCapturadas
                            MontosTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            .Item("11").Cap1 = .Item("11").Cap1 + Horas
                            .Item("11").Total = .Item("11").Total + MontosTriples(0)
                            .Item("PGR1").Total = .Item("PGR1").Total + MontosTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        Else
                            Horas = mHorasExtra.HorasExtraActuales
                            MontosDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nExentos, .Item("10").Exento_UMA)
                            .Item("10").Cap1 = .Item("10").Cap1 + Horas
                            .Item("10").Total = .Item("10").Total + MontosDobles(0)
                            .Item("EX10").Total = .Item("EX10").Total + MontosDobles(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + MontosDobles(2)
                            .Item("10").Exento = .Item("10").Exento + MontosDobles(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' At or under the threshold, triples are computed only when hours were
                            ' captured.
                            If nTriplesCapturadas <> 0 Then
                                Horas = nTriplesCapturadas
                                MontosTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                                .Item("11").Cap1 = .Item("11").Cap1 + Horas
                                .Item("11").Total = .Item("11").Total + MontosTriples(0)
                                .Item("PGR1").Total = .Item("PGR1").Total + MontosTriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If
                        End If

                        'Festivo

                        If .Item("17").Cap2 <> 0 Then
                            Dias = mHorasExtra.FestivoActual
                            ' The holiday exempt cap is worked out inside the helper from the day
                            ' count, not from nExentos.
                            MontosFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontosDobles(1), nExentos, .Item("17").Exento_UMA)
                            ' With Cap2 captured, the holiday total is the captured amount, while
                            ' the exempt and taxed parts still come from the day-based
                            ' calculation.
                            .Item("17").Total = .Item("17").Cap2
                            .Item("EX17").Total = .Item("EX17").Total + MontosFestivo(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + MontosFestivo(2)
                            .Item("17").Exento = .Item("17").Exento + MontosFestivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            Dias = mHorasExtra.FestivoActual
                            MontosFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontosDobles(1), nExentos, .Item("17").Exento_UMA)
                            .Item("17").Cap1 = .Item("17").Cap1 + Dias
                            .Item("17").Total = .Item("17").Total + MontosFestivo(0)
                            .Item("EX17").Total = .Item("EX17").Total + MontosFestivo(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + MontosFestivo(2)
                            .Item("17").Exento = .Item("17").Exento + MontosFestivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                        'Descanso
                        Dias = mHorasExtra.DescansoActuales
                        ' The combined double and holiday exempt amounts are passed as
                        ' MontoAnterior.
                        MontosDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, MontosDobles(1) + MontosFestivo(1), nExentos, .Item("18").Exento_UMA)
                        .Item("18").Cap1 = .Item("18").Cap1 + Dias
                        .Item("18").Total = .Item("18").Total + MontosDescanso(0)
                        .Item("EX18").Total = .Item("EX18").Total + MontosDescanso(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + MontosDescanso(2)
                        .Item("18").Exento = .Item("18").Exento + MontosDescanso(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        'SEMANA TRUNCA
                        If (mHorasExtra.HorasExtraAnteriores > TotalHorasSem1) Then
                            ' Same 18-hour split as above, but using the previous week's hours.
                            Horas = TotalHorasSem1

                            MontosDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nExentos, .Item("10").Exento_UMA)
                            MontoAnterior = MontosDobles(0)
                            MontoExento = MontosDobles(1)
                            MontoGravado = MontosDobles(2)
                            ' The helper is called a second time with the first call's exempt
                            ' amount as MontoAnterior. Only this second result is posted to the
                            ' concepts.
                            MontosDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, MontoExento, nExentos, .Item("10").Exento_UMA)
                            .Item("10").Cap1 = .Item("10").Cap1 + Horas
                            .Item("10").Total = .Item("10").Total + MontosDobles(0)
                            .Item("EX10").Total = .Item("EX10").Total + MontosDobles(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + MontosDobles(2)

                            'Semana Anterior
                            Horas = mHorasExtra.HorasExtraAnteriores - TotalHorasSem1
                            MontosTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            MontoAnterior = MontosTriples(0)
                            MontoExento = MontosTriples(1)
                            MontoGravado = MontosTriples(2)

                        Else

                            Horas = mHorasExtra.HorasExtraAnteriores
                            MontosDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, nExentos, .Item("10").Exento_UMA)
                            MontoAnterior = MontosDobles(0)
                            MontoExento = MontosDobles(1)
                            MontoGravado = MontosDobles(2)
                            MontosDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, MontoExento, nExentos, .Item("10").Exento_UMA)
                            .Item("10").Cap1 = .Item("10").Cap1 + Horas
                            .Item("10").Total = .Item("10").Total + MontosDobles(0)
                            .Item("EX10").Total = .Item("EX10").Total + MontosDobles(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + MontosDobles(2)

                        End If

                        ' A captured holiday amount replaces the total, and the holiday helper is
                        ' not called, so MontosFestivo keeps its pre-sized zeros.
                        If .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                        Else

                            Dias = mHorasExtra.FestivoAnteriores
                            MontosFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontosDobles(1), nExentos, .Item("17").Exento_UMA)
                            MontoAnterior = MontosFestivo(0)
                            MontoExento = MontosFestivo(1)
                            MontoGravado = MontosFestivo(2)
                            ' The second holiday call receives the first call's total as
                            ' MontoAnterior, and its result is what gets posted.
                            MontosFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Dias, MontoAnterior, nExentos, .Item("17").Exento_UMA)
                            .Item("17").Cap1 = .Item("17").Cap1 + Dias
                            .Item("17").Total = .Item("17").Total + MontosFestivo(0)
                            .Item("EX17").Total = .Item("EX17").Total + MontosFestivo(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + MontosFestivo(2)

                        End If

                        'Descanso
                        Dias = mHorasExtra.DescansoAnteriores
                        MontosDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, MontosDobles(1) + MontosFestivo(1), nExentos, .Item("18").Exento_UMA)
                        MontoAnterior = MontosDescanso(0)
                        MontoExento = MontosDescanso(1)
                        MontoGravado = MontosDescanso(2)
                        ' As with doubles and holidays, the rest-day figures posted come from the
                        ' second helper call.
                        MontosDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Dias, MontoAnterior, nExentos, .Item("18").Exento_UMA)
                        .Item("18").Cap1 = .Item("18").Cap1 + Dias
                        .Item("18").Total = .Item("18").Total + MontosDescanso(0)
                        .Item("EX18").Total = .Item("EX18").Total + MontosDescanso(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + MontosDescanso(2)

                    End If

                    ' EXEN is a running sum that accumulates the three exempt subtotals on every
                    ' call.
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Triple pay is the hourly wage (SueldoDiario / 8) × 3 × hours. The whole amount goes to taxed
    ''' (index 2), and the exempt entry (index 1) stays 0. Hours of zero or less return all zeros.
    ''' For example, 400/8×3×4 = 600.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim Montos(3) As Double
            With mTRAB
                If Horas > 0 Then
                    Montos(0) = .SueldoDiario / 8 * 3 * Horas
                    Montos(2) = Montos(0)
                    Montos(2) = Montos(0)

                End If
            End With
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double pay is SueldoDiario / 8 × 2 × hours. The exempt cap is the daily UMA (when ExentoUMA)
    ''' or the minimum wage, × 5 × nExentos. For example, with salary 400, 18 hours, a UMA of 100
    ''' and nExentos 1: the total is 1800, the cap is 500, half the total is 900, which exceeds the
    ''' cap, so 500 is exempt and 1300 is taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim FueraRango As Double
            Dim Montos(3) As Double
            With mTRAB
                If Horas > 0 Then
                    FueraRango = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    Montos(0) = .SueldoDiario / 8 * 2 * Horas
                    ' At or below the minimum wage, the whole amount is exempt and the taxed entry
                    ' stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0)
                    Else
                        ' Otherwise half of the amount is exempt unless that half exceeds the cap;
                        ' in that case the cap is exempt and the rest is taxed.
                        If Montos(0) / 2 <= FueraRango Then
                            Montos(1) = Montos(0) / 2
                            Montos(2) = Montos(0) / 2

                        Else
                            Montos(1) = FueraRango
                            Montos(2) = Montos(0) - FueraRango
                        End If
                    End If
                End If
            End With
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day pay is SueldoDiario × 2 × days, with the same exempt rule as doubles: fully exempt
    ''' at or below the minimum wage, otherwise half up to the cap. For example, 2 days at 400 gives
    ''' 1600, and with a cap of 500, 500 is exempt and 1100 taxed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim FueraRango As Double
            Dim Montos(3) As Double
            With mTRAB
                If Dias > 0 Then
                    FueraRango = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    Montos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0)
                    Else
                        If Montos(0) / 2 <= FueraRango Then
                            Montos(1) = Montos(0) / 2
                            Montos(2) = Montos(0) / 2

                        Else
                            Montos(1) = FueraRango
                            Montos(2) = Montos(0) - FueraRango
                        End If
                    End If
                End If
            End With
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday pay is SueldoDiario × 2 × days and uses the same exempt split as the other helpers.
    ''' The difference is that the cap multiplier comes from the day count instead of from the
    ''' caller's nExentos.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim FueraRango As Double
            Dim Montos(3) As Double
            With mTRAB
                If Dias > 0 Then
                    Dim ExentoDiario As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' nExentos is replaced by the day count rounded up. For example, Dias = 1.5
                    ' gives 2, so the cap becomes ExentoDiario × 10, while Dias = 2 stays 2.
                    nExentos = CDbl(IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))
                    FueraRango = ExentoDiario * 5 * nExentos
                    Montos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0)
                    Else
                        If Montos(0) / 2 <= FueraRango Then
                            Montos(1) = Montos(0) / 2
                            Montos(2) = Montos(0) / 2

                        Else
                            Montos(1) = FueraRango
                            Montos(2) = Montos(0) - FueraRango
                        End If
                    End If
                End If
            End With
            Return Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

End Class
