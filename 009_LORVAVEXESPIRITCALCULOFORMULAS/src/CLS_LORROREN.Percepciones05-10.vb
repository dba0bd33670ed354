' Computes the payroll perception concepts 05 through 10 for one worker by writing Total, Cap1,
' Exento and Gravado onto entries of the shared concept collection, keyed by strings such as "05",
' "DPEND", "PGR1" and "EXEN". Each public p_ routine either takes the captured Cap1 value or
' derives an amount from the worker's daily salary, the period dates and the global UMA or
' minimum-wage parameters. Several routines add into the running totals PGR1, PGR2 and EXEN, so
' calling one twice counts its amount twice, and p_08A reads concept 31, which must be computed
' first. The overtime routine merges time records per week, then splits each week's pay into
' exempt and taxable shares against a weekly cap, using private helpers that return Double arrays.
' Errors are shown in a message box and not rethrown.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

    'Funcion_
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal Operacion As String)
        '*****************************************
        '****DIAS PENDIENTES DIFERENCIAS
        '*****************************************

        Try


            ' Both totals are zeroed first, so when no branch below applies the concept ends at
            ' zero rather than keeping an earlier run's value.
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND is a day count: it becomes 05's Cap1 and is priced at the daily
                ' salary, e.g. 3 days at 400 give 1200.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' A captured 05 is taken as the amount itself, not days; when its Cap1 is zero,
                ' Total stays at the zero set above.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Trim(Operacion) = "N" Then
                    ' Only for operation "N" (spaces trimmed), and only when nothing was paid in
                    ' the previous period, are pending days derived from a date: here the last
                    ' movement, when it is "A" or "R" and falls inside the previous period.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days between the two dates,
                            ' e.g. a movement on the 10th and a period starting on the 16th give
                            ' 6; a date after the period start gives a negative count, clamped to
                            ' zero next.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then : .Item("DPEND").Total = 0 : End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And Trim(mTRABAJADOR.UltimoMovimiento) = "" Then
                        ' With no last movement recorded, the hire date plays the same role and
                        ' must fall inside the previous period.
                        If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If .Item("DPEND").Total < 0 Then : .Item("DPEND").Total = 0 : End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                ' Whatever branch ran, concept 05 ends fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception

            ' The error is shown to the user and swallowed, leaving whatever values were already
            ' written.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)

        End Try

    End Function

    'Funcion_
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' Without a capture, Total keeps whatever value the entry already holds; the whole
                ' amount is treated as exempt.
                If .Item("06").Capturado = True Then : .Item("06").Total = .Item("06").Cap1 : End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception

            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)

        End Try

    End Function


    'Funcion_
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'COMPENSACION SI COBRA RETENEDORA DEL SUMA SALARIO
        Try
            With mCONCEPTOS
                ' A captured Cap1 replaces Total; the amount is then added into the PGR1 running
                ' total and left fully taxable.
                If .Item("07").Capturado = True Then : .Item("07").Total = .Item("07").Cap1 : End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)

        End Try

    End Function
    'Funcion_
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'COMPENSACION PARA CONTRATOS QUE COBRAN LA 12 y 15
        Try
            With mCONCEPTOS
                ' Same pattern as concept 07: captured amount, accumulated into PGR1, fully
                ' taxable.
                If .Item("08").Capturado = True Then : .Item("08").Total = .Item("08").Cap1 : End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)

        End Try

    End Function

    'Funcion_
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'COMPENSACION 
        Try
            With mCONCEPTOS
                ' Reset first so that, when not captured and concept 31 is zero, the compensation
                ' stays zero.
                .Item("08A").Total = 0.0
                With mTRABAJADOR
                    ' Called on every run, captured or not.
                    .LoadKardexBasico()
                End With
                If .Item("08A").Capturado = True Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The compensation fills the gap between 16 days of the daily UMA (when the
                    ' concept's AplicaUma is "SI") or of the minimum wage, and concept 31's total;
                    ' e.g. a daily value of 100 gives 1600, and 31 at 1200 leaves 400. There is no
                    ' lower bound, so a 31 total above 1600 yields a negative amount.
                    Dim sdem As Double = CDbl(IIf(mCONCEPTOS("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' Concept 31 must already be computed; when its total is zero nothing is paid.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = sdem - .Item("31").Total
                    End If
                End If
                ' Added to the PGR2 running total and left fully taxable.
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)

        End Try

    End Function

    'Funcion_
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time records the routine does nothing, leaving all overtime concepts untouched.
        If mCONCEPTOSHrs Is Nothing Then
        Else
            Try
                Dim Arraydob() As Double, arrtipl() As Double, arrfest() As Double, arrdesc() As Double, arrhrsfijas() As Double
                'HORAS  EXTRAS 
                With mPERIODO

                    With mCONCEPTOS

                        ' Only these three totals are reset here; the 10C, 17, 18, EX17 and EX18
                        ' entries and the Cap1 and Exento fields are only added to below, so any
                        ' value they carry in is kept.
                        .Item("10").Total = 0 : .Item("EX10").Total = 0 : .Item("11").Total = 0
                        ' cumex carries the exempt amount already used within the current week
                        ' into each helper call.
                        Dim cumex As Double = 0

                        Dim miHr As CLS_TIEMPoEXTRA
                        Dim ReftHr As CLS_TIEMPoEXTRA
                        ' Holds one merged record per week, keyed by the week number as a string.
                        Dim mcolHrs As New CLS_TIEMPoEXTRA_COLLECTION

                        Dim modsem As Integer
                        Dim nRegistros As Integer
                        nRegistros = 0

                        ' Consecutive records with the same week number are merged by summing
                        ' their hour fields; a new week number starts a fresh record that is added
                        ' to mcolHrs, so merging relies on a week's records arriving together.
                        For Each miHr In mCONCEPTOSHrs
                            ' Counts raw records, not weeks, and is passed to the helpers as their
                            ' nExentos argument.
                            nRegistros += 1

                            If miHr.Semana <> modsem Then
                                ReftHr = New CLS_TIEMPoEXTRA : ReftHr.ClaveConcepto = miHr.Semana.ToString
                            Else
                                ReftHr = mcolHrs.Item(miHr.Semana.ToString)
                            End If

                            ReftHr.DescansoActuales += miHr.DescansoActuales
                            ReftHr.DescansoAnteriores += miHr.DescansoAnteriores
                            ReftHr.DescansoTotal += miHr.DescansoTotal

                            ReftHr.FestivoActual += miHr.FestivoActual
                            ReftHr.FestivoAnteriores += miHr.FestivoAnteriores
                            ReftHr.FestivoTotal += miHr.FestivoTotal

                            ReftHr.HorasExtraActuales += miHr.HorasExtraActuales
                            ReftHr.HorasExtraAnteriores += miHr.HorasExtraAnteriores
                            ReftHr.HorasExtraTotales += miHr.HorasExtraTotales
                            ReftHr.HorasExtra_fijas += miHr.HorasExtra_fijas
                            ReftHr.ClavePeriodo = miHr.ClavePeriodo
                            ReftHr.Semana = miHr.Semana
                            ' A week counts as truncated if any of its records is.
                            ReftHr.IsSemanaTrunca = ReftHr.IsSemanaTrunca Or miHr.IsSemanaTrunca
                            If miHr.Semana <> modsem Then mcolHrs.Add(ReftHr)
                            modsem = miHr.Semana
                        Next
                        modsem = 0

                        ' Daily base for the weekly exempt cap: UMA when concept 10 is flagged
                        ' Exento_UMA, otherwise the minimum wage.
                        Dim umaDias As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each miHr In mcolHrs

                            ' The cap is 10 days of that base for categories starting with "Q" and
                            ' 5 otherwise, e.g. a base of 100 gives 1000 or 500; it is rebuilt for
                            ' every week and consumed in turn by doubles, holidays, rest days and
                            ' fixed hours.
                            Dim cd As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Dim tExento As Double = umaDias * cd

                            ' cumex restarts whenever the week differs from the last non-truncated
                            ' week processed.
                            If miHr.Semana <> modsem Then
                                cumex = 0
                            End If

                            Dim numhrs As Double = nRegistros
                            ' Overtime hours up to 18 (Q categories) or 9 (others) pay double and
                            ' the rest pay triple; e.g. 12 hours in a weekly period give 9 double
                            ' and 3 triple.
                            Dim hfnd As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            miHr.HorasExtraDobles += IIf(miHr.HorasExtraActuales >= hfnd, hfnd, miHr.HorasExtraActuales)
                            miHr.HorasExtraTriples += IIf(miHr.HorasExtraActuales >= hfnd, miHr.HorasExtraActuales - hfnd, 0)

                            ' Truncated weeks get their double and triple split but post nothing
                            ' to the concepts and do not update modsem.
                            If miHr.IsSemanaTrunca = False Then

                                ' Index 0 of the result is the amount, 1 the exempt part, 2 the
                                ' taxable part and 3 the week's accumulated exempt amount.
                                Arraydob = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, miHr.HorasExtraDobles, 0, CInt(numhrs), cumex, .Item("10").Exento_UMA)
                                .Item("10").Cap1 += miHr.HorasExtraDobles
                                .Item("10").Total += Arraydob(0)
                                cumex += Arraydob(3)
                                Dim ga As Double = Arraydob(1)
                                ' When the exempt part reaches the remaining cap, only the cap is
                                ' exempted and the cap is exhausted; otherwise the whole exempt
                                ' part is taken, the taxable part also goes to PGR1, and the cap
                                ' shrinks, e.g. cap 500 and exempt 450 leave 50.
                                If ga >= tExento Then
                                    .Item("EX10").Total += tExento
                                    .Item("10").Exento += tExento : .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    tExento = 0
                                Else
                                    .Item("EX10").Total += Arraydob(1)
                                    .Item("PGR1").Total += Arraydob(2)
                                    .Item("10").Exento += Arraydob(1) : .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    tExento -= Arraydob(1)
                                    tExento = IIf(tExento <= 0, 0, tExento)
                                End If

                                ' Triple hours have no exempt share: the full amount is taxable
                                ' and added to PGR1.
                                arrtipl = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, miHr.HorasExtraTriples)
                                .Item("11").Cap1 += miHr.HorasExtraTriples
                                .Item("11").Total += arrtipl(0)
                                .Item("PGR1").Total += arrtipl(2)
                                .Item("11").Exento = 0 : .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' The holiday result is read the same way: index 0 as amount, 1 as
                                ' exempt value, 3 as the accumulated exempt amount for cumex.
                                arrfest = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, miHr.FestivoActual, 0, numhrs, cumex, .Item("17").Exento_UMA)
                                .Item("17").Cap1 += miHr.FestivoActual
                                .Item("17").Total += arrfest(0)
                                cumex += arrfest(3)
                                ga = arrfest(1)
                                ' When the exempt value reaches the remaining cap, or a paid
                                ' holiday exists while cap remains, the whole index-1 value is
                                ' exempted (not limited to the cap) if any cap is left, and the
                                ' cap is closed; with no cap left nothing more is exempted and
                                ' only Gravado is refreshed.
                                If ga >= tExento Or (tExento > 0 And .Item("17").Total <> 0 And miHr.FestivoActual > 0) Then
                                    If tExento > 0 Then
                                        .Item("EX17").Total += arrfest(1)
                                        .Item("17").Exento += arrfest(1) : .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        tExento = 0
                                    ElseIf .Item("17").Total <> 0 And ga > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0 : .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        tExento = 0
                                    End If

                                Else
                                    ' Otherwise a nonzero exempt value below the cap is exempted
                                    ' whole and subtracted from the cap.
                                    If ga <> 0 Then
                                        .Item("EX17").Total += ga
                                        .Item("17").Exento += ga : .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        tExento -= ga
                                        tExento = IIf(tExento <= 0, 0, tExento)

                                    ElseIf .Item("17").Total <> 0 And ga > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0 : .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        tExento = 0
                                    End If

                                End If

                                ' Rest days use the same result layout and draw on whatever cap
                                ' the holidays left.
                                arrdesc = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, miHr.DescansoActuales, 0, numhrs, cumex, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += miHr.DescansoActuales
                                .Item("18").Total += arrdesc(0)
                                cumex += arrdesc(3)
                                ga = arrdesc(1)
                                ' This comparison uses index 1, the rest-day exempt part alone.
                                If ga >= tExento And tExento > 0 Then
                                    .Item("EX18").Total += tExento
                                    .Item("18").Exento += tExento : .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    tExento = 0
                                ElseIf ga > 0 And tExento > 0 And ga < tExento Then
                                    .Item("EX18").Total += arrdesc(1)
                                    .Item("18").Exento += arrdesc(1) : .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    tExento -= arrdesc(1)
                                    tExento = IIf(tExento <= 0, 0, tExento)

                                ' With no cap or no exempt value left, nothing more is exempted,
                                ' Gravado is refreshed and the cap closed.
                                ElseIf .Item("18").Total <> 0 And ga >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0 : .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    tExento = 0
                                End If

                                ' Fixed overtime hours draw on the same remaining cap and report
                                ' their exempt share in EX10 with the doubles; index 1 is both the
                                ' exempt part and what is added to cumex, because this helper
                                ' keeps no accumulated value at index 3.
                                arrhrsfijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, miHr.HorasExtra_fijas, 0, CInt(numhrs), cumex, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += miHr.HorasExtra_fijas
                                .Item("10C").Total += arrhrsfijas(0)
                                cumex += arrhrsfijas(1)
                                ga = arrhrsfijas(1)
                                If ga >= tExento And tExento > 0 Then
                                    .Item("EX10").Total += tExento
                                    .Item("10C").Exento += tExento : .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    tExento = 0
                                ElseIf ga > 0 And tExento > 0 And ga < tExento Then
                                    .Item("EX10").Total += arrhrsfijas(1)
                                    .Item("10C").Exento += arrhrsfijas(1) : .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    tExento -= arrhrsfijas(1)
                                    tExento = IIf(tExento <= 0, 0, tExento)

                                ElseIf .Item("10C").Total <> 0 And ga >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0 : .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    tExento = 0
                                End If

                                ' modsem is updated only here, after a non-truncated week.
                                modsem = miHr.Semana
                            End If

                        Next

                        ' The three exempt subtotals are added to the EXEN running total, which
                        ' this routine never resets.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With
                End With
            Catch ex As Exception

                ' The error is shown and swallowed; concepts keep what was posted before it.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)

            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns four elements in the helpers' layout: amount at 0 and taxable at 2, with no exempt
    ''' share. Hourly pay is an eighth of the daily salary, e.g. 400 a day gives 50 an hour, so 3
    ''' triple hours pay 450. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal Horas As Double) As Double()
        Try

            With mTRABAJADOR

                'gravado 
                Dim arrReturn(3) As Double
                If Horas > 0 Then
                    arrReturn(0) = (.SueldoDiario / 8) * 3 * Horas
                    arrReturn(2) = arrReturn(0)
                    arrReturn(2) = arrReturn(0)
                End If

                Return arrReturn

            End With

        Catch ex As Exception

            ' After the message the function reaches its end without Return, so the caller
            ' receives Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime and splits it into exempt and taxable parts against a cap of 10 (Q
    ''' categories) or 5 days of UMA or minimum wage, then folds in the exempt amount the week has
    ''' already used, passed as AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal Horas As Double,
                                         ByVal MontoAnterior As Double,
                                         ByVal nExentos As Integer,
                                         ByVal AcumEx As Double,
                                         ByVal ExentoUMA As Boolean) As Double()
        'exento
        'gravado 
        Dim tExento As Double

        Try

            With mTRABAJADOR

                ' Five elements, indices 0 to 4; index 4 is never written, and all stay zero when
                ' Horas is not positive.
                Dim arrReturn(4) As Double

                If Horas > 0 Then

                    Dim ue As Double = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim cd As Double
                    With mPERIODO
                        cd = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                    End With
                    tExento = ue * cd

                    ' Double pay at an eighth of the daily salary, e.g. 400 a day and 9 hours give
                    ' 50 × 2 × 9 = 900.
                    arrReturn(0) = ((.SueldoDiario / 8) * 2) * Horas
                    ' At or below the minimum wage the whole amount is exempt and index 2 stays
                    ' zero.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arrReturn(1) = arrReturn(0)
                        arrReturn(3) = arrReturn(0)
                    Else
                        ' Otherwise half is exempt up to the cap: with 900 and a cap of 500, 450
                        ' is exempt and 450 taxable; with 1200, 500 is exempt and 700 taxable.
                        If (arrReturn(0) / 2) <= tExento Then
                            arrReturn(1) = arrReturn(0) / 2
                            arrReturn(2) = arrReturn(0) / 2
                            arrReturn(3) = arrReturn(0) / 2
                        Else
                            arrReturn(1) = tExento
                            arrReturn(2) = arrReturn(0) - tExento
                            arrReturn(3) = tExento
                        End If

                    End If

                    ' Index 3 becomes the week's running exempt total, capped: AcumEx 200 plus 450
                    ' exceeds 500, so only 300 stays exempt and index 3 becomes 500; index 2 keeps
                    ' the value set above.
                    If (AcumEx + arrReturn(3)) > tExento Then
                        arrReturn(1) = tExento - AcumEx
                        If arrReturn(1) < 0 Then arrReturn(1) = 0
                        arrReturn(3) = tExento
                    Else
                        arrReturn(3) = AcumEx + arrReturn(3)
                    End If

                End If

                Return arrReturn

            End With
        Catch ex As Exception

            ' As with the other helpers, the caller receives Nothing after an error.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same split as the doubles helper with two differences: hourly pay is a seventh of the daily
    ''' salary, and the cap is always 5 days of UMA or minimum wage whatever the period category.
    ''' AcumEx is not applied, so index 3 holds only this call's exempt share.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal Horas As Double,
                                         ByVal MontoAnterior As Double,
                                         ByVal nExentos As Integer,
                                         ByVal AcumEx As Double,
                                         ByVal ExentoUMA As Boolean) As Double()
        'exento
        'gravado 
        Dim tExento As Double
        Try

            With mTRABAJADOR

                Dim arrReturn(4) As Double

                If Horas > 0 Then

                    tExento = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5
                    ' E.g. 350 a day gives 50 × 2 = 100 per hour, so 4 hours pay 400, of which 200
                    ' is exempt when the salary is above the minimum wage and 200 is within the
                    ' cap.
                    arrReturn(0) = ((.SueldoDiario / 7) * 2) * Horas
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arrReturn(1) = arrReturn(0)
                        arrReturn(3) = arrReturn(0)
                    Else
                        If (arrReturn(0) / 2) <= tExento Then
                            arrReturn(1) = arrReturn(0) / 2
                            arrReturn(2) = arrReturn(0) / 2
                            arrReturn(3) = arrReturn(0) / 2
                        Else
                            arrReturn(1) = tExento
                            arrReturn(2) = arrReturn(0) - tExento
                            arrReturn(3) = tExento
                        End If

                    End If

                End If

                Return arrReturn

            End With
        Catch ex As Exception

            ' The caller receives Nothing after this message.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)

        End Try
    End Function


End Class
