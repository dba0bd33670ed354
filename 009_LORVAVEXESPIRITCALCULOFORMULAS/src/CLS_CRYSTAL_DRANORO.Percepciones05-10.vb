' Calculates a group of payroll perception concepts (pending days, reimbursement, compensations
' and overtime) in a shared concept collection keyed by code strings. Each method writes Total,
' Exento and Gravado on its concept items and adds to shared accumulators such as PGR1, PGR2 and
' EXEN. Values come from manual captures, worker and period data, global parameters in gPARAMS02
' and, for overtime, a collection of time-extra rows. The overtime method groups rows by week and
' spends one weekly exempt budget across doubles, festivo, descanso and fixed hours, using the
' private helpers that price hours. Every method catches its own exceptions and shows the message
' in a MessageBox instead of passing them to the caller.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Works out the pending days from the previous period (DPEND) and their pay (concept 05). A
    ''' captured DPEND beats a captured 05, and both beat the automatic calculation. The automatic
    ''' calculation runs only when Operacion is "N". Concept 05 is always fully taxed.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                               ByVal Operacion As String)

        Try

            With mCONCEPTOS

                ' Both totals start at zero, so they stay zero when no branch assigns them.
                .Item("DPEND").Total = 0.0#
                .Item("05").Total = 0.0#

                ' When DPEND is flagged as captured but its Cap1 is zero, the ElseIf branches are
                ' skipped, so neither the captured 05 nor the automatic days are used.
                If .Item("DPEND").Capturado = True Then

                    If .Item("DPEND").Cap1 <> 0.0# Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ' A captured 05 is taken as an amount, not as days, so it is not multiplied by the
                ' daily salary.
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0.0# Then
                        .Item("05").Total = .Item("05").Cap1
                    End If

                ElseIf Operacion.Trim = "N" Then

                    ' The automatic days apply only when nothing was paid in the previous period
                    ' and the last movement is "A" or "R" and falls inside that previous period.
                    If mTRABAJADOR.PercPeriodoAnt = 0.0# And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' Days are counted from the movement date up to the current period
                            ' start. For example, a movement on day 10 and a period starting on
                            ' day 16 of the same month give 6 days, which at a daily salary of 300
                            ' gives 1800 for concept 05.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement dated after the period start would give a negative count,
                            ' so it is clamped to zero.
                            If .Item("DPEND").Total < 0.0# Then .Item("DPEND").Total = 0.0#

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If

                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0.0# And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                        ' With no last movement recorded, the hire date plays the same role and
                        ' must fall inside the previous period.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0.0# Then .Item("DPEND").Total = 0.0#

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If
                    End If

                End If


                ' Exento is forced to zero on every call, so Gravado equals Total for concept 05.
                .Item("05").Exento = 0.0#
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As System.Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 06 and treats all of it as exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' Total is not reset here, so without a capture it keeps whatever value it held on
                ' entry.
                If .Item("06").Capturado = True Then .Item("06").Total = .Item("06").Cap1

                ' The whole amount goes to Exento and Gravado is zero, whatever the source of
                ' Total.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0.0#

            End With

        Catch ex As System.Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 07 from its capture, adds it to the PGR1 accumulator and treats all of it as
    ''' taxed.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("07").Capturado = True Then .Item("07").Total = .Item("07").Cap1

                ' PGR1 is only added to, so it must be reset before the concept methods run;
                ' running this twice adds 07 twice.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0.0#
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As System.Exception
            MessageBox.Show("p_07_CompensacionRET : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as concept 07, applied to concept 08: captured value, added to PGR1, fully taxed.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("08").Capturado = True Then .Item("08").Total = .Item("08").Cap1

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0.0#
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With

        Catch ex As System.Exception
            MessageBox.Show("p_08_CompensacionEXT : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Works out concept 08A as 16 daily reference amounts minus the total of concept 31, unless
    ''' 08A was captured, and adds the result to PGR2.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                .Item("08A").Total = 0.0#
                ' The worker's kardex is loaded before anything else is calculated.
                mTRABAJADOR.LoadKardexBasico()

                Dim Salario As Double

                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The daily reference is the UMA when AplicaUma is "SI", otherwise the minimum
                    ' wage. For example, a daily value of 100 gives Salario = 1600.
                    Salario = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' Depends on concept 31 having been calculated first. With Salario 1600 and a
                    ' 31 total of 1200, 08A is 400. When 31 is zero, 08A stays at the zero set
                    ' above. The difference is used as is, so it is negative when 31 is larger
                    ' than Salario.
                    If .Item("31").Total <> 0.0# Then .Item("08A").Total = Salario - .Item("31").Total
                End If

                ' PGR2 is only added to here, so its value on entry is kept.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0.0#
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento

            End With

        Catch ex As System.Exception
            MessageBox.Show("p_08A_CompensacionCCT : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices overtime week by week. Rows are first merged into one entry per week. Each complete
    ''' week then gets an exempt budget, and double hours, festivo, descanso and fixed hours draw on
    ''' that budget in that order. Whatever is left of their pay is taxed.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' A missing time-extra collection leaves every concept untouched, including the totals
        ' reset below.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try

            With mPERIODO
                With mCONCEPTOS
                    '**** INICIALIZACION DE CONCEPTOS DE INGRESO HORAS EXTRAS ****
                    .Item("10").Total = 0.0#
                    ' Only the totals of 10, EX10 and 11 are zeroed. Cap1 and Exento of these and
                    ' of 17, 18 and 10C are added to below, so their values on entry carry into
                    ' the result.
                    .Item("EX10").Total = 0.0#
                    .Item("11").Total = 0.0#

                    Dim AcumGrav As Double = 0.0#
                    Dim cHoras1 As CLS_TIEMPoEXTRA
                    Dim cHoras2 As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim cHoras As CLS_TIEMPoEXTRA
                    Dim hrsDobles() As Double
                    Dim hrsTriples() As Double
                    Dim hrsFestivo() As Double
                    Dim hrsDescanso() As Double
                    Dim hrsFijas() As Double

                    Dim wSemanaAnterior As Integer
                    Dim wMontoMaxHrs As Double
                    Dim wNumVecesDias As Double
                    Dim dtAcumGrav As Double
                    Dim wNumVecesHrs As Integer
                    Dim wExentoHrs As Double
                    Dim wFestivoExento As Double

                    Dim WCAT_Horas As Integer

                    ' nEx counts input rows, not weeks, and is later passed to the helpers as
                    ' wNumVecesDias.
                    Dim nEx As Integer = 0

                    '******************************************************************************************
                    '*** ACUMULAR LAS HORAS EXTRAS POR SEMANAS Y VERIFICAR LOS TOPES EXENTOS DE DOBLE PAGO ***
                    '******************************************************************************************
                    For Each cHoras1 In mCONCEPTOSHrs
                        nEx = nEx + 1
                        ' Rows are merged only when consecutive rows share a week, so the input
                        ' needs to be ordered by Semana. A new entry is keyed by the week number
                        ' as a string, which the Else branch uses to fetch it again.
                        If cHoras1.Semana <> wSemanaAnterior Then
                            cHoras = New CLS_TIEMPoEXTRA
                            cHoras.ClaveConcepto = cHoras1.Semana.ToString
                        Else
                            cHoras = cHoras2.Item(cHoras1.Semana.ToString)
                        End If

                        cHoras.DescansoActuales += cHoras1.DescansoActuales
                        cHoras.DescansoAnteriores += cHoras1.DescansoAnteriores
                        cHoras.DescansoTotal += cHoras1.DescansoTotal
                        cHoras.FestivoActual += cHoras1.FestivoActual
                        cHoras.FestivoAnteriores += cHoras1.FestivoAnteriores
                        cHoras.FestivoTotal += cHoras1.FestivoTotal
                        cHoras.HorasExtraActuales += cHoras1.HorasExtraActuales
                        cHoras.HorasExtraAnteriores += cHoras1.HorasExtraAnteriores
                        cHoras.HorasExtraTotales += cHoras1.HorasExtraTotales

                        cHoras.HorasExtra_fijas += cHoras1.HorasExtra_fijas
                        ' A week counts as truncated if any of its rows is truncated.
                        cHoras.IsSemanaTrunca = cHoras.IsSemanaTrunca Or cHoras1.IsSemanaTrunca

                        cHoras.ClavePeriodo = cHoras1.ClavePeriodo
                        cHoras.Semana = cHoras1.Semana
                        ' The entry is added to cHoras2 only once, on its first row; later rows
                        ' change the same object in place.
                        If cHoras1.Semana <> wSemanaAnterior Then cHoras2.Add(cHoras)
                        wSemanaAnterior = cHoras1.Semana
                    Next

                    ' The tracker is reused by the pricing loop to detect a change of week.
                    wSemanaAnterior = 0


                    ' The exempt base for the weekly budget follows concept 10's Exento_UMA flag.
                    ' Festivo, descanso and fixed hours are priced with their own flags but share
                    ' this budget.
                    wMontoMaxHrs = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    For Each cHoras1 In cHoras2

                        ' Categories starting with "Q" get twice the weekly allowance (10 daily
                        ' amounts instead of 5).
                        WCAT_Horas = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)

                        ' dtAcumGrav is the week's remaining exempt budget. For example, a daily
                        ' base of 100 gives 500, or 1000 for a "Q" category. Each section below
                        ' lowers it or sets it to zero.
                        dtAcumGrav = wMontoMaxHrs * WCAT_Horas

                        ' AcumGrav carries the exempt amount already used, and starts again from
                        ' zero when the week changes.
                        If cHoras1.Semana <> wSemanaAnterior Then AcumGrav = 0.0#

                        wNumVecesDias = nEx  'calcular automatico
                        wNumVecesHrs = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                        ' The first 9 hours (18 for "Q") are doubles and the rest are triples. For
                        ' example, 12 hours in a non-"Q" week give 9 doubles and 3 triples.
                        cHoras1.HorasExtraDobles += IIf(cHoras1.HorasExtraActuales >= wNumVecesHrs, wNumVecesHrs, cHoras1.HorasExtraActuales)
                        cHoras1.HorasExtraTriples += IIf(cHoras1.HorasExtraActuales >= wNumVecesHrs, cHoras1.HorasExtraActuales - wNumVecesHrs, 0)


                        ' Truncated weeks are skipped completely, so none of their hours are
                        ' priced. They also leave wSemanaAnterior unchanged.
                        If Not cHoras1.IsSemanaTrunca Then

                            '*** HORAS EXTRAS DOBLES ***

                            hrsDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, cHoras1.HorasExtraDobles, 0.0#, wNumVecesDias, AcumGrav, .Item("10").Exento_UMA)
                            .Item("10").Cap1 += cHoras1.HorasExtraDobles
                            .Item("10").Total += hrsDobles(0)

                            ' Index 3 of the helper's result is the exempt amount accumulated so
                            ' far, passed on to the following calls through AcumGrav.
                            AcumGrav += hrsDobles(3)
                            wExentoHrs = hrsDobles(1)

                            ' When the exempt part of the doubles covers the whole budget, only
                            ' the budget is booked as exempt and nothing remains for the sections
                            ' after it.
                            If wExentoHrs >= dtAcumGrav Then
                                .Item("EX10").Total += dtAcumGrav
                                .Item("10").Exento += dtAcumGrav
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                dtAcumGrav = 0.0#

                            Else

                                ' Otherwise the whole exempt part is booked, the helper's taxed
                                ' part goes to PGR1, and the budget shrinks by the exempt part but
                                ' never goes below zero.
                                .Item("EX10").Total += hrsDobles(1)
                                .Item("PGR1").Total += hrsDobles(2)
                                .Item("10").Exento += hrsDobles(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                dtAcumGrav -= hrsDobles(1)
                                dtAcumGrav = IIf(dtAcumGrav <= 0, 0.0#, dtAcumGrav)

                            End If


                            '*** HORAS EXTRAS TRIPLES ***

                            hrsTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, cHoras1.HorasExtraTriples)
                            .Item("11").Cap1 += cHoras1.HorasExtraTriples
                            .Item("11").Total += hrsTriples(0)
                            ' Triple hours are fully taxed, so their whole pay goes to PGR1 and
                            ' Exento is reset for concept 11.
                            .Item("PGR1").Total += hrsTriples(2)
                            .Item("11").Exento = 0.0#
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento


                            '*** PRIMA DOMINICAL  ***

                            hrsFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, cHoras1.FestivoActual, 0.0#, wNumVecesDias, AcumGrav, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += cHoras1.FestivoActual
                            .Item("17").Total += hrsFestivo(0)

                            ' The festivo result uses the same indices as the doubles: 0 is pay, 1
                            ' is exempt, 3 is the running exempt amount.
                            AcumGrav += hrsFestivo(3)
                            wFestivoExento = hrsFestivo(1)

                            ' While any budget remains and there are festivo hours and pay,
                            ' the festivo exempt amount is booked up to the budget. The budget
                            ' is then closed.
                            If wFestivoExento >= dtAcumGrav Or (dtAcumGrav > 0.0# And .Item("17").Total <> 0.0# And cHoras1.FestivoActual > 0.0#) Then

                                If dtAcumGrav > 0.0# Then

                                    .Item("EX17").Total += Math.Min(hrsFestivo(1), dtAcumGrav)
                                    .Item("17").Exento += Math.Min(hrsFestivo(1), dtAcumGrav)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    dtAcumGrav = 0.0#

                                ' This branch adds zero and only closes the budget.
                                ElseIf .Item("17").Total <> 0.0# And wFestivoExento > 0.0# Then

                                    .Item("EX17").Total += 0.0#
                                    .Item("17").Exento += 0.0#
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    dtAcumGrav = 0.0#

                                End If


                            ElseIf wFestivoExento <> 0.0# Then

                                ' Reached only when the festivo exempt part is smaller than the
                                ' budget and the condition above is false. The whole exempt part
                                ' is booked and the budget shrinks by it.
                                .Item("EX17").Total += wFestivoExento
                                .Item("17").Exento += wFestivoExento
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                dtAcumGrav -= wFestivoExento
                                dtAcumGrav = IIf(dtAcumGrav <= 0, 0.0#, dtAcumGrav)

                            ElseIf .Item("17").Total <> 0.0# And wFestivoExento > 0.0# Then

                                .Item("EX17").Total += 0.0#
                                .Item("17").Exento += 0.0#
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                dtAcumGrav = 0.0#

                            End If

                            '*** DESCANSO ***

                            hrsDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, cHoras1.DescansoActuales, 0.0#, wNumVecesDias, AcumGrav, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += cHoras1.DescansoActuales
                            .Item("18").Total += hrsDescanso(0)
                            AcumGrav += hrsDescanso(3)

                            ' Descanso is compared using index 3 of its result (the running exempt
                            ' amount) rather than index 1. The amount booked in the second branch
                            ' is index 1.
                            wFestivoExento = hrsDescanso(3)

                            ' Same three-way split as festivo: book the remaining budget and close
                            ' it, book the exempt part and shrink the budget, or book nothing and
                            ' close the budget.
                            If wFestivoExento >= dtAcumGrav And dtAcumGrav > 0.0# Then

                                .Item("EX18").Total += dtAcumGrav
                                .Item("18").Exento += dtAcumGrav
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                dtAcumGrav = 0.0#

                            ElseIf wFestivoExento > 0.0# And dtAcumGrav > 0.0# And wFestivoExento < dtAcumGrav Then

                                .Item("EX18").Total += hrsDescanso(1)
                                .Item("18").Exento += hrsDescanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                dtAcumGrav -= hrsDescanso(1)
                                dtAcumGrav = IIf(dtAcumGrav <= 0, 0.0#, dtAcumGrav)

                            ' Any descanso pay left when no earlier branch applies is fully taxed,
                            ' and the budget is closed.
                            ElseIf .Item("18").Total <> 0.0# And wFestivoExento >= 0.0# Then

                                .Item("EX18").Total += 0.0#
                                .Item("18").Exento += 0.0#
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                dtAcumGrav = 0.0#

                            End If

                            '*** HORAS EXTRAS FIJAS ***

                            hrsFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, cHoras1.HorasExtra_fijas, 0.0#, wNumVecesDias, AcumGrav, .Item("10C").Exento_UMA)
                            .Item("10C").Cap1 += cHoras1.HorasExtra_fijas
                            .Item("10C").Total += hrsFijas(0)
                            ' The fixed-hours helper does not add AcumEx to its result, so index 1
                            ' here is just this call's exempt part.
                            AcumGrav += hrsFijas(1)
                            wFestivoExento = hrsFijas(1)

                            If wFestivoExento >= dtAcumGrav And dtAcumGrav > 0.0# Then

                                ' The exempt part of fixed hours is also added to EX10, the total
                                ' shared with double hours.
                                .Item("EX10").Total += dtAcumGrav
                                .Item("10C").Exento += dtAcumGrav
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                dtAcumGrav = 0.0#

                            ElseIf wFestivoExento > 0.0# And dtAcumGrav > 0.0# And wFestivoExento < dtAcumGrav Then

                                .Item("EX10").Total += hrsFijas(1)
                                .Item("10C").Exento += hrsFijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                dtAcumGrav -= hrsFijas(1)
                                dtAcumGrav = IIf(dtAcumGrav <= 0, 0.0#, dtAcumGrav)

                            ElseIf .Item("10C").Total <> 0.0# And wFestivoExento >= 0.0# Then

                                .Item("EX10").Total += 0.0#
                                .Item("10C").Exento += 0.0#
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                dtAcumGrav = 0.0#

                            End If

                            ' Updated only for complete weeks, so AcumGrav is reset after a
                            ' truncated week too.
                            wSemanaAnterior = cHoras1.Semana

                        End If

                    Next


                    '********************************************************************
                    '*** SUMAR LAS HORAS EXTRAS QUE DEBEN SER EXENTAS DEL PAGO ISR  ***
                    '********************************************************************
                    .Item("EXEN").Total += .Item("EX10").Total
                    ' EX17 and EX18 are not reset in this method, so their values on entry also
                    ' flow into EXEN.
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple hours as 3 times the hourly rate, using an 8-hour day, and returns them as
    ''' fully taxed.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal Horas As Double) As Double()

        ' Four slots: 0 is pay, 1 is exempt (always zero here), 2 is taxed, 3 is unused. Zero or
        ' negative hours return all zeros.
        Dim Monto(3) As Double

        Try

            With mTRABAJADOR

                If Horas <= 0.0# Then
                    'Dejar vacio monto devuelve CERO
                Else

                    ' For example, a daily salary of 400 gives an hourly rate of 50. Three hours
                    ' give 50 × 3 × 3 = 450, all of it taxed.
                    Monto(0) = .SueldoDiario / 8 * 3 * Horas
                    Monto(2) = Monto(0)
                    Monto(2) = Monto(0)

                End If

                SUB_HORAS_EXTRAS_TRIPLES_01_ = Monto
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double hours and splits the pay into exempt and taxed parts. The exempt part is
    ''' capped per call by the category's maximum and, across calls, by the running exempt amount
    ''' AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        ' Slots: 0 is pay, 1 is exempt, 2 is taxed, 3 is the running exempt amount including
        ' AcumEx. Zero or negative hours return all zeros.
        Dim Monto(4) As Double
        Dim MontoMaximoPagoDoble As Double

        Try

            With mTRABAJADOR
                ' Inside the nested With, the dot refers to mPERIODO, so the worker's fields are
                ' written out in full.
                With mPERIODO

                    If Horas <= 0.0# Then
                        'Dejar vacio monto devuelve CERO
                    Else

                        '  HORAS DOBLES PAGADAS AL DOBLE
                        Dim UMA_Valor As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Cat_Horas As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)

                        ' The cap is 5 daily reference amounts, or 10 for "Q" categories. For
                        ' example, a UMA of 100 gives a cap of 500 outside "Q".
                        MontoMaximoPagoDoble = UMA_Valor * Cat_Horas
                        ' Double pay uses an 8-hour day. For example, a daily salary of 400 and 6
                        ' hours give 50 × 2 × 6 = 600.
                        Monto(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas

                        ' Workers earning up to the minimum wage get all of their double pay as
                        ' exempt, and the taxed slot stays zero.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Monto(1) = Monto(0)
                            Monto(3) = Monto(0)
                        Else
                            ' Otherwise half of the pay is exempt, up to the cap, and the rest is
                            ' taxed. With the example above, 300 ≤ 500, so 300 is exempt and 300
                            ' is taxed.
                            If Monto(0) / 2 <= MontoMaximoPagoDoble Then
                                Monto(1) = Monto(0) / 2
                                Monto(2) = Monto(0) / 2
                                Monto(3) = Monto(0) / 2
                            Else
                                Monto(1) = MontoMaximoPagoDoble
                                Monto(2) = Monto(0) - MontoMaximoPagoDoble
                                Monto(3) = MontoMaximoPagoDoble
                            End If
                        End If

                        ' Checks the running exempt amount against the cap. With AcumEx = 300 and
                        ' 300 more, the total of 600 is over 500, so the exempt slot becomes 200
                        ' and slot 3 becomes 500. The taxed slot is not changed.
                        If (AcumEx + Monto(3)) > MontoMaximoPagoDoble Then

                            Monto(1) = MontoMaximoPagoDoble - AcumEx
                            Monto(1) = IIf(Monto(1) < 0.0#, 0.0#, Monto(1))
                            Monto(3) = MontoMaximoPagoDoble
                        Else
                            Monto(3) = AcumEx + Monto(3)

                        End If

                    End If

                    SUB_HORAS_EXTRAS_DOBLES_P_ = Monto

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices fixed overtime hours with the same exempt and taxed split as double hours. The
    ''' differences are a 7-day divisor, a cap of 5 daily reference amounts whatever the category,
    ''' and no adjustment for AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim Monto(4) As Double
        Dim MontoMaximoPagoDoble As Double

        Try

            With mTRABAJADOR

                If Horas <= 0.0# Then
                    'Dejar vacio monto devuelve CERO
                Else

                    '  HORAS DOBLES PAGADAS AL DOBLE
                    Dim UMA_Valor As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' For example, a reference of 100 gives a cap of 500.
                    MontoMaximoPagoDoble = UMA_Valor * 5
                    ' A daily salary of 350 and 7 hours give 50 × 2 × 7 = 700. Above the minimum
                    ' wage, half (350) is within the cap, so 350 is exempt and 350 is taxed.
                    Monto(0) = .SueldoDiario / 7 * 2 * Horas

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Monto(1) = Monto(0)
                        Monto(3) = Monto(0)
                    Else
                        If Monto(0) / 2 <= MontoMaximoPagoDoble Then
                            Monto(1) = Monto(0) / 2
                            Monto(2) = Monto(0) / 2
                            Monto(3) = Monto(0) / 2
                        Else
                            Monto(1) = MontoMaximoPagoDoble
                            Monto(2) = Monto(0) - MontoMaximoPagoDoble
                            Monto(3) = MontoMaximoPagoDoble
                        End If
                    End If

                End If

                SUB_HORAS_EXTRAS_FIJAS_P_ = Monto


            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " + ex.Message)
        End Try

    End Function

End Class
