' Computes payroll perception concepts inside a shared concept collection: pending days, a
' reimbursement, several compensations, and overtime split into exempt and taxable parts. Each
' public routine either takes a captured value (Capturado with Cap1) or derives the amount from
' worker and period data, then writes Total, Exento and Gravado back to items of the same
' collection. The public routines return Nothing, and any exception is shown in a message box
' instead of being passed to the caller. The overtime routine first merges time records by week.
' For each week it splits hours into doubles and triples, and for the doubles, rest-day, holiday
' and fixed hours it uses helper arrays that hold amount, exempt, taxable and accumulated-exempt
' values, drawing down one weekly exemption cap. Accumulators such as PGR1, PGR2 and EXEN are only
' added to here, and 08A reads concept 31, so call order matters.
Imports System.IO.File
Imports System
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports MinetraCore.v5._2._5._2
Imports Procnasa.v5._2._5._2
Imports Conceptos = LORVAVEX.ESPIRIT.CALCULO
Imports Trab = LORVAVEX.ESPIRIT.TRABAJADOR
Imports Prod = LORVAVEX.ESPIRIT.PRODUCCION
Imports CnOracle = LORVAVEX.ESPIRIT.CONEXION
Imports MinetraLogic.v5._2._5._2
Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO
    '----------------------------------------------------------------------------------------------------------
