' Computes one worker's payroll perceptions for pending days, an Infonavit refund, several
' compensations, an annual bonus and overtime by reading and updating entries of a shared concept
' collection keyed by code strings. Most routines follow one pattern: a captured value
' (Capturado/Cap1) overrides the calculation, otherwise a Total is derived, and then Gravado is
' set to Total minus Exento. Several routines add into the accumulator entries PGR1, PGR2 and EXEN
' with +=, so their results depend on whatever those entries already hold. Results travel only
' through the mutated collections, because no routine assigns a function value. Exceptions are
' caught and shown in a message box, so a failure can leave totals partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Financial
Imports LORVAVEX.ESPIRIT.CONTROL_ASISTENCIA.CLSlAYER_FACTORIAL
Imports LORVAVEX.classes.CLS_BDS_SAT.CONS0215
Imports LORVAVEX.ESPIRIT.CALCULO.ADMINISTRACION
Imports LORVAVEX.classes.CLIENTES_ESPECIALES
Imports LORVAVEX.ESPIRIT.CALCULO.CLIENTES_ESPECIALES


Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets pending days (DPEND) and their pay (05) by priority: captured DPEND days first, then a
    ''' captured 05 amount, and otherwise days derived from the worker's hire or re-entry date in a
    ''' normal run.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are reset first, so a zero or missing capture leaves them at zero
                ' instead of keeping an earlier run's values.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' The day count is copied into 05's Cap1, so concept 05 carries both the
                        ' days and the amount.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Example: 3 captured days with SueldoDiario 250 gives 05 Total 750.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' A captured 05 is taken as an amount directly, and DPEND stays at zero.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' Only operation "N" derives days automatically; any other operation with
                    ' nothing captured leaves both concepts at zero.
                    If Operacion.Trim = "N" Then
                        ' Applies when the worker had no perception last period and the last
                        ' movement is "A" or "R". VB's And/Or evaluate both sides, and the
                        ' parentheses keep the Or grouped.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The movement date must fall inside the previous period, bounds
                            ' included.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' Days from the movement up to the current period start. Example:
                                ' a movement on the 10th and a period starting on the 16th gives 6
                                ' days.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the period start would give a negative
                                ' count, so the count is clamped to zero.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If
                ' Pending-day pay is treated as fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount replaces Total; otherwise any Total already on 06 is kept. The whole
    ''' amount is exempt, and nothing is added to the PGR accumulators.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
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
    ''' A captured amount replaces Total, otherwise the existing Total is kept. The amount is fully
    ''' taxable and is added into PGR1.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' Because this is +=, running the routine twice in one calculation counts 07 twice
                ' in PGR1.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 07: a captured value overrides, the amount is added to PGR1, and all of it is
    ''' taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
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
    ''' Tops up concept 31 to a 16-day allowance valued at the UMA or the minimum wage, but only for
    ''' active workers whose CategoriaFactor is "S", unless an amount is captured. Concept 31 must
    ''' already be computed.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim DespensaMensualUma As Double
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                ElseIf mTRABAJADOR.Activo And mTRABAJADOR.CategoriaFactor = "S" Then
                    ' IIf returns Object and evaluates both branches, hence the CDbl. Example: a
                    ' daily base of 100 gives an allowance of 1600.
                    DespensaMensualUma = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' When 31 is zero no top-up is paid. Example: 31 at 1200 gives 08A of 400; 31
                    ' at 1800 gives -200, which is clamped to 0.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = DespensaMensualUma - .Item("31").Total
                        If .Item("08A").Total < 0 Then .Item("08A").Total = 0
                    End If
                End If
                ' Unlike the other compensations, 08A is accumulated into PGR2.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same top-up formula as 08A but with no active or category condition, and adds its
    ''' result into PGR1.
    ''' </summary>
    Public Function p_08B_BonoAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("08B").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim DespensaMensualUma As Double
                If .Item("08B").Capturado Then
                    .Item("08B").Total = .Item("08B").Cap1
                Else
                    ' Allowance = daily UMA or minimum wage, chosen by 08B's AplicaUma, times 16;
                    ' concept 31 is subtracted below.
                    DespensaMensualUma = CDbl(IIf(mCONCEPTOS.Item("08B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    If .Item("31").Total <> 0 Then
                        .Item("08B").Total = DespensaMensualUma - .Item("31").Total
                        If .Item("08B").Total < 0 Then .Item("08B").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("08B").Total
                .Item("08B").Exento = 0
                .Item("08B").Gravado = .Item("08B").Total - .Item("08B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08B_BonoAnual : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays overtime, holiday and rest-day concepts in two passes: raw time entries are first
    ''' merged per week, then each merged week's pay is computed and a per-week exempt cap is spent
    ''' in order on double hours, holiday (17), rest day (18) and fixed hours (10C).
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' When the time collection is Nothing, the whole routine is skipped and nothing is reset.
        If mCONCEPTOSHrs Is Nothing = False Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        ' Only 10, EX10 and 11 are reset. Concepts 17, 18, 10C, EX17 and EX18 are
                        ' added to with += on whatever values they already hold.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim AcumExento As Double = 0
                        Dim A2 As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim FH As CLS_TIEMPoEXTRA
                        Dim DH As CLS_TIEMPoEXTRA
                        ' ContTE counts raw entries, not weeks, and is later passed as xSem.
                        Dim ContTE = 0
                        Dim SemActual As Integer = 0
                        For Each DH In mCONCEPTOSHrs
                            ContTE = ContTE + 1
                            ' Grouping compares each entry only with the previous entry's week, so
                            ' entries of one week must be adjacent. Example: weeks 1, 1, 2 give
                            ' two merged entries.
                            If DH.Semana <> SemActual Then
                                ' The merged entry's key is the week number as a string, the same
                                ' key the lookup below uses.
                                FH = New CLS_TIEMPoEXTRA With {.ClaveConcepto = DH.Semana.ToString}
                            Else
                                FH = A2(DH.Semana.ToString)
                            End If
                            FH.DescansoActuales += DH.DescansoActuales
                            FH.DescansoAnteriores += DH.DescansoAnteriores
                            FH.DescansoTotal += DH.DescansoTotal

                            FH.FestivoActual += DH.FestivoActual
                            FH.FestivoAnteriores += DH.FestivoAnteriores
                            FH.FestivoTotal += DH.FestivoTotal

                            FH.HorasExtraActuales += DH.HorasExtraActuales
                            FH.HorasExtraAnteriores += DH.HorasExtraAnteriores
                            FH.HorasExtraTotales += DH.HorasExtraTotales
                            FH.HorasExtra_fijas += DH.HorasExtra_fijas

                            FH.ClavePeriodo = DH.ClavePeriodo
                            FH.Semana = DH.Semana
                            ' A week counts as truncated if any of its raw entries is truncated.
                            FH.IsSemanaTrunca = FH.IsSemanaTrunca Or DH.IsSemanaTrunca

                            ' The merged entry is added only when its week is first seen.
                            If DH.Semana <> SemActual Then A2.Add(FH)
                            SemActual = DH.Semana

                        Next
                        ' Reset so that the second pass treats its first week as a new week.
                        SemActual = 0

                        'Agregado 27-1-2023
                        Dim TopePorHora As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim ExentoHra As Double
                        Dim Result() As Double
                        Dim ResultTrip() As Double
                        Dim ResultFest() As Double
                        Dim ResultDesc() As Double
                        Dim ResultHFija() As Double

                        Dim NSem As Integer
                        Dim vcxvxcvxv As Double

                        For Each DH In A2
                            ' The cap covers 10 days for categories starting with "Q" and 5 days
                            ' otherwise. Example: a base of 100 with a non-Q category gives a cap
                            ' of 500.
                            NSem = IIf(MID(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' ExentoHra is recomputed for each merged week and shared across
                            ' concepts 10, 17, 18 and 10C in that order.
                            ExentoHra = TopePorHora * NSem
                            ' AcumExento carries over only when this week equals the last
                            ' non-truncated week processed.
                            If DH.Semana = SemActual Then
                            Else
                                AcumExento = 0
                            End If
                            ' *** Ajuste para R.T.
                            Dim xSem As Double = ContTE
                            ' Hours up to xDia (18 for Q, 9 otherwise) are paid double and the
                            ' rest triple. Example: 12 actual hours in a non-Q category give 9
                            ' double and 3 triple.
                            Dim xDia As Integer = IIf(MID(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            DH.HorasExtraDobles += IIf(DH.HorasExtraActuales >= xDia, xDia, DH.HorasExtraActuales)
                            DH.HorasExtraTriples += IIf(DH.HorasExtraActuales >= xDia, DH.HorasExtraActuales - xDia, 0)

                            ' Truncated weeks are skipped entirely: their hours are neither paid
                            ' nor added to any Cap1.
                            If DH.IsSemanaTrunca = False Then
                                ' The result holds pay (0), exempt (1), taxable (2) and the
                                ' running exempt accumulator (3).
                                Result = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, DH.HorasExtraDobles, 0, xSem, AcumExento, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += DH.HorasExtraDobles
                                .Item("10").Total += Result(0)
                                AcumExento = Result(3)
                                vcxvxcvxv = Result(1)
                                ' When the exempt part reaches the remaining cap, the whole
                                ' remaining cap is credited and closed, and PGR1 is not increased
                                ' on this branch. Example: cap 500 and exempt 600 credit 500.
                                If vcxvxcvxv >= ExentoHra Then
                                    .Item("EX10").Total += ExentoHra
                                    .Item("10").Exento += ExentoHra
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ExentoHra = 0
                                Else
                                    ' Otherwise the exempt part is credited, the taxable part goes
                                    ' to PGR1 and the cap shrinks. Example: cap 500 and exempt 200
                                    ' leave 300.
                                    .Item("EX10").Total += Result(1)
                                    .Item("PGR1").Total += Result(2)
                                    .Item("10").Exento += Result(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    ExentoHra -= Result(1)
                                    ExentoHra = IIf(ExentoHra <= 0, 0, ExentoHra)
                                End If
                                ' Triple hours are fully taxable, and their pay is added to PGR1.
                                ResultTrip = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, DH.HorasExtraTriples)
                                .Item("11").Cap1 += DH.HorasExtraTriples
                                .Item("11").Total += ResultTrip(0)
                                .Item("PGR1").Total += ResultTrip(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                ' Holiday pay uses concept 17's UMA flag and the accumulator left
                                ' by the double hours.
                                ResultFest = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, DH.FestivoActual, 0, xSem, AcumExento, .Item("17").Exento_UMA)

                                .Item("17").Cap1 += DH.FestivoActual
                                .Item("17").Total += ResultFest(0)
                                ' The accumulator keeps the larger of its current value and the
                                ' holiday's running value.
                                AcumExento = Math.Max(AcumExento, ResultFest(3))
                                vcxvxcvxv = ResultFest(1)
                                ' And binds tighter than Or here. Once holiday pay exists and some
                                ' cap remains, the exempt part up to what is left of the cap is
                                ' credited and the cap is closed for this entry.
                                If vcxvxcvxv >= ExentoHra Or ExentoHra > 0 And .Item("17").Total <> 0 And DH.FestivoActual > 0 Then
                                    ' Credits the smaller of the holiday's exempt part and the
                                    ' remaining cap. Example: exempt 400 and remaining 300 credit
                                    ' 300, and the other 100 falls into Gravado.
                                    If ExentoHra > 0 Then
                                        .Item("EX17").Total += Math.Min(ResultFest(1), ExentoHra)
                                        .Item("17").Exento += Math.Min(ResultFest(1), ExentoHra)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExentoHra = 0
                                    ' With the cap already spent, the holiday pay stays fully
                                    ' taxable; adding 0 only recomputes Gravado.
                                    ElseIf .Item("17").Total <> 0 And vcxvxcvxv > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        ExentoHra = 0
                                    End If
                                ElseIf vcxvxcvxv <> 0 Then
                                    .Item("EX17").Total += vcxvxcvxv
                                    .Item("17").Exento += vcxvxcvxv
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    ExentoHra -= vcxvxcvxv
                                    ExentoHra = IIf(ExentoHra <= 0, 0, ExentoHra)
                                ElseIf .Item("17").Total <> 0 And vcxvxcvxv > 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                    ExentoHra = 0
                                End If
                                ' Rest-day pay uses concept 18's UMA flag and the accumulator
                                ' updated by the holiday step.
                                ResultDesc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, DH.DescansoActuales, 0, xSem, AcumExento, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += DH.DescansoActuales
                                .Item("18").Total += ResultDesc(0)
                                AcumExento = Math.Max(AcumExento, ResultDesc(3))
                                ' The cap test here uses the running accumulator (index 3), while
                                ' the amount credited below is the exempt part (index 1).
                                vcxvxcvxv = ResultDesc(3)
                                If vcxvxcvxv >= ExentoHra And ExentoHra > 0 Then
                                    .Item("EX18").Total += ExentoHra
                                    .Item("18").Exento += ExentoHra
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExentoHra = 0
                                ElseIf vcxvxcvxv > 0 And ExentoHra > 0 And vcxvxcvxv < ExentoHra Then
                                    .Item("EX18").Total += ResultDesc(1)
                                    .Item("18").Exento += ResultDesc(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExentoHra -= ResultDesc(1)
                                    ExentoHra = IIf(ExentoHra <= 0, 0, ExentoHra)
                                ' When rest-day pay exists but no cap is left, it stays taxable
                                ' and the cap is closed.
                                ElseIf .Item("18").Total <> 0 And vcxvxcvxv >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    ExentoHra = 0
                                End If
                                ' Fixed hours use 10C's UMA flag, and their exempt part is added
                                ' into EX10, shared with the double hours.
                                ResultHFija = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, DH.HorasExtra_fijas, 0, xSem, AcumExento, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += DH.HorasExtra_fijas
                                .Item("10C").Total += ResultHFija(0)
                                ' Here the accumulator adds the exempt part instead of taking a
                                ' maximum.
                                AcumExento += ResultHFija(1)
                                vcxvxcvxv = ResultHFija(1)
                                If vcxvxcvxv >= ExentoHra And ExentoHra > 0 Then
                                    .Item("EX10").Total += ExentoHra
                                    .Item("10C").Exento += ExentoHra
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ExentoHra = 0
                                ElseIf vcxvxcvxv > 0 And ExentoHra > 0 And vcxvxcvxv < ExentoHra Then
                                    .Item("EX10").Total += ResultHFija(1)
                                    .Item("10C").Exento += ResultHFija(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ExentoHra -= ResultHFija(1)
                                    ExentoHra = IIf(ExentoHra <= 0, 0, ExentoHra)
                                ElseIf .Item("10C").Total <> 0 And vcxvxcvxv >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    ExentoHra = 0
                                End If
                                ' Only non-truncated weeks update SemActual, which controls
                                ' whether AcumExento carries into the next week.
                                SemActual = DH.Semana

                            End If
                        Next

                        ' EXEN gains all three exempt buckets, including any prior contents of
                        ' EX17 and EX18.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function


    ''' <summary>
    ''' Triple-hour pay is SueldoDiario / 8 × 3 × hours, all of it taxable. Example: SueldoDiario
    ''' 400 and 3 hours give 450.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' Dim Result(3) gives indices 0 to 3, and when hours are zero or negative all of them are
        ' returned as zero.
        Dim Result(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Result(0) = (.SueldoDiario / 8) * 3 * Horas
                    Result(2) = Result(0)
                    Result(2) = Result(0)
                End If
                Return Result
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double-hour pay with its exempt and taxable split, limited by a weekly cap and by the
    ''' exemption already used this week (AcumEx).
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
          ByVal Horas As Double, ByVal MontoAnterior As Double, _
          ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Result(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim IngresoExentoUma As Double
                    If Horas > 0 Then
                        IngresoExentoUma = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The cap is the daily base times 10 for "Q" categories and times 5
                        ' otherwise. Example: base 100 with a non-Q category gives 500.
                        Dim TopesAcumEx As Double = IIf(MID(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        Dim TopeAcumEx As Double = IngresoExentoUma * TopesAcumEx
                        ' Example: SueldoDiario 400 and 9 hours give 50 × 2 × 9 = 900.
                        Result(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        ' At or below the minimum wage the whole pay is exempt and the taxable
                        ' part stays zero.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            Result(1) = Result(0)
                            Result(3) = Result(0)
                        Else
                            ' Otherwise half is exempt when that half fits under the cap. Example:
                            ' 900 gives 450 exempt and 450 taxable.
                            If Result(0) / 2 <= TopeAcumEx Then
                                Result(1) = Result(0) / 2
                                Result(2) = Result(0) / 2
                                Result(3) = Result(0) / 2
                            Else
                                ' When half exceeds the cap, only the cap is exempt. Example: pay
                                ' 1200 gives 500 exempt and 700 taxable.
                                Result(1) = TopeAcumEx
                                Result(2) = Result(0) - TopeAcumEx
                                Result(3) = TopeAcumEx
                            End If
                        End If
                        ' Exemption already used this week also limits the result. Example: AcumEx
                        ' 300 plus a new 450 exceeds 500, so 200 is exempt, 700 taxable and the
                        ' accumulator becomes 500.
                        If (AcumEx + Result(3) > TopeAcumEx) Then
                            Result(1) = TopeAcumEx - AcumEx
                            If Result(1) < 0 Then Result(1) = 0
                            Result(2) = Result(0) - Result(1)
                            Result(3) = TopeAcumEx
                        Else
                            ' Below the cap, the accumulator simply grows by this entry's exempt
                            ' amount.
                            Result(3) = AcumEx + Result(3)
                        End If
                    End If
                    Return Result
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

End Class
