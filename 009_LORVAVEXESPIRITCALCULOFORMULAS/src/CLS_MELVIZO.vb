' Computes payroll perception concepts for one worker and period by reading and writing entries of
' a concept collection keyed by codes such as "01", "03", "10" and "PGR1". Each public calculation
' chooses between values captured on a concept (Cap1, Cap2, Cap3) and values derived from the
' worker's daily salary or from other concepts, then sets Total, Exento and Gravado. Several of
' them add to running totals such as PGR1 and EXEN with +=, so those totals carry whatever they
' held before each call. The overtime calculation sums time-extra rows and prices double hours,
' triple hours, holidays and rest days through four private helpers. Each helper returns a
' four-slot array of amount, exempt part and taxed part, with the exemption capped by gPARAMS02
' UMA or minimum-wage values. Each method catches its own errors and shows them in a message box,
' which leaves the collection partly updated.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports MinetraLogic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO

#Region "Constructor"
    Public Sub New()

    End Sub
#End Region

#Region "Haberes Percepciones"
    ''' <summary>
    ''' Prices the base salary concept "01" and records the days in "DVIG". Example: captured Cap1 =
    ''' 15 with SueldoDiario = 300 gives Total 4500 and DVIG 15. A captured Cap2 is taken as a ready
    ''' amount, and with neither the total is 0. The function never assigns its return value, so it
    ''' returns Nothing; callers read the results from the collection.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else

                        ' When not captured on "01", the day count comes from DVIG: directly if
                        ' DVIG was captured, otherwise through the kardex and salary-validity path
                        ' below.
                        If .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        Else
                            ' Cap1 is filled from DVIG before the branch, so the fallback
                            ' multiplication below uses those days.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            mTRABAJADOR.LoadKardexBasico()
                            ' Because this uses And rather than AndAlso, the validity check always
                            ' runs, even when modo is not "N". Only in "N" mode with a positive
                            ' check does the total come from vig_sueldo_diario instead of days
                            ' times SueldoDiario.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then

                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                    End If
                    ' The whole base salary is taxed: Exento is forced to 0, so Gravado equals
                    ' Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices paternity leave "02P" as DPXP days times SueldoDiario. Example: 5 days at 300 gives
    ''' 1500. When captured, Cap1 is the amount itself and 0 clears it. The extra collections passed
    ''' in are not read here.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim Concepto As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                Concepto = .Item("02P")
                With Concepto

                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Cap1 mirrors the DPXP day count, so the concept shows the days used for
                        ' the amount.
                        .Cap1 = mCONCEPTOS.Item("DPXP").Total
                        .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the "03" amount from the first non-zero of Cap1, Cap2 and Cap3. When all three are
    ''' zero, Total keeps its previous value. It then adds that total to PGR1 and marks it fully
    ''' taxed.
    ''' </summary>
    Public Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With .Item("03")

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                    ' This accumulates, so each call adds the current "03" total to PGR1 again.
                    mCONCEPTOS.Item("PGR1").Total += .Total
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works on the same "03" concept with the same priority of Cap1, Cap2 and Cap3. Calling both
    ''' this and the annual bonus routine adds "03" to PGR1 once per call.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With .Item("03")

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                    mCONCEPTOS.Item("PGR1").Total += .Total
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices "04" as captured Cap1 times gPARAMS02.CuartosExtras. Example: 3 with a parameter of
    ''' 50 gives 150. When it is not captured, or Cap1 is 0, Total is left unchanged, but it is
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With .Item("04")

                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * gPARAMS02.CuartosExtras
                        End If
                    End If
                    mCONCEPTOS.Item("PGR1").Total += .Total
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies captured Cap1 into the "04A" total. Whether or not it is captured, the current total
    ''' is added to PGR1 and treated as fully taxed.
    ''' </summary>
    Public Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With .Item("04A")

                    If .Capturado Then
                        .Total = .Cap1
                    End If
                    mCONCEPTOS.Item("PGR1").Total += .Total
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out pending days in "DPEND" and pays them through "05" as days times SueldoDiario.
    ''' Captured non-zero days are used as given. Otherwise the days are derived from the worker's
    ''' last movement. If neither case applies, "05" keeps its prior values, and these are still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With .Item("DPEND")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                            mCONCEPTOS.Item("05").Cap1 = .Total
                            mCONCEPTOS.Item("05").Total = .Total * mTRABAJADOR.SueldoDiario
                        End If

                    Else

                        ' All three conditions must hold: nothing was paid in the previous period,
                        ' the last movement is "A" or "R", and that movement's date falls inside
                        ' the previous period's dates. And binds tighter than AndAlso, so the date
                        ' test is skipped when either of the first two fails.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And _
                          (mTRABAJADOR.UltimoMovimiento = "A" Or _
                           mTRABAJADOR.UltimoMovimiento = "R") AndAlso _
                          (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                           mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                            ' Counts the calendar days from the movement date up to the current
                            ' period's start. Example: movement on the 10th and period start on
                            ' the 16th gives 6 days, which at SueldoDiario 300 makes "05" worth
                            ' 1800.
                            .Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            mCONCEPTOS.Item("05").Cap1 = .Total
                            mCONCEPTOS.Item("05").Total = .Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End With
                ' These run outside the DPEND block, so "05" is posted to PGR1 and marked taxed
                ' even when no days were set in this call.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime from the time-extra rows. It sums the rows, splits double hours ("10") from
    ''' triple hours ("11") at an 18-hour limit, then prices holidays ("17") and rest days ("18").
    ''' Exempt parts go to EX10, EX17 and EX18 and finally into EXEN, and taxed parts go into PGR1.
    ''' A truncated week uses the Anteriores fields, otherwise the Actuales fields. When
    ''' mCONCEPTOSHrs is Nothing, nothing is changed.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mCONCEPTOS
                    ' Only "10", "EX10", "11" and "BIMS" are zeroed. "17", "18", "EX17" and "EX18"
                    ' are updated with +=, so they build on values they held before the call.
                    .Item("10").Cap1 = 0 : .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Cap1 = 0 : .Item("11").Total = 0
                    .Item("BIMS").Total = 0
                    Dim HorasExtras As New CLS_TIEMPoEXTRA
                    Dim UMA As Double
                    'Horas Dobles
                    Dim ImporteDias As Double()
                    Dim ImporteDiasExentos As Double()
                    'Horas Triples
                    Dim HorasTriples As Double()
                    'Festivos
                    Dim ImporteFestivo As Double()
                    Dim Horas, nTempHoras, MontoAnterior, ExentoAnterior, nExentos As Double
                    Dim PrimeraFila As Boolean = True
                    ' The rows are folded into one CLS_TIEMPoEXTRA. Day and hour fields are
                    ' summed, and ClavePeriodo and Semana are left with the last row's values.
                    For Each nHr As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        With HorasExtras
                            .DescansoActuales += nHr.DescansoActuales
                            .DescansoAnteriores += nHr.DescansoAnteriores
                            .DescansoTotal += nHr.DescansoTotal

                            .FestivoActual += nHr.FestivoActual
                            .FestivoAnteriores += nHr.FestivoAnteriores
                            .FestivoTotal += nHr.FestivoTotal

                            .HorasExtraActuales += nHr.HorasExtraActuales
                            .HorasExtraAnteriores += nHr.HorasExtraAnteriores
                            .HorasExtraTotales += nHr.HorasExtraTotales

                            .ClavePeriodo = nHr.ClavePeriodo
                            ' Total is used here as a counter of week changes between consecutive
                            ' rows. The first row never counts. Example: rows for weeks 5, 5 and 6
                            ' give 1.
                            .Total += IIf(PrimeraFila OrElse .Semana = nHr.Semana, 0, 1)
                            .Semana = nHr.Semana
                            PrimeraFila = False

                        End With
                    Next

                    MontoAnterior = 0 : Dim LimiteExentos As Integer = 18
                    ' The exemption multiplier is 2 when the rows changed week at least once,
                    ' otherwise 1. Total is then cleared, so it no longer holds the counter.
                    Dim ExentoUMA As Double = IIf(HorasExtras.Total > 0, 2, 1)

                    HorasExtras.Total = 0
                    ' IsSemanaTrunca comes from the aggregated object and decides whether the
                    ' Actuales or the Anteriores hours and days are priced.
                    If Not HorasExtras.IsSemanaTrunca Then 'VALIDA SI LA SEMANA ES TRUNCA O NO

                        ' Up to 18 hours are paid double. Example: 20 current hours gives 18
                        ' double hours in "10" and 2 triple hours in "11".
                        If HorasExtras.HorasExtraActuales > LimiteExentos Then
                            Horas = LimiteExentos
                            ' CInt(ExentoUMA) goes into the helper's nExentos position, which
                            ' multiplies the exemption cap, and the concept's Exento_UMA flag
                            ' selects UMA versus minimum wage. Slot 0 is the amount, slot 1 the
                            ' exempt part and slot 2 the taxed part.
                            ImporteDiasExentos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CInt(ExentoUMA), .Item("10").Exento_UMA)
                            nTempHoras = Horas
                            .Item("10").Cap1 += nTempHoras
                            .Item("10").Total += ImporteDiasExentos(0)
                            .Item("EX10").Total += ImporteDiasExentos(1)
                            .Item("PGR1").Total += ImporteDiasExentos(2)
                            .Item("10").Exento += ImporteDiasExentos(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            Horas = HorasExtras.HorasExtraActuales - LimiteExentos
                            If .Item("11").Cap1 <> 0 Then
                                Horas = .Item("11").Cap1
                            End If
                            ' Triple hours come back with no exempt part, so only slot 2 is added
                            ' to PGR1 and "11" is entirely taxed.
                            HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            .Item("11").Cap1 += Horas
                            .Item("11").Total += HorasTriples(0)
                            .Item("PGR1").Total += HorasTriples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                        Else
                            ' At or under the limit, all current hours are double and no triple
                            ' hours are priced from the count.
                            Horas = HorasExtras.HorasExtraActuales
                            ImporteDiasExentos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CInt(ExentoUMA), .Item("10").Exento_UMA)
                            nTempHoras = Horas
                            .Item("10").Cap1 += nTempHoras
                            .Item("10").Total += ImporteDiasExentos(0)
                            .Item("EX10").Total += ImporteDiasExentos(1)
                            .Item("PGR1").Total += ImporteDiasExentos(2)
                            .Item("10").Exento += ImporteDiasExentos(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            If .Item("11").Cap1 <> 0 Then
                                Horas = .Item("11").Cap1
                                HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                                .Item("11").Cap1 += Horas
                                .Item("11").Total += HorasTriples(0)
                                .Item("PGR1").Total += HorasTriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If
                        End If

                        'Festivos
                        If .Item("17").Cap2 <> 0 Then
                            Horas = HorasExtras.FestivoActual
                            ' With a captured holiday amount in Cap2, the total is that amount.
                            ' The exempt part, however, is still computed from FestivoActual days,
                            ' and the double-hour exempt value goes into the helper's
                            ' MontoAnterior position.
                            ImporteFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, ImporteDiasExentos(1), ExentoUMA, .Item("17").Exento_UMA)
                            .Item("17").Total = .Item("17").Cap2
                            .Item("EX17").Total += ImporteFestivo(1)
                            .Item("PGR1").Total += ImporteFestivo(2)
                            .Item("17").Exento += ImporteFestivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            Horas = HorasExtras.FestivoActual
                            ImporteFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, ImporteDiasExentos(1), ExentoUMA, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += Horas
                            .Item("17").Total += ImporteFestivo(0)
                            .Item("EX17").Total += ImporteFestivo(1)
                            .Item("PGR1").Total += ImporteFestivo(2)
                            .Item("17").Exento += ImporteFestivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                        'Dias Descanso Prima Dominical

                        Horas = HorasExtras.DescansoActuales
                        ' Rest days are priced from DescansoActuales, and the exempt parts already
                        ' given to double hours and holidays go into the MontoAnterior position.
                        ImporteDias = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, ImporteDiasExentos(1) + ImporteFestivo(1), ExentoUMA, .Item("18").Exento_UMA)
                        .Item("18").Cap1 += Horas
                        .Item("18").Total += ImporteDias(0)
                        .Item("EX18").Total += ImporteDias(1)
                        .Item("PGR1").Total += ImporteDias(2)
                        .Item("18").Exento += ImporteDias(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else 'ES SEMANA TRUNCA

                        ' On a truncated week, the same 18-hour split is applied to
                        ' HorasExtraAnteriores. The double-hour helper is called twice, and only
                        ' the second result is posted to the concepts.
                        If HorasExtras.HorasExtraAnteriores > LimiteExentos Then

                            Horas = LimiteExentos
                            ImporteDiasExentos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CInt(ExentoUMA), .Item("10").Exento_UMA)
                            MontoAnterior = ImporteDiasExentos(0)
                            ExentoAnterior = ImporteDiasExentos(1)
                            nExentos = ImporteDiasExentos(2)
                            ImporteDiasExentos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, ExentoAnterior, CInt(ExentoUMA), .Item("10").Exento_UMA)
                            nTempHoras = Horas
                            .Item("10").Cap1 += nTempHoras
                            .Item("10").Total += ImporteDiasExentos(0)
                            .Item("EX10").Total += ImporteDiasExentos(1)
                            .Item("PGR1").Total += ImporteDiasExentos(2)
                            .Item("10").Exento += ImporteDiasExentos(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' The triple-hour excess is posted to Cap1, Total and PGR1, but Exento
                            ' and Gravado of "11" are not set on this path.
                            Horas = HorasExtras.HorasExtraAnteriores - LimiteExentos
                            HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Horas)
                            UMA = HorasTriples(0)
                            UMA = HorasTriples(1)
                            nExentos = HorasTriples(2)
                            .Item("11").Cap1 += Horas
                            .Item("11").Total += HorasTriples(0)
                            .Item("PGR1").Total += HorasTriples(2)
                        Else
                            Horas = HorasExtras.HorasExtraAnteriores
                            ImporteDiasExentos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, 0, CInt(ExentoUMA), .Item("10").Exento_UMA)
                            MontoAnterior = ImporteDiasExentos(0)
                            ExentoAnterior = ImporteDiasExentos(1)
                            nExentos = ImporteDiasExentos(2)
                            ImporteDiasExentos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Horas, ExentoAnterior, CInt(ExentoUMA), .Item("10").Exento_UMA)
                            nTempHoras = Horas
                            .Item("10").Cap1 += nTempHoras
                            .Item("10").Total += ImporteDiasExentos(0)
                            .Item("EX10").Total += ImporteDiasExentos(1)
                            .Item("PGR1").Total += ImporteDiasExentos(2)
                            .Item("10").Exento += ImporteDiasExentos(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                        'Festivos
                        If .Item("17").Cap2 <> 0 Then
                            ' A zero-filled four-slot array stands in for the holiday result, so
                            ' the rest-day call below can still read ImporteFestivo(1) as 0.
                            ' Exento of "17" keeps its prior value here.
                            ImporteFestivo = New Double(3) {}
                            .Item("17").Total = .Item("17").Cap2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else

                            Horas = HorasExtras.FestivoAnteriores
                            ImporteFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, ImporteDiasExentos(1), ExentoUMA, .Item("17").Exento_UMA)
                            MontoAnterior = ImporteFestivo(0)
                            ExentoAnterior = ImporteFestivo(1)
                            nExentos = ImporteFestivo(2)
                            ' The second holiday call gets the first call's amount in the
                            ' MontoAnterior position, and its result is what gets posted.
                            ImporteFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Horas, MontoAnterior, ExentoUMA, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += Horas
                            .Item("17").Total += ImporteFestivo(0)
                            .Item("EX17").Total += ImporteFestivo(1)
                            .Item("PGR1").Total += ImporteFestivo(2)
                            .Item("17").Exento += ImporteFestivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        End If
                        'Dias Descanso Prima Dominical

                        Horas = HorasExtras.DescansoAnteriores
                        ' As with the holidays, the rest-day helper runs twice on
                        ' DescansoAnteriores, and the second result fills "18" and "EX18".
                        ImporteDias = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, ImporteDiasExentos(1) + ImporteFestivo(1), ExentoUMA, .Item("18").Exento_UMA)
                        MontoAnterior = ImporteDias(0)
                        ExentoAnterior = ImporteDias(1)
                        nExentos = ImporteDias(2)
                        ImporteDias = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Horas, MontoAnterior, ExentoUMA, .Item("18").Exento_UMA)
                        .Item("18").Cap1 += Horas
                        .Item("18").Total += ImporteDias(0)
                        .Item("EX18").Total += ImporteDias(1)
                        .Item("PGR1").Total += ImporteDias(2)
                        .Item("18").Exento += ImporteDias(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    End If
                    ' EXEN is accumulated, not replaced, so it grows by the three exempt totals on
                    ' every call.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function
    ''' <summary>
    ''' Prices triple hours as an hourly rate of SueldoDiario / 8, times 3, times the hours.
    ''' Example: 400 a day and 2 hours gives 50 × 3 × 2 = 300 in slots 0 and 2, with slot 1 (exempt)
    ''' left at 0. Zero or negative hours return all zeros. On an exception it shows a message and
    ''' returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Try
            With mTRABAJADOR
                Dim HrsTrip(3) As Double
                If Horas > 0 Then
                    HrsTrip(0) = (.SueldoDiario / 8) * 3 * Horas
                    HrsTrip(2) = HrsTrip(0)
                    HrsTrip(2) = HrsTrip(0)
                End If
                Return HrsTrip
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double hours at SueldoDiario / 8 × 2 × Horas and splits the result into exempt (slot
    ''' 1) and taxed (slot 2) parts. Up to a minimum daily salary everything is exempt. Above it,
    ''' half the amount is exempt, but never more than the cap. Non-positive hours give all zeros,
    ''' and an exception yields Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal Horas As Double,
                                                ByVal MontoAnterior As Double,
                                                ByVal nExentos As Integer,
                                                ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim HrsDobles(3) As Double
                If Horas > 0 Then

                    ' The cap is 5 times the daily UMA (or minimum wage when the flag is False),
                    ' times nExentos. Example: a daily value of 100 with nExentos 1 gives a cap of
                    ' 500.
                    Dim UMA As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    HrsDobles(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' Example with a cap of 500: 400 a day and 9 hours gives 900. Half is 450,
                    ' which fits under the cap, so 450 is exempt and 450 is taxed. With 12 hours
                    ' the amount is 1200, so 500 is exempt and 700 is taxed. At or below minimum
                    ' wage, slot 2 stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        HrsDobles(1) = HrsDobles(0)
                    ElseIf (HrsDobles(0) / 2) <= UMA Then
                        HrsDobles(1) = HrsDobles(0) / 2
                        HrsDobles(2) = HrsDobles(0) / 2
                    Else
                        HrsDobles(1) = UMA
                        HrsDobles(2) = HrsDobles(0) - UMA
                    End If
                End If
                Return HrsDobles
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices rest days at SueldoDiario × 2 × Dias, using the same exemption split as double hours.
    ''' The cap here uses nExentos as a Double. Example: 300 a day for 1 day gives 600, half of
    ''' which (300) is exempt if the cap allows it.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double,
                                   ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double,
                                   ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim HrsDobles(3) As Double
                If Dias > 0 Then
                    ' The cap comes from the passed nExentos without any rounding of days, unlike
                    ' the holiday helper.
                    Dim UMA As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    HrsDobles(0) = (.SueldoDiario) * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        HrsDobles(1) = HrsDobles(0)
                    ElseIf (HrsDobles(0) / 2) <= UMA Then
                        HrsDobles(1) = HrsDobles(0) / 2
                        HrsDobles(2) = HrsDobles(0) / 2
                    Else
                        HrsDobles(1) = UMA
                        HrsDobles(2) = HrsDobles(0) - UMA
                    End If
                End If
                Return HrsDobles
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holidays at SueldoDiario × 2 × Dias with the same exemption split. Here the passed
    ''' nExentos is replaced by the number of days rounded up, so the cap scales with whole
    ''' holidays.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal Dias As Double,
                                    ByVal MontoAnterior As Double,
                                    ByVal nExentos As Double,
                                    ByVal ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                Dim HrsDobles(3) As Double
                If Dias > 0 Then

                    Dim UMA As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounding the days up means any fraction counts as a full day. Example: 1.5
                    ' days gives nExentos 2, which gives a cap of 10 times the daily UMA or
                    ' minimum wage, while 2.0 days also gives 2.
                    nExentos = IIf((Dias - Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))
                    UMA = UMA * 5 * nExentos

                    HrsDobles(0) = (.SueldoDiario) * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        HrsDobles(1) = HrsDobles(0)
                    ElseIf (HrsDobles(0) / 2) <= UMA Then
                        HrsDobles(1) = HrsDobles(0) / 2
                        HrsDobles(2) = HrsDobles(0) / 2
                    Else
                        HrsDobles(1) = UMA
                        HrsDobles(2) = HrsDobles(0) - UMA
                    End If
                End If
                Return HrsDobles
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
