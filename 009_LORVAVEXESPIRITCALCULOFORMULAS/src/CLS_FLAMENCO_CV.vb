' Computes payroll concept amounts for one worker and period by writing into the shared concept
' collection, whose entries are keyed by codes such as "01", "05" or "10". Each public p_ method
' reads captured inputs (Capturado, Cap1 to Cap3) or worker data, sets the concept's Total, then
' splits it into Exento and Gravado. Most of these methods also add their Total into the running
' "PGR1" sum. The overtime method first sums the worker's overtime rows and then passes hours or
' days to four private helpers. Each helper returns a four-slot array holding an amount, an exempt
' part and a part added to "PGR1". Each method catches its own errors and shows them in a message
' box, and any writes made before the error stay in place.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.F970

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept "01" from one of three sources: captured days in Cap1 (times SueldoDiario, and
    ''' also copied into "DVIG"), a captured amount in Cap2, or, when "01" is not captured, the days
    ''' held in "DVIG". Example: Cap1 = 7 and SueldoDiario = 300 give DVIG.Total = 7 and a Total of
    ''' 2100. The function declares no return type and returns nothing, so its only effect is on the
    ''' collection.
    ''' </summary>
    Public Function p_01_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)


        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ' Cap2 is taken as a ready amount, not as days, and is used only when Cap1
                        ' is 0.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' When "DVIG" was captured, its Total becomes the day count for the
                        ' salary.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Neither concept was captured, so the day count still comes from
                            ' DVIG.Total, and the kardex data is loaded before the validity check
                            ' runs.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            Call mTRABAJADOR.LoadKardexBasico()

                            ' And does not short-circuit, so GetValidaSueldosVigenciaMovimiento is
                            ' called even when modo is not "N". Only when both conditions hold
                            ' does the salary come from vig_sueldo_diario, which is filled by the
                            ' call below, instead of from days times SueldoDiario.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then


                                Call mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())

                                ' Here Total is vig_sueldo_diario as it stands, not multiplied by
                                ' Cap1.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else

                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                            End If
                        End If
                    End If
                    ' Exento is zeroed on every path, so Gravado equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With



            End With
        Catch ex As Exception
            ' A failure is only shown; whatever was already written to the concepts stays.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills "02P" either from a captured Cap1, taken as the amount, or from the day count in
    ''' "DPXP" times SueldoDiario, which is also written back into Cap1. Example: DPXP.Total = 5 and
    ''' SueldoDiario = 300 give Cap1 = 5 and Total = 1500. Unlike most sibling methods, it does not
    ''' add into "PGR1".
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    ' A captured entry with a Cap1 of 0 gives a Total of 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the amount for "03", without checking
    ''' Capturado, and adds the result to "PGR1". If all three are 0, Total keeps the value it
    ''' already held, and that value is still added.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is accumulated, not assigned, so running this method twice in one
                ' calculation adds "03" twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Converts a captured count in Cap1 into an amount by multiplying it by
    ''' gPARAMS02.CuartosExtras; for example, 2 with a parameter of 150 gives 300. When "04" is not
    ''' captured or Cap1 is 0, Total is left as it was before it is added to "PGR1".
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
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
    ''' Copies the captured Cap1 straight into the "04A" Total with no multiplier, then adds Total
    ''' to "PGR1" as fully taxable.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Works out pending days in "DPEND" and pays them in "05" at SueldoDiario per day, with
    ''' "05".Cap1 holding the day count.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                ' A captured DPEND with a non-zero Cap1 wins. A captured DPEND whose Cap1 is 0
                ' skips both branches and leaves the existing values.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                    ' Reached only when DPEND was not captured, PercPeriodoAnt is 0, the last
                    ' movement is "A" or "R", and its date lies between the previous period's
                    ' start and end dates. DateDiff with DayOfYear counts whole days from that
                    ' movement to the current period's start. A movement on the 10th and a period
                    ' starting on the 16th give 6 days, so with SueldoDiario = 300 the "05" Total
                    ' is 1800.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
                ' A captured "05" overrides what was computed above, using Cap2 as the amount,
                ' while Cap1 keeps any day count set earlier.
                If .Item("05").Capturado Then
                    .Item("05").Total = .Item("05").Cap2
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same selection as "03": the first non-zero of Cap1, Cap2 and Cap3 becomes the "06"
    ''' Total, without checking Capturado, and is added to "PGR1". If all three are zero, the prior
    ''' Total is kept.
    ''' </summary>
    Public Function p_06_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Recomputes overtime concepts "10", "11", "17" and "18" and the exempt mirrors "EX10", "EX17"
    ''' and "EX18" from the worker's overtime rows. The rows are first summed into one working
    ''' object. The week type then decides whether the *Actuales or the *Anteriores figures are
    ''' paid.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime collection nothing is reset or computed, so earlier values of these
        ' concepts stay.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mCONCEPTOS
                    Dim DobleVIP As Double
                    Dim TriplesVIP As Double
                    Dim RetornoDoblesVIP() As Double
                    Dim RetornoTriplesVIP() As Double
                    Dim RetornoFestivosVIP() As Double

                    Dim RetornoDescansosVIP() As Double

                    ' Each run starts these concepts from zero so that the additions below do not
                    ' pile onto a previous run's values; "EXEN" and "PGR1" are not reset here.
                    .Item("10").Cap1 = 0
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0

                    ' The captured triple hours must be read here, before "11".Cap1 is zeroed two
                    ' lines below.
                    Dim TriplesCapturados As Double = IIf(.Item("11").Capturado, .Item("11").Cap1, 0)
                    .Item("10").Exento = 0
                    .Item("11").Cap1 = 0
                    .Item("11").Total = 0
                    .Item("17").Cap1 = 0
                    .Item("17").Total = 0
                    .Item("17").Exento = 0
                    .Item("EX17").Total = 0
                    .Item("18").Cap1 = 0
                    .Item("18").Total = 0
                    .Item("18").Exento = 0
                    .Item("EX18").Total = 0


                    ' "BIMS" is zeroed and is not written again in this method.
                    .Item("BIMS").Total = 0
                    Dim HorasVIP As New CLS_TIEMPoEXTRA
                    ' Sums every row's descanso, festivo and overtime counters into HorasVIP;
                    ' ClavePeriodo ends up as the last row's key.
                    For Each HorasAcumuladas As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        With HorasVIP
                            'Usamos variable de trabajo VIP para formatear totales
                            .DescansoActuales = .DescansoActuales + HorasAcumuladas.DescansoActuales
                            .DescansoAnteriores = .DescansoAnteriores + HorasAcumuladas.DescansoAnteriores
                            .DescansoTotal = .DescansoTotal + HorasAcumuladas.DescansoTotal

                            .FestivoActual = .FestivoActual + HorasAcumuladas.FestivoActual
                            .FestivoAnteriores = .FestivoAnteriores + HorasAcumuladas.FestivoAnteriores
                            .FestivoTotal = .FestivoTotal + HorasAcumuladas.FestivoTotal

                            .HorasExtraActuales = .HorasExtraActuales + HorasAcumuladas.HorasExtraActuales
                            .HorasExtraAnteriores = .HorasExtraAnteriores + HorasAcumuladas.HorasExtraAnteriores
                            .HorasExtraTotales = .HorasExtraTotales + HorasAcumuladas.HorasExtraTotales

                            .ClavePeriodo = HorasAcumuladas.ClavePeriodo
                            ' Total is reused as a counter. It rises by one each time a row's
                            ' Semana differs from the row before it, and the first row is compared
                            ' with HorasVIP's starting Semana. If the starting Semana were 0, rows
                            ' for weeks 10, 10 and 11 would give 2.
                            .Total = .Total + IIf(.Semana <> HorasAcumuladas.Semana, 1, 0)
                            .Semana = HorasAcumuladas.Semana
                        End With
                    Next

                    Dim HorasExtra As Double
                    Dim DescanosVIP_TRUNC As Double = 0


                    Dim nTriples As Integer = 18
                    Dim nExentos As Double
                    Dim MontoAnterior As Double

                    ' Any week change counted above makes nExentos 2, otherwise it is 1. It
                    ' multiplies the exempt ceiling in the doubles and descanso helpers, and Total
                    ' is cleared afterwards because it served only as the counter.
                    nExentos = IIf(HorasVIP.Total > 0, 2, 1)


                    HorasVIP.Total = 0


                    ' IsSemanaTrunca selects the figures: a full week pays the *Actuales fields,
                    ' an incomplete week the *Anteriores fields.
                    If Not HorasVIP.IsSemanaTrunca Then
                        'semana con días completos

                        If HorasVIP.HorasExtraActuales > nTriples Then
                            ' Beyond nTriples (18) hours, the first 18 are paid as doubles and the
                            ' rest as triples; for example, 21 hours give 18 doubles and 3
                            ' triples.
                            HorasExtra = nTriples
                            ' The helper's array slots are posted as follows: slot 0 to the
                            ' concept Total, slot 1 to its exempt mirror and Exento, and slot 2 to
                            ' "PGR1".
                            RetornoDoblesVIP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtra, 0, nExentos, .Item("10").Exento_UMA)
                            .Item("10").Cap1 = .Item("10").Cap1 + HorasExtra
                            .Item("10").Total = .Item("10").Total + RetornoDoblesVIP(0)
                            .Item("EX10").Total = .Item("EX10").Total + RetornoDoblesVIP(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + RetornoDoblesVIP(2)

                            .Item("10").Exento = .Item("10").Exento + RetornoDoblesVIP(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            HorasExtra = HorasVIP.HorasExtraActuales - nTriples

                            'buscamos si se capturo manualmente triples
                            If TriplesCapturados <> 0 Then
                                ' Manually captured triple hours replace the computed excess; for
                                ' example, 21 hours with 5 captured pays 5 triple hours, not 3.
                                HorasExtra = TriplesCapturados
                            End If

                            RetornoTriplesVIP = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtra)
                            .Item("11").Cap1 = .Item("11").Cap1 + HorasExtra
                            .Item("11").Total = .Item("11").Total + RetornoTriplesVIP(0)
                            .Item("PGR1").Total = .Item("PGR1").Total + RetornoTriplesVIP(2)

                            ' Triples carry no exempt part, so all of "11" is taxable.
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        Else
                            'Doble
                            HorasExtra = HorasVIP.HorasExtraActuales
                            ' At or below 18 hours all hours are doubles, and triples are paid
                            ' only when they were captured by hand.
                            RetornoDoblesVIP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtra, 0, nExentos, .Item("10").Exento_UMA)
                            .Item("10").Cap1 = .Item("10").Cap1 + HorasExtra
                            .Item("10").Total = .Item("10").Total + RetornoDoblesVIP(0)
                            .Item("EX10").Total = .Item("EX10").Total + RetornoDoblesVIP(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + RetornoDoblesVIP(2)
                            .Item("10").Exento = .Item("10").Exento + RetornoDoblesVIP(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            If TriplesCapturados <> 0 Then
                                HorasExtra = TriplesCapturados
                                RetornoTriplesVIP = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtra)
                                .Item("11").Cap1 = .Item("11").Cap1 + HorasExtra
                                .Item("11").Total = .Item("11").Total + RetornoTriplesVIP(0)
                                .Item("PGR1").Total = .Item("PGR1").Total + RetornoTriplesVIP(2)

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If
                        End If
                        ' A non-zero "17".Cap2 is taken as the festivo amount. Total becomes Cap2,
                        ' the exempt part is still computed from FestivoActual by the helper, and
                        ' Cap1 is not increased.
                        If .Item("17").Cap2 <> 0 Then
                            HorasExtra = HorasVIP.FestivoActual
                            ' The exempt amount already given to doubles is passed as
                            ' MontoAnterior.
                            RetornoFestivosVIP = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtra, RetornoDoblesVIP(1), nExentos, .Item("17").Exento_UMA)

                            .Item("17").Total = .Item("17").Cap2
                            .Item("EX17").Total = .Item("EX17").Total + RetornoFestivosVIP(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + RetornoFestivosVIP(2)
                            .Item("17").Exento = .Item("17").Exento + RetornoFestivosVIP(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            HorasExtra = HorasVIP.FestivoActual
                            RetornoFestivosVIP = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtra, RetornoDoblesVIP(1), nExentos, .Item("17").Exento_UMA)
                            .Item("17").Cap1 = .Item("17").Cap1 + HorasExtra
                            .Item("17").Total = .Item("17").Total + RetornoFestivosVIP(0)
                            .Item("EX17").Total = .Item("EX17").Total + RetornoFestivosVIP(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + RetornoFestivosVIP(2)
                            .Item("17").Exento = .Item("17").Exento + RetornoFestivosVIP(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If


                        HorasExtra = HorasVIP.DescansoActuales
                        ' Descansos receive, as MontoAnterior, the exempt amounts already given to
                        ' doubles and festivos combined.
                        RetornoDescansosVIP = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasExtra, RetornoDoblesVIP(1) + RetornoFestivosVIP(1), nExentos, .Item("18").Exento_UMA)
                        .Item("18").Cap1 = .Item("18").Cap1 + HorasExtra
                        .Item("18").Total = .Item("18").Total + RetornoDescansosVIP(0)
                        .Item("EX18").Total = .Item("EX18").Total + RetornoDescansosVIP(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + RetornoDescansosVIP(2)
                        .Item("18").Exento = .Item("18").Exento + RetornoDescansosVIP(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        'CUANDO SEMANA INCOMPLETA
                        If HorasVIP.HorasExtraAnteriores > nTriples Then
                            ' For an incomplete week the same 18-hour split applies to
                            ' HorasExtraAnteriores, and captured triple hours are not applied.
                            HorasExtra = nTriples
                            RetornoDoblesVIP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtra, 0, nExentos, .Item("10").Exento_UMA)
                            DobleVIP = RetornoDoblesVIP(0)
                            TriplesVIP = RetornoDoblesVIP(1)
                            MontoAnterior = RetornoDoblesVIP(2)

                            ' The helper is called twice with the same hours. The second call
                            ' passes the first call's exempt slot as MontoAnterior, and only the
                            ' second array is posted to the concepts.
                            RetornoDoblesVIP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtra, TriplesVIP, nExentos, .Item("10").Exento_UMA)

                            .Item("10").Cap1 = .Item("10").Cap1 + HorasExtra
                            .Item("10").Total = .Item("10").Total + RetornoDoblesVIP(0)
                            .Item("EX10").Total = .Item("EX10").Total + RetornoDoblesVIP(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + RetornoDoblesVIP(2)

                            HorasExtra = HorasVIP.HorasExtraAnteriores - nTriples

                            ' Triples in this branch update "11" only; nothing from them is added
                            ' to "PGR1" here.
                            RetornoTriplesVIP = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasExtra)
                            DobleVIP = RetornoTriplesVIP(0)
                            TriplesVIP = RetornoTriplesVIP(1)
                            MontoAnterior = RetornoTriplesVIP(2)
                            .Item("11").Cap1 = .Item("11").Cap1 + HorasExtra
                            .Item("11").Total = .Item("11").Total + RetornoTriplesVIP(0)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        Else
                            HorasExtra = HorasVIP.HorasExtraAnteriores
                            RetornoDoblesVIP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtra, 0, nExentos, .Item("10").Exento_UMA)
                            DobleVIP = RetornoDoblesVIP(0)
                            TriplesVIP = RetornoDoblesVIP(1)
                            MontoAnterior = RetornoDoblesVIP(2)


                            RetornoDoblesVIP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasExtra, TriplesVIP, nExentos, .Item("10").Exento_UMA)

                            .Item("10").Cap1 = .Item("10").Cap1 + HorasExtra
                            .Item("10").Total = .Item("10").Total + RetornoDoblesVIP(0)
                            .Item("EX10").Total = .Item("EX10").Total + RetornoDoblesVIP(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + RetornoDoblesVIP(2)

                        End If
                        ' Exento for "10" is posted once after either branch, using the second
                        ' doubles call.
                        .Item("10").Exento = .Item("10").Exento + RetornoDoblesVIP(1)
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        'FESTIVOS
                        If .Item("17").Cap2 <> 0 Then
                            ' When a festivo amount is captured in Cap2, this branch replaces only
                            ' Total and leaves EX17, PGR1, Exento and Cap1 untouched.
                            HorasExtra = HorasVIP.FestivoAnteriores
                            RetornoFestivosVIP = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtra, RetornoDoblesVIP(1), nExentos, .Item("17").Exento_UMA)
                            .Item("17").Total = .Item("17").Cap2
                        Else
                            HorasExtra = HorasVIP.FestivoAnteriores
                            RetornoFestivosVIP = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtra, RetornoDoblesVIP(1), nExentos, .Item("17").Exento_UMA)


                            DobleVIP = RetornoFestivosVIP(0)
                            TriplesVIP = RetornoFestivosVIP(1)
                            MontoAnterior = RetornoFestivosVIP(2)

                            ' As with doubles, the festivo helper runs twice and the second result
                            ' is posted, but here the second call receives the first call's amount
                            ' slot rather than its exempt slot.
                            RetornoFestivosVIP = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasExtra, DobleVIP, nExentos, .Item("17").Exento_UMA)

                            .Item("17").Cap1 = .Item("17").Cap1 + HorasExtra
                            .Item("17").Total = .Item("17").Total + RetornoFestivosVIP(0)
                            .Item("EX17").Total = .Item("EX17").Total + RetornoFestivosVIP(1)
                            .Item("PGR1").Total = .Item("PGR1").Total + RetornoFestivosVIP(2)
                            .Item("17").Exento = .Item("17").Exento + RetornoFestivosVIP(1)
                        End If
                        ' Gravado is recomputed after either festivo branch.
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        'DESCANSOS
                        HorasExtra = HorasVIP.DescansoAnteriores
                        RetornoDescansosVIP = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasExtra, RetornoDoblesVIP(1) + RetornoFestivosVIP(1), nExentos, .Item("18").Exento_UMA)
                        DobleVIP = RetornoDescansosVIP(0)
                        TriplesVIP = RetornoDescansosVIP(1)
                        MontoAnterior = RetornoDescansosVIP(2)

                        ' The descanso helper likewise runs twice, the second time with the first
                        ' call's amount as MontoAnterior, and only the second result is posted.
                        RetornoDescansosVIP = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasExtra, DobleVIP, nExentos, .Item("18").Exento_UMA)

                        .Item("18").Cap1 = .Item("18").Cap1 + HorasExtra
                        .Item("18").Total = .Item("18").Total + RetornoDescansosVIP(0)
                        .Item("EX18").Total = .Item("EX18").Total + RetornoDescansosVIP(1)
                        .Item("PGR1").Total = .Item("PGR1").Total + RetornoDescansosVIP(2)
                        .Item("18").Exento = .Item("18").Exento + RetornoDescansosVIP(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    End If
                    ' EXEN is not reset in this method, so the three exempt mirrors are added onto
                    ' its current value.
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
    ''' Uses an hourly rate of SueldoDiario / 8, tripled; SueldoDiario 400 and 3 hours give 450.
    ''' Slot 2, the part added to "PGR1", equals the amount. Slot 1 (exempt) stays 0, and zero or
    ''' negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim RetornoVIP(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    RetornoVIP(0) = (.SueldoDiario / 8) * 3 * Horas


                    RetornoVIP(2) = RetornoVIP(0)

                    RetornoVIP(2) = RetornoVIP(0)

                End If
            End With
            Return RetornoVIP
        Catch ex As Exception
            ' On an error the message is shown and the function ends without a Return, giving
            ' Nothing, so a caller that indexes the result raises in its own handler.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays double-time hours and splits the pay into exempt and "PGR1" parts. The amount is
    ''' (SueldoDiario / 8) * 2 * Horas. The exempt ceiling is UMA_Diario or SalarioMinimoDf, chosen
    ''' by ExentoUMA, times 5 times nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double,
                                               ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()

        'MontoAnterior, calculado a doble, minimo o horas extras triples

        Dim RetornoVIP(3) As Double
        Dim TempExento As Double

        Try
            With mTRABAJADOR
                ' Horas of 0 or less returns the four zeros.
                If Horas > 0 Then
                    ' With the chosen parameter at 100, the ceiling is 500 for nExentos 1 and 1000
                    ' for nExentos 2.
                    TempExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                    RetornoVIP(0) = (.SueldoDiario / 8) * 2 * Horas ' Hrs_Extras_2

                    ' A worker at or below SalarioMinimoDf gets the whole amount as exempt, and
                    ' slot 2 stays 0, so nothing is added to "PGR1".
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'PARA AQUELLOS TRABJADORES QUE PERCIBEN EL SALARIO MINIMO

                        'Si las extras son menores o iguales a excendente, entonces todas las horas son exentas y no hay Triples
                        RetornoVIP(1) = RetornoVIP(0)

                    Else

                        ' Otherwise half the amount is tested against the ceiling. With a ceiling
                        ' of 500, SueldoDiario 400 and 9 hours give 900; half is 450, within 500,
                        ' so 450 is exempt and 450 goes to "PGR1". At 18 hours the amount is 1800;
                        ' half is 900, over 500, so 500 is exempt and 1300 goes to "PGR1".
                        If RetornoVIP(0) / 2 <= TempExento Then

                            RetornoVIP(1) = RetornoVIP(0) / 2
                            RetornoVIP(2) = RetornoVIP(0) / 2
                        Else

                            'SON MAYORES A LAS PERMITIDAS
                            RetornoVIP(1) = TempExento
                            RetornoVIP(2) = RetornoVIP(0) - TempExento

                        End If
                    End If
                End If
            End With
            Return RetornoVIP
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same split as the doubles helper but per day. The amount is SueldoDiario * 2 *
    ''' Dias; for example, 400 and 1 day give 800, and half of it is tested against parameter * 5 *
    ''' nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double,
                                               ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()

        'MontoAnterior, calculado a doble, minimo o horas extras triples

        Dim RetornoVIP(3) As Double
        Dim TempExento As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    TempExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                    RetornoVIP(0) = .SueldoDiario * 2 * Dias  'DIAS DE DESCANSO POR 2

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'PARA AQUELLOS TRABAJADORES QUE PERCIBEN EL SALARIO MINIMO

                        'Si las extras son menores o iguales a excendente, entonces todas las horas son exentas y no hay Triples
                        RetornoVIP(1) = RetornoVIP(0)

                    Else

                        ' With a ceiling of 500, half of 800 is 400, which is within the ceiling,
                        ' so 400 is exempt and 400 goes to "PGR1".
                        If RetornoVIP(0) / 2 <= TempExento Then

                            RetornoVIP(1) = RetornoVIP(0) / 2
                            RetornoVIP(2) = RetornoVIP(0) / 2
                        Else

                            'SON MAYORES A LAS PERMITIDAS
                            RetornoVIP(1) = TempExento
                            RetornoVIP(2) = RetornoVIP(0) - TempExento

                        End If
                    End If
                End If
            End With
            Return RetornoVIP
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Festivo days use the same amount and split as descansos. The nExentos received is replaced
    ''' by Dias rounded up to a whole number, so the ceiling grows with each started day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double,
                                               ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()

        'MontoAnterior, calculado a doble, minimo o horas extras triples

        Dim RetornoVIP(3) As Double
        Dim TempExento As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim DiasAnterioresVIP As Double
                    DiasAnterioresVIP = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Rounds up through Decimal.Truncate: 1.5 days give 2, 2 days give 2 and 0.25
                    ' gives 1. With the parameter at 100 these give ceilings of 1000, 1000 and
                    ' 500.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Add(Decimal.Truncate(Dias), 1), Decimal.Truncate(Dias))
                    TempExento = (DiasAnterioresVIP) * 5 * nExentos

                    RetornoVIP(0) = .SueldoDiario * 2 * Dias  'DIAS DE DESCANSO POR 2

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        'PARA AQUELLOS TRABAJADORES QUE PERCIBEN EL SALARIO MINIMO

                        'Si las extras son menores o iguales a excendente, entonces todas las horas son exentas y no hay Triples
                        RetornoVIP(1) = RetornoVIP(0)

                    Else

                        If RetornoVIP(0) / 2 <= TempExento Then

                            RetornoVIP(1) = RetornoVIP(0) / 2
                            RetornoVIP(2) = RetornoVIP(0) / 2
                        Else

                            'SON MAYORES A LAS PERMITIDAS
                            RetornoVIP(1) = TempExento
                            RetornoVIP(2) = RetornoVIP(0) - TempExento

                        End If
                    End If
                End If
            End With
            Return RetornoVIP
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

End Class