#Region "DETALLE DICIEMBRE"
    ''' <summary>
    ''' Fills DPEND (pending days) and 05 (their amount, taxed in full). A captured day count takes
    ''' priority over a captured amount, which takes priority over days derived for operation "N".
    ''' Results go only into the collection; the function returns Nothing.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal Operacion As String) As Object

        Try
            With mCONCEPTOS
                ' Both totals start at zero, so a branch that sets nothing leaves the concept at
                ' zero rather than keeping an earlier value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    ' A captured day count of zero is ignored and leaves both totals at zero. The
                    ' else-branch for a captured 05 amount is not tried in that case.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' Cap1 of 05 holds the day count, while Total holds money. For example, 3
                        ' captured days at a daily salary of 400 give 05.Total = 1200.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        ' Here Cap1 is already a money amount and is copied as is, with no salary
                        ' multiplication.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    If Operacion.Trim = "N" Then
                        ' Days are derived only when nothing was paid in the previous period and
                        ' the last movement is "A" or "R". "And" and "Or" here evaluate every
                        ' operand, with no short-circuit.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateInterval.DayOfYear counts whole days between the two dates.
                                ' A movement 10 days before the start of this period gives DPEND =
                                ' 10, and at a salary of 300 that is 05 = 3000.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the start of the period would give
                                ' negative days, so it is clamped to zero.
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
                ' Pending days are never exempt; Gravado equals the whole total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 06 is treated as fully exempt. A captured Cap1 replaces Total, otherwise the
    ''' existing Total is kept.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' Concept 07 keeps its existing Total unless captured, adds itself to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                ' PGR1 is never reset here, so each call adds again. It must be cleared by the
                ' caller before a calculation run.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 08 follows the same pattern as 07: captured or existing Total, added to PGR1, fully
    ''' taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
    ''' Concept 08A tops up concept 31 to 16 daily base units, then adds itself to PGR2. Concept 31
    ''' must already hold its total for this period.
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
                ' The worker's basic kardex is loaded before either branch runs, even when a
                ' captured value is used.
                mTRABAJADOR.LoadKardexBasico()
                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    Dim Salariominimo As Double
                    ' The daily base is the UMA when the concept's AplicaUma is "SI", and the
                    ' minimum wage otherwise. For example, a base of 100 gives 1600.
                    Salariominimo = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' With concept 31 at zero, 08A stays zero. Otherwise the difference is taken
                    ' as is: 1600 - 1200 = 400, and it is negative if 31 exceeds the 16-day
                    ' amount.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = Salariominimo - .Item("31").Total
                    End If
                End If
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overtime: it merges time records per week, then computes doubles (10), triples (11),
    ''' holidays (17), rest days (18) and fixed hours (10C). A weekly exemption cap is consumed
    ''' across those items in that order. With no time collection nothing is touched.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        If mCONCEPTOSHrs IsNot Nothing Then

            Try
                With mPERIODO
                    With mCONCEPTOS
                        Dim nExcedente As Double
                        Dim nTopeDobles As Integer
                        Dim Upd As CLS_TIEMPoEXTRA
                        ' Only the 10, EX10 and 11 totals are reset here. The other items and
                        ' their Exento values are added to, so they must start at zero for the
                        ' run.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        Dim AcumEx As Double = 0
                        Dim Histo2 As New CLS_TIEMPoEXTRA_COLLECTION
                        Dim sem As Integer = 0
                        Dim lhoras() As Double
                        Dim ltriples() As Double
                        Dim lFestivos() As Double
                        Dim lDescanso() As Double
                        Dim lfijos() As Double
                        Dim nExentos As Double
                        Dim cnExentos As Integer
                        Dim salariominimo As Double
                        Dim Exentopesos As Double
                        ' Records are grouped by Semana only when they are adjacent. A record
                        ' whose week differs from the previous record's week starts a new group
                        ' keyed by the week number as text, so records of one week must arrive
                        ' together.
                        For Each clsTiempos As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                            If clsTiempos.Semana <> sem Then
                                Upd = New CLS_TIEMPoEXTRA
                                Upd.ClaveConcepto = clsTiempos.Semana.ToString
                            Else
                                ' Adjacent records of the same week are summed into the group
                                ' already stored in Histo2.
                                Upd = Histo2(clsTiempos.Semana.ToString)
                            End If
                            With Upd
                                .DescansoActuales += clsTiempos.DescansoActuales
                                .DescansoAnteriores += clsTiempos.DescansoAnteriores
                                .DescansoTotal += clsTiempos.DescansoTotal
                                .FestivoActual += clsTiempos.FestivoActual
                                .FestivoAnteriores += clsTiempos.FestivoAnteriores
                                .FestivoTotal += clsTiempos.FestivoTotal
                                .HorasExtraActuales += clsTiempos.HorasExtraActuales
                                .HorasExtraAnteriores += clsTiempos.HorasExtraAnteriores
                                .HorasExtraTotales += clsTiempos.HorasExtraTotales
                                .HorasExtra_fijas += clsTiempos.HorasExtra_fijas
                                ' A week counts as truncated if any of its merged records was
                                ' truncated.
                                .IsSemanaTrunca = .IsSemanaTrunca Or clsTiempos.IsSemanaTrunca
                                .ClavePeriodo = clsTiempos.ClavePeriodo
                                .Semana = clsTiempos.Semana
                            End With
                            If clsTiempos.Semana <> sem Then Histo2.Add(Upd)
                            sem = clsTiempos.Semana
                        Next
                        sem = 0
                        ' The exemption base for every item in this loop follows the Exento_UMA
                        ' flag of concept 10.
                        salariominimo = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each clsTiempos As CLS_TIEMPoEXTRA In Histo2
                            ' The cap is rebuilt for each week: 10 base units for a "Q" category,
                            ' otherwise 5. A base of 200 gives a non-Q cap of 1000.
                            cnExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Exentopesos = salariominimo * cnExentos
                            ' AcumEx restarts only when the week changes. sem is updated only for
                            ' non-truncated weeks.
                            If clsTiempos.Semana <> sem Then
                                AcumEx = 0
                            End If
                            nExcedente = 1
                            ' The first 36 overtime hours are doubles and the rest are triples.
                            ' For example, 40 hours gives 36 doubles and 4 triples, while 30 hours
                            ' gives 30 doubles and no triples.
                            nTopeDobles = 36
                            clsTiempos.HorasExtraDobles += IIf(clsTiempos.HorasExtraActuales >= nTopeDobles, nTopeDobles, clsTiempos.HorasExtraActuales)
                            clsTiempos.HorasExtraTriples += IIf(clsTiempos.HorasExtraActuales >= nTopeDobles, clsTiempos.HorasExtraActuales - nTopeDobles, 0)
                            ' Truncated weeks are skipped entirely, so their hours add nothing to
                            ' any concept.
                            If Not clsTiempos.IsSemanaTrunca Then
                                ' The returned array holds the amount in (0), exempt in (1),
                                ' taxable in (2) and accumulated exempt in (3).
                                lhoras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, clsTiempos.HorasExtraDobles, 0, CInt(nExcedente), AcumEx, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += clsTiempos.HorasExtraDobles
                                .Item("10").Total += lhoras(0)
                                AcumEx += lhoras(3)
                                nExentos = lhoras(1)
                                ' If the helper's exempt part reaches the remaining cap, only the
                                ' cap is exempted and the cap is used up. PGR1 is not incremented
                                ' in this branch.
                                If nExentos >= Exentopesos Then 'exento
                                    .Item("EX10").Total += Exentopesos
                                    .Item("10").Exento += Exentopesos
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Exentopesos = 0
                                Else
                                    ' Below the cap, the helper's exempt part is kept, its taxable
                                    ' part goes to PGR1, and the cap is reduced, with a floor at
                                    ' zero.
                                    .Item("EX10").Total += lhoras(1)
                                    .Item("PGR1").Total += lhoras(2)
                                    .Item("10").Exento += lhoras(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Exentopesos -= lhoras(1)
                                    Exentopesos = IIf(Exentopesos <= 0, 0, Exentopesos)
                                End If
                                ' Triples are fully taxable and added to PGR1. Their Exento is
                                ' forced to zero.
                                ltriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, clsTiempos.HorasExtraTriples)
                                .Item("11").Cap1 += clsTiempos.HorasExtraTriples
                                .Item("11").Total += ltriples(0)
                                .Item("PGR1").Total += ltriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' Holidays use concept 17's own UMA flag and feed AcumEx with
                                ' element (3) of the returned array.
                                lFestivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, clsTiempos.FestivoActual, 0, nExcedente, AcumEx, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += clsTiempos.FestivoActual
                                .Item("17").Total += lFestivos(0)
                                AcumEx += lFestivos(3)
                                nExentos = lFestivos(1)
                                ' The first branch is taken whenever the exempt part reaches the
                                ' cap, or whenever holiday hours were paid while some cap remains.
                                ' In the latter case the whole exempt part (1) is exempted, not
                                ' just the remainder, and the cap drops to zero.
                                If nExentos >= Exentopesos Or (Exentopesos > 0 And .Item("17").Total <> 0 And clsTiempos.FestivoActual > 0) Then
                                    If Exentopesos > 0 Then
                                        .Item("EX17").Total += lFestivos(1)
                                        .Item("17").Exento += lFestivos(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentopesos = 0
                                    ' When no cap remains but holiday pay exists, nothing more is
                                    ' exempted. Gravado is recomputed as the full remaining total.
                                    ElseIf .Item("17").Total <> 0 And nExentos > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentopesos = 0
                                    End If
                                Else
                                    ' Reached when the exempt part is below the cap and the first
                                    ' condition failed. A nonzero exempt part is exempted and
                                    ' subtracted from the cap.
                                    If nExentos <> 0 Then
                                        .Item("EX17").Total += nExentos
                                        .Item("17").Exento += nExentos
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentopesos -= nExentos
                                        Exentopesos = IIf(Exentopesos <= 0, 0, Exentopesos)
                                    ElseIf .Item("17").Total <> 0 And nExentos > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Exentopesos = 0
                                    End If
                                End If
                                ' Rest days use concept 18's UMA flag. The cap comparison uses
                                ' element (3) of the returned array, while the exempt amount added
                                ' comes from element (1).
                                lDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, clsTiempos.DescansoActuales, 0, nExcedente, AcumEx, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += clsTiempos.DescansoActuales
                                .Item("18").Total += lDescanso(0)
                                AcumEx += lDescanso(3)
                                nExentos = lDescanso(3)
                                ' If that value reaches a positive remaining cap, exactly the
                                ' remaining cap is exempted and the cap is exhausted.
                                If (nExentos >= Exentopesos And Exentopesos > 0) Then
                                    .Item("EX18").Total += Exentopesos
                                    .Item("18").Exento += Exentopesos
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Exentopesos = 0
                                ElseIf nExentos > 0 And Exentopesos > 0 And nExentos < Exentopesos Then
                                    .Item("EX18").Total += lDescanso(1)
                                    .Item("18").Exento += lDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Exentopesos -= lDescanso(1)
                                    Exentopesos = IIf(Exentopesos <= 0, 0, Exentopesos)
                                ' Otherwise, with rest-day pay present, nothing is exempted and
                                ' the cap is set to zero.
                                ElseIf .Item("18").Total <> 0 And nExentos >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Exentopesos = 0
                                End If
                                ' Fixed hours use concept 10C's UMA flag. Their exempt part feeds
                                ' both AcumEx and the shared EX10 total.
                                lfijos = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, clsTiempos.HorasExtra_fijas, 0, CInt(nExcedente), AcumEx, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += clsTiempos.HorasExtra_fijas
                                .Item("10C").Total += lfijos(0)
                                AcumEx += lfijos(1)
                                nExentos = lfijos(1)
                                ' These steps apply the same three-way cap rule as the rest days,
                                ' but compare element (1) instead of element (3).
                                If nExentos >= Exentopesos And Exentopesos > 0 Then 'exento
                                    .Item("EX10").Total += Exentopesos
                                    .Item("10C").Exento += Exentopesos
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Exentopesos = 0
                                ElseIf nExentos > 0 And Exentopesos > 0 And nExentos < Exentopesos Then
                                    .Item("EX10").Total += lfijos(1)
                                    .Item("10C").Exento += lfijos(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Exentopesos -= lfijos(1)
                                    Exentopesos = IIf(Exentopesos <= 0, 0, Exentopesos)
                                ElseIf .Item("10C").Total <> 0 And nExentos >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Exentopesos = 0
                                End If
                                sem = clsTiempos.Semana
                            End If
                        Next
                        ' EXEN receives the exempt totals after all weeks are processed. EX10
                        ' includes both doubles and fixed hours.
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
    ''' Triple hours: the daily salary is divided by 8 hours and paid at three times that rate. A
    ''' salary of 400 and 4 hours give 50 * 3 * 4 = 600.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal Horas As Double) As Double()

        ' The four-element array keeps (1) and (3) at zero, so nothing is exempt. With zero hours
        ' every element is zero.
        Dim lHoras(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    lHoras(0) = .SueldoDiario / 8 * 3 * Horas
                    ' The whole amount is reported as taxable in (2).
                    lHoras(2) = lHoras(0)
                    lHoras(2) = lHoras(0)
                End If
                Return lHoras
            End With
        Catch ex As Exception
            ' After the message the function returns Nothing, and the caller's index on the result
            ' raises an error that its own handler shows.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double hours are paid at twice the hourly rate (daily salary / 8). Half the pay is exempt up
    ''' to the weekly cap, and the cumulative exempt value is returned in (3).
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal Horas As Double, _
                                     ByVal MontoAnterior As Double, _
                                     ByVal nExentos As Integer, _
                                     ByVal AcumEx As Double,
                                     ByVal ExentoUMA As Boolean) As Double()
        Dim lHoras(4) As Double
        Dim clsPer As CLS_PERIODO
        Try
            With mTRABAJADOR
                clsPer = mPERIODO
                Dim evalpesos As Double
                If Horas > 0 Then
                    Dim salariominimo As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is 10 base units for a "Q" category and 5 otherwise. The base is the
                    ' UMA or the minimum wage, as chosen by ExentoUMA.
                    Dim cnExentos As Double = IIf(Mid(clsPer.Categoria, 1, 1) = "Q", 10, 5)
                    evalpesos = salariominimo * cnExentos
                    lHoras(0) = .SueldoDiario / 8 * 2 * Horas
                    ' A worker earning no more than the minimum wage (always the minimum wage,
                    ' even when ExentoUMA is set) has the whole amount exempt, and (2) stays zero.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        lHoras(1) = lHoras(0)
                        lHoras(3) = lHoras(0)
                    Else
                        ' For example, a salary of 400 and 10 hours give 1000. Half is 500, which
                        ' fits a cap of 1000, so 500 is exempt and 500 is taxable. A half above
                        ' the cap is limited to the cap, and the rest becomes taxable.
                        If lHoras(0) / 2 <= evalpesos Then
                            lHoras(1) = lHoras(0) / 2
                            lHoras(2) = lHoras(0) / 2
                            lHoras(3) = lHoras(0) / 2
                        Else
                            lHoras(1) = evalpesos
                            lHoras(2) = lHoras(0) - evalpesos
                            lHoras(3) = evalpesos
                        End If
                    End If

                    ' Prior exemptions this week are counted. With AcumEx at 700 and 500 new, 1200
                    ' exceeds 1000, so (1) becomes 300 and (3) becomes 1000. The taxable element
                    ' (2) is left as computed above.
                    If AcumEx + lHoras(3) > evalpesos Then
                        lHoras(1) = evalpesos - AcumEx
                        If lHoras(1) < 0 Then lHoras(1) = 0
                        lHoras(3) = evalpesos
                    Else
                        ' Under the cap, (3) returns AcumEx plus this call's exempt amount.
                        lHoras(3) = AcumEx + lHoras(3)
                    End If
                End If

                Return lHoras
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed hours use daily salary / 7 at double rate, with a cap of 5 base units regardless of
    ''' category. No AcumEx limit is applied here.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal Horas As Double, _
                                     ByVal MontoAnterior As Double, _
                                     ByVal nExentos As Integer, _
                                     ByVal AcumEx As Double,
                                     ByVal ExentoUMA As Boolean) As Double()
        Dim lHoras(4) As Double
        Dim EVALPESOS As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    EVALPESOS = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    ' For example, a salary of 350 and 2 hours give 350 / 7 * 2 * 2 = 200.
                    lHoras(0) = .SueldoDiario / 7 * 2 * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        lHoras(1) = lHoras(0) 'exento
                        lHoras(3) = lHoras(0) 'exento acumulado
                    Else
                        ' Above the minimum wage, half the amount is exempt up to the cap. Any
                        ' excess over the cap moves into the taxable element (2).
                        If lHoras(0) / 2 <= EVALPESOS Then
                            lHoras(1) = lHoras(0) / 2
                            lHoras(2) = lHoras(0) / 2
                            lHoras(3) = lHoras(0) / 2
                        Else
                            lHoras(1) = EVALPESOS
                            lHoras(2) = lHoras(0) - EVALPESOS
                            lHoras(3) = EVALPESOS
                        End If
                    End If
                End If
                Return lHoras
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
