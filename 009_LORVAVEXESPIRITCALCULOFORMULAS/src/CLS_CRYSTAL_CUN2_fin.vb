' Computes the concepts of a severance settlement (finiquito) for one worker by filling the shared
' mCONCEPTOS collection, where each concept is looked up by a string code and carries captured
' inputs (Capturado, Cap1 to Cap3) and results (Total, Exento, Gravado). Most methods start from
' the captured values when Capturado is set and, in many cases, otherwise derive the amount from
' the worker, the period, the CLS_FINIQUITO record, saved balances or annual accumulators, capping
' the exempt part with gPARAMS02 limits. Several methods add their taxable part to PGR1 or write
' into other concepts (21, DVAC, 49, 53E, 40B, EX44), so results depend on the order that
' ProcesarCalculoFiniquito sets: day counts, then percepciones, totals, deductions and provisions.
' Each method traps its own exceptions and shows them in a message box, leaving earlier writes in
' place.
Imports System.Windows.Forms

''' <summary>
''' Extends CLS_CRYSTAL_CUN2 with settlement versions of concept routines: the p_ methods here fill
''' percepciones, the d_ methods deductions and the c_ methods counts and totals.
''' ProcesarCalculoFiniquito calls them in a fixed order together with other concept routines.
''' </summary>
Public Class CLS_CRYSTAL_CUN2_fin
    Inherits CLS_CRYSTAL_CUN2
#Region "variables"
    Private OPERACION As String
#End Region

#Region "CONCEPTOS FINIQUITOS"

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Overtime for the settlement. Concept 10 is paid at double the hourly rate (SueldoDiario / 8)
    ''' and concept 11 at triple. Concepts 17 and 18 pay twice the daily wage per captured day.
    ''' Concepts 10, 17 and 18 share one exempt ceiling, so each later concept can only use what the
    ''' earlier ones left. Nothing is computed for a concept that is not captured.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Variables HORAS_EXTRAS
            With (mCONCEPTOS)
                ' Totals of 10, 11 and EX10 start at zero on every call, so an uncaptured 10 or 11
                ' reports 0 and concept 17 starts from a clean EX10. 17, 18, EX17 and EX18 are not
                ' reset here.
                .Item("10").Total = 0 : .Item("11").Total = 0 : .Item("EX10").Total = 0
                ' TipoExtra doubles the exempt ceiling once concept 10 has 9 or more captured
                ' hours: a Cap1 of 8 gives 1 and a Cap1 of 9 gives 2. The same factor is reused
                ' for concepts 17 and 18.
                Dim TipoExtra As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                Dim tExen As Double
                If .Item("10").Capturado Then
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Cap1 holds hours when Cap2 is zero. With SueldoDiario 400 the hourly
                        ' rate is 50, doubled to 100, so 5 hours give 500. When Cap1 and Cap2 are
                        ' both set or both zero, neither branch runs and Total stays at the 0 set
                        ' above.
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8 * 2) * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        ' Cap2 holds a ready amount, which becomes the total when no hours are
                        ' captured.
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The exempt ceiling is five days of the chosen base (UMA_Diario when
                    ' Exento_UMA is set, SalarioMinimoDf otherwise) times TipoExtra. With a base
                    ' of 100 it is 500 for TipoExtra 1 and 1000 for TipoExtra 2.
                    tExen = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * TipoExtra
                    ' A worker whose daily wage is at or below SalarioMinimoDf has the whole
                    ' amount exempt, and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt up to the ceiling; the rest is
                        ' taxable and added to PGR1. With Total 1200 and tExen 500, half is 600,
                        ' which is over the ceiling, so 500 is exempt and 700 goes to PGR1. With
                        ' Total 800, 400 is exempt and 400 is taxable.
                        If .Item("10").Total / 2 <= tExen Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            ' PGR1 is only incremented in this class, never reset, so it gathers
                            ' the taxable parts of every concept processed before it in the run.
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = tExen
                            .Item("PGR1").Total += .Item("10").Total - tExen
                            .Item("10").Exento = tExen
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Triple time is fully taxable. SueldoDiario 400 gives 150 per hour, so 4
                    ' hours add 600 to both Total and PGR1. Cap1 is taken as hours, and there is
                    ' no Cap2 alternative.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8 * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Concept 17 counts days: each Cap1 day pays twice the daily wage, so 2
                        ' days at 400 give 1600. Cap2 is an alternative amount, as in concept 10.
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' The ceiling is rebuilt from concept 17's own Exento_UMA flag but keeps
                    ' TipoExtra from concept 10.
                    tExen = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * TipoExtra
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exemption already given to concept 10 (EX10) counts against the same
                        ' ceiling. With tExen 500, EX10 300 and Total 800, half is 400, and 400 +
                        ' 300 exceeds 500. So only 200 is exempt and 600 goes to PGR1.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= tExen Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The remainder tExen - EX10 becomes the exemption. If EX10 already
                            ' equals the ceiling, this is 0 and the whole amount is taxable.
                            .Item("EX17").Total = tExen - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = tExen - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    tExen = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * TipoExtra
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 is checked against what EX10 and EX17 have already used of
                        ' the ceiling, so it depends on both having been computed. EX17 is read as
                        ' it stands, whether or not concept 17 was captured in this call.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= tExen Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = tExen - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = tExen - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' On an error the message names the routine, and any totals already written stay in
            ' the collection.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prima dominical for the settlement: Sundays worked are paid at the PrimaDominical rate of
    ''' the daily wage, with one day of the chosen base exempt per Sunday. Cap2 is a direct count of
    ''' Sundays. Cap1 is a count that is subject to exclusions by worker type, department, position
    ''' and rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PRIMA DOMINICAL
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    ' Nothing is done when no count is captured and Capturado is false; the empty
                    ' Then is the skip branch.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then
                    Else
                        Dim tExen As Double
                        ' Cap2 takes precedence over Cap1 and bypasses the exclusion checks. With
                        ' Cap2 2, SueldoDiario 400 and a rate of 0.25, the total is 200. With a
                        ' base of 150 the exempt limit is 300, so all 200 is exempt.
                        If .Item("19").Cap2 <> 0 Then
                            'Cuando es capturado la extra;
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            tExen = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Only the part above the per-Sunday limit is taxable and added to
                            ' PGR1: a total of 500 against a limit of 300 leaves 300 exempt and
                            ' 200 taxable.
                            If .Item("19").Total > (tExen * .Item("19").Cap2) Then
                                .Item("EX19").Total = tExen * .Item("19").Cap2
                                .Item("PGR1").Total += .Item("19").Total - (tExen * .Item("19").Cap2)
                                .Item("19").Exento = tExen * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                'El Capturado
                                If InStr((gPARAMS02.NoPagaPrimaDominicalTT), mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                If InStr((gPARAMS02.NoPagaPrimaDominicalDepto), mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                If InStr((gPARAMS02.NoPagaPrimaDominicalPuesto), mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                ' Workers with Sunday as either rest day get no prima dominical;
                                ' each rest day is trimmed and compared with the text DOMINGO.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                ' Same formula and exempt limit as the Cap2 branch, using Cap1 as
                                ' the Sunday count.
                                .Item("19").Total = (.Item("19").Cap1) * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                tExen = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > (tExen * .Item("19").Cap1) Then
                                    .Item("EX19").Total = tExen * .Item("19").Cap1
                                    .Item("PGR1").Total += .Item("19").Total - (tExen * .Item("19").Cap1)
                                    .Item("19").Exento = tExen * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation pay. A captured 20A uses Cap1 days or a Cap2 amount. Otherwise the
    ''' days are earned pro rata since the last anniversary or, for settlement key F09, looked up by
    ''' seniority year. The result also seeds DVAC and, when concept 21 has no input of its own,
    ''' concept 21's Cap1, which switches the prima vacacional to its captured path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        With (mTRABAJADOR)
            With (mCONCEPTOS)
                Try
                    If .Item("20A").Capturado = True Then
                        If .Item("20A").Cap1 <> 0 Then
                            ' Cap1 is days times the daily wage. When Cap1 is zero, Cap2 is taken
                            ' as the amount, even if it is also zero.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("20A").Total = .Item("20A").Cap2
                        End If
                        ' The whole captured amount is taxable and goes to PGR1.
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            ' Concept 21 is cleared on the computed paths so that the block at the
                            ' end of the method fills it with the days computed here. On the
                            ' captured path, a value already in 21 is kept.
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            Dim xAntiguedadDias As Double = 0
                            Dim xPrestacionVacaciones As Double
                            Dim xFactorPago As Double
                            ' The start is the last anniversary as given by fnUltimoAniversario.
                            ' If the exit date precedes it, one year is taken off so the count
                            ' starts at the anniversary before the exit.
                            Dim xFechaInicial As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                            If mFINIQUITO.FechaBaja < xFechaInicial Then
                                xFechaInicial = DateAdd(DateInterval.Year, -1, xFechaInicial)
                            End If
                            ' Days are counted inclusively: a start and an exit on the same date
                            ' give 1.
                            Dim mDiasTrabajados As Integer = DateDiff(DateInterval.Day, xFechaInicial, mFINIQUITO.FechaBaja) + 1
                            xPrestacionVacaciones = mTRABAJADOR.PrestacionVacaciones / 365
                            ' Earned days are the yearly entitlement spread over 365 days.
                            ' PrestacionVacaciones 12 over 146 days gives 4.8 days, and at
                            ' SueldoDiario 400 a total of 1920, all taxable.
                            xAntiguedadDias += xPrestacionVacaciones * mDiasTrabajados
                            xFactorPago = xAntiguedadDias * mTRABAJADOR.SueldoDiario

                            .Item("20A").Cap1 = xAntiguedadDias
                            .Item("20A").Total = xFactorPago

                            .Item("PGR1").Total += xFactorPago
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                            mCONCEPTOS.Item("21").Cap1 = 0
                            mCONCEPTOS.Item("21").Capturado = False
                            Dim xAntiguedadDias As Double
                            ' For F09, whole seniority years are the inclusive days divided by 365
                            ' with integer division, raised to 1 when below 1: 700 days give 1,
                            ' 800 give 2 and 200 give 1.
                            Dim mAntigueadAños As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                            mAntigueadAños = mAntigueadAños \ 365
                            mAntigueadAños = Convert.ToInt32(Decimal.Truncate(mAntigueadAños))
                            mAntigueadAños = IIf(mAntigueadAños <= 0, 1, mAntigueadAños)

                            ' The VACACIONES_DIF days come from the first row returned for the
                            ' company, the fixed keys SAE and SA, and the year count. A DBNull
                            ' gives 0, and a Nothing result leaves 0 days. An empty table makes
                            ' Rows(0) throw, which is caught below; concept 21 has then already
                            ' been cleared and 20A is left as it was.
                            Dim dtFactoresDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAntigueadAños)
                            If dtFactoresDiferentes IsNot Nothing Then
                                Dim mFilaFactores As DataRow = dtFactoresDiferentes.Rows(0)
                                xAntiguedadDias = IIf(IsDBNull(mFilaFactores.Item("VACACIONES_DIF")) = False, _
                                                      mFilaFactores.Item("VACACIONES_DIF"), 0)
                            End If

                            ' On the F09 path the amount is days times the daily wage, with no
                            ' exempt part.
                            .Item("20A").Cap1 = xAntiguedadDias
                            .Item("20A").Total = xAntiguedadDias * mTRABAJADOR.SueldoDiario
                            .Item("20A").Exento = 0
                            .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        End If
                    End If
                    ' DVAC receives the vacation days (Cap1). p_45A_ComplementoVales_FIN_ adds
                    ' them into its day count, and c_DVIG_DiasTrabajados_FIN subtracts them from
                    ' worked days.
                    mCONCEPTOS("DVAC").Total = .Item("20A").Cap1
                    ' Concept 21 is seeded only when it has no Cap3 and is not captured. After
                    ' this, p_21_PRIMA_VACACIONAL_FIN_ sees Capturado True and takes its captured
                    ' path with these days. Because the computed paths cleared 21 above, they seed
                    ' it unless Cap3 is set.
                    If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                            mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                            mCONCEPTOS.Item("21").Capturado = True
                        End If
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance as days times the daily wage, fully taxable. A captured
    ''' Cap1 is the balance. Otherwise, when the settlement's PagaVac is SI, the balance,
    ''' entitlement and duration come from gdtVACACIONESSALDOS for the worker. With no row, or with
    ''' another PagaVac value, the balance is 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With (mFINIQUITO)
                With (mTRABAJADOR)
                    With (mCONCEPTOS)
                        Dim RowSaldos As DataRow()
                        ' The three values are Integers, so a fractional captured Cap1 is rounded
                        ' on assignment with round-half-to-even: 2.5 becomes 2 and 3.5 becomes 4.
                        Dim SaldoVacaciones As Integer = 0
                        Dim PrestacionVacaciones As Integer = 0
                        Dim DuracionPrestacion As Integer = 0
                        If .Item("20B").Capturado = True Then
                            SaldoVacaciones = .Item("20B").Cap1
                        Else
                            If mFINIQUITO.PagaVac = "SI" Then
                                RowSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                                If RowSaldos.Length > 0 Then

                                    ' Only the first row that Select returns for the worker is
                                    ' read.
                                    SaldoVacaciones = RowSaldos(0).Item("SALDO")
                                    PrestacionVacaciones = RowSaldos(0).Item("PRESTACION")
                                    DuracionPrestacion = RowSaldos(0).Item("DURACION")
                                    .Item("20B").Cap1 = SaldoVacaciones
                                    .Item("20B").Cap2 = PrestacionVacaciones
                                    .Item("20B").Cap3 = DuracionPrestacion
                                End If
                            End If
                        End If
                        ' Cap1 to Cap3 are rewritten from the locals on every path, so on the
                        ' captured path Cap2 and Cap3 become 0 and the rounded balance replaces
                        ' Cap1.
                        .Item("20B").Cap1 = SaldoVacaciones
                        .Item("20B").Cap2 = PrestacionVacaciones
                        .Item("20B").Cap3 = DuracionPrestacion

                        ' A balance of 6 days at SueldoDiario 400 gives a total of 2400, all of it
                        ' in Gravado.
                        .Item("20B").Total = SaldoVacaciones * mTRABAJADOR.SueldoDiario
                        .Item("20B").Exento = 0
                        .Item("20B").Gravado = .Item("20B").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and the proportional prima vacacional routines. Concept 21 is
    ''' captured when p_20A_VacacionesProporcion has seeded it, so that method must run first for
    ''' the computed vacation days to be used.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                ' A nonzero Cap3 also sends the calculation to the captured routine, even when
                ' Capturado is false.
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo for the settlement. Its exempt part is capped at 30 days of the chosen base, less
    ''' what EX30 has already exempted this year. A captured 30 is an amount (Cap1, else Cap2).
    ''' Otherwise the days are prorated from the start of the exit year net of absences or, for key
    ''' F09, taken from the seniority table.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            'AGUINALDO
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    If .Item("30").Capturado = True Then
                        If .Item("30").Cap1 <> 0 Then
                            ' A captured Cap1 is taken as an amount, not as days.
                            .Item("30").Total = .Item("30").Cap1
                        Else
                            If .Item("30").Cap2 <> 0 Then
                                .Item("30").Total = .Item("30").Cap2
                            Else
                                .Item("30").Total = 0
                            End If
                        End If
                    Else
                        If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                            ' The year comes from FechaBaja. The "01/01/" text reads the same
                            ' under day-first and month-first cultures.
                            Dim xFechaInicial As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString
                            ' The count starts at January 1 of the exit year, or at the hire date
                            ' when the worker joined later that year.
                            If mFINIQUITO.FechaIngreso >= xFechaInicial Then
                                xFechaInicial = mFINIQUITO.FechaIngreso
                            End If
                            Dim Filtro As String
                            ' xfaltas stays 0 when the worker has no absence table.
                            Dim mDiasTrabajados, xfaltas, xAguinaldoDias As Integer
                            Dim xFactor, xAguinaldoFactorPago As Double
                            Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                            If dtAusentismos IsNot Nothing Then
                                ' Dates are written as MM/dd/yyyy between # marks, the form
                                ' DataTable expressions read as dates. Only absence types F, P, X
                                ' and S reduce the days.
                                Filtro = "(fecha_ausentismo>=#" & Format(xFechaInicial, "MM/dd/yyyy") & "#)" _
                                        & " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" _
                                        & " AND (tipo_ausentismo IN ('F','P','X','S'))"
                                xfaltas = dtAusentismos.Select(Filtro).Length
                            End If
                            ' Days are inclusive of both ends, minus absences. January 1 to July 1
                            ' of a non-leap year is 182 days, and 2 absences leave 180.
                            mDiasTrabajados = (DateDiff(DateInterval.Day, xFechaInicial, mFINIQUITO.FechaBaja)) + 1

                            mDiasTrabajados -= xfaltas
                            ' With PrestacionAguinaldo 15 the factor is 15/365, so 180 days earn
                            ' about 7.40 days; at SueldoDiario 400 the total is about 2958.90.
                            ' Cap3 keeps the days counted and Cap1 the days earned.
                            xFactor = mTRABAJADOR.PrestacionAguinaldo / 365
                            xAguinaldoDias = mDiasTrabajados
                            xAguinaldoFactorPago = xFactor * xAguinaldoDias * mTRABAJADOR.SueldoDiario
                            .Item("30").Cap3 = mDiasTrabajados
                            .Item("30").Cap1 = xFactor * xAguinaldoDias
                            .Item("30").Total = xAguinaldoFactorPago

                        Else
                            If mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                                ' For F09 the years are the inclusive days over 365 by integer
                                ' division, at least 1. The AGUINALDO_DIF days of the first
                                ' matching row then set the total, and a DBNull gives 0 days.
                                Dim xAntiguedadDias As Integer = (DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja)) + 1
                                xAntiguedadDias = xAntiguedadDias \ 365
                                xAntiguedadDias = Convert.ToInt32(Decimal.Truncate(xAntiguedadDias))
                                xAntiguedadDias = IIf(xAntiguedadDias <= 0, 1, xAntiguedadDias)
                                Dim xAguinaldoDias As Integer = 0
                                Dim dtFactoresDiferentes = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", xAntiguedadDias)
                                If dtFactoresDiferentes IsNot Nothing Then
                                    Dim mFilaFactores As DataRow = dtFactoresDiferentes.Rows(0)
                                    xAguinaldoDias = IIf(IsDBNull(mFilaFactores.Item("AGUINALDO_DIF")) = False, _
                                                          mFilaFactores.Item("AGUINALDO_DIF"), 0)
                                End If

                                .Item("30").Cap1 = xAguinaldoDias
                                .Item("30").Total = xAguinaldoDias * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                    Dim NoPagaImp As Double
                    ' The exempt cap is 30 days of UMA_Diario or SalarioMinimoDf, reduced by the
                    ' annual EX30 accumulator and floored at 0. With base 100 the cap is 3000.
                    ' After 1000 has already been exempted it is 2000, so a total of 2958.90
                    ' splits into 2000 exempt and 958.90 taxable.
                    NoPagaImp = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                    NoPagaImp -= mANUALES.Item("EX30").AcumuladoAnual
                    NoPagaImp = IIf(NoPagaImp < 0, 0, NoPagaImp)
                    If .Item("30").Total > NoPagaImp And NoPagaImp > 0 Then
                        .Item("EX30").Total = NoPagaImp
                        .Item("30").Exento = NoPagaImp
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total <= NoPagaImp And NoPagaImp > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf NoPagaImp = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity (concept 32). Captured input is used unless the key is F05: Cap1 as days times the
    ''' daily wage, else Cap2 or Cap3 as amounts. Without usable capture, the amount comes from the
    ''' settlement record in priority order: AntiguedadMonto, IndemnizacionMeses at 30 days a month,
    ''' IndeminizacionDias, then AntiguedadDias. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            With (mCONCEPTOS.Item("32"))
                ' A captured 32 on key F05 falls to the else branch, so for F05 Cap3 acts as the
                ' daily rate even when the concept is captured.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' When none of the four settlement values is nonzero, Cap1 and Total keep
                        ' whatever they held. A fixed amount is turned back into days: 36000 at
                        ' SueldoDiario 400 gives a Cap1 of 90.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months convert at 30 days each: 3 months give 90 days and, at 400 a
                            ' day, 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' For F05, Cap3 replaces SueldoDiario as the daily rate. An
                            ' AntiguedadMonto of 36000 with Cap3 400 gives a Cap1 of 90, and 90
                            ' IndeminizacionDias give 36000.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity by years of service (concept 32A). Years come from captured Cap1 or from
    ''' AntiguedadDias / 365. The amount is computed only for key F03 or when the worker's
    ''' Antiguedad is 15 or more; otherwise a captured Cap2 stands as the total. The whole result is
    ''' taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            'INDEMNIZACION XXDIAS_AÑO
            With (mCONCEPTOS.Item("32A"))
                Dim Xanio As Double
                If .Capturado = True Then
                    Xanio = .Cap1
                    .Total = .Cap2
                Else
                    Xanio = mFINIQUITO.AntiguedadDias
                    Xanio = Xanio / 365
                    ' Years with a fractional part of 0.49 or more round up to the next whole
                    ' year; below that, the exact fraction is kept. 2010 days give 5.507, which
                    ' becomes 6; 2000 days give 5.479, which is kept as is.
                    If Xanio - Decimal.Truncate(Xanio) >= 0.49 Then
                        Xanio = Decimal.Truncate(Xanio) + 1
                    Else
                        Xanio = mFINIQUITO.AntiguedadDias / 365
                    End If
                End If

                ' Both tests can hold, and then the second repeats the same formula; either one
                ' overwrites a captured total. Cap1 becomes Xanio times Antiguedad times 365, and
                ' Total is that figure times the daily wage.
                If Xanio > 0 Then
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        .Cap1 = Xanio * (mTRABAJADOR.Antiguedad * 365)
                        .Total = mTRABAJADOR.SueldoDiario * .Cap1
                    End If
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        .Cap1 = Xanio * (mTRABAJADOR.Antiguedad * 365)
                        .Total = mTRABAJADOR.SueldoDiario * .Cap1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The retirement gratification is set only from a captured Cap1 amount. Otherwise Total is
    ''' left as it is, and Exento and Gravado are not touched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mCONCEPTOS)
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prima de antigüedad (concept 33). The daily wage used is capped at twice the base chosen by
    ''' AplicaUma (UMA_Diario when SI, else SalarioMinimoDf). A captured Cap1 counts days at that
    ''' capped wage, and Cap2 is an amount. Otherwise the amount is PrimaAntiguedad days per year of
    ''' seniority, computed only for key F03 or an Antiguedad of 15 or more. Exento and Gravado are
    ''' not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)
        Try
            'PRIMA DE ANTIGÜEDAD
            Dim AplicaExentoUma As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With a base of 100 the cap is 200. At SueldoDiario 400 each captured day
                    ' pays 200, so 12 days give 2400; at SueldoDiario 150 the same days give 1800.
                    If mTRABAJADOR.SueldoDiario > (AplicaExentoUma * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (AplicaExentoUma * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                End If
            Else
                Dim Antiguedad As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    ' Seniority rounds up when the fraction is 0.49 or more and is truncated
                    ' otherwise: 6.5 years count as 7 and 6.4 as 6.
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > (AplicaExentoUma * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' With the cap at 200, PrimaAntiguedad 12 and 7 years, the total is 200 x
                        ' 12 x 7 = 16800; Cap1 keeps the days per year.
                        mCONCEPTOS.Item("33").Total = (AplicaExentoUma * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
                ' When F03 also matches, this block runs again with the same result. With neither
                ' condition and no capture, Total keeps its previous value.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Truncate(Antiguedad) + 1
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > (AplicaExentoUma * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (AplicaExentoUma * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEFALCOS"

    ''' <summary>
    ''' A captured 40B takes Cap1 as its amount. Either way, the current Total is fully taxable and
    ''' added to PGR1; when uncaptured, that is whatever value 40B already held.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'PREMIO PUNTUALIDAD
            With (mCONCEPTOS)
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41A uses Cap2 as its amount when nonzero, else Cap1, and copies it into 53E. The
    ''' Total, captured or not, is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'PREMIO ASISTENCIA
            With (mCONCEPTOS)
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41C pays Cap1 days of the daily wage and writes the same amount into 40B as fully
    ''' taxable. ProcesarCalculoFiniquito runs this after p_40B_PREMIO_PUNTUALIDAD_A_FIN_, so the
    ''' 40B value written here is not the one added to PGR1 there. 41C's own total is added below.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'PREMIO ASISTENCIA
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    If .Item("41C").Capturado = True Then
                        .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                    .Item("PGR1").Total += .Item("41C").Total
                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "DESCUENTO"

    ''' <summary>
    ''' Liquidates the worker's savings fund (concept 44) as a fully exempt amount. A captured value
    ''' is the first nonzero of Cap1 to Cap3; otherwise it is the saved balance 54 plus this
    ''' period's concept 42. EX44 is assigned here and then added to by
    ''' p_44A_LiquidacionFondoAhorroEmpresa, so this method must run before that one.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'LIQUIDACION DE FONDO DE AHORRO
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' EX44 is set, not added to, so it restarts from this concept's exemption.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a saved balance 54, the previous Total and Exento are kept and
                    ' concept 42 is added to them. With a balance of 5000 and concept 42 at 200,
                    ' the total and the exempt part are both 5200.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company side of the savings fund, built like concept 44 from balance 54A plus concept 42.
    ''' Its exempt amount is added to EX44 rather than replacing it, so EX44 ends as the sum of both
    ''' liquidations.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'LIQUIDACION DE FONDO DE AHORRO
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Food vouchers for the settlement. The voucher count is days of pay plus seventh days and
    ''' pending days, and the exempt limit is one day of the chosen base per voucher. The amount and
    ''' its exempt and taxable split are mirrored into concept 49, while concept 45 keeps only the
    ''' Total.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'VALES DE DESPENSA
        Try
            With (mPERIODO)
                With (mTRABAJADOR)
                    With (mCONCEPTOS)
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        Dim NumeroVales As Integer
                        ' DNOM is used whenever it is nonzero, and DVIG only when DNOM is zero;
                        ' with both zero the count starts at 0. The totals are Doubles, so a
                        ' fractional day count is rounded when stored in the Integer.
                        If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                            NumeroVales = .Item("DVIG").Total
                        ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                            NumeroVales = .Item("DNOM").Total

                        ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                            NumeroVales = .Item("DNOM").Total
                        End If
                        ' 15 days plus 2 seventh days and 1 pending day give 18 vouchers.
                        NumeroVales = NumeroVales + .Item("SEPD").Total + .Item("DPEND").Total


                        ' Multiplying by 30 and dividing by 30 leaves one base day per voucher:
                        ' with base 100 and 18 vouchers, the limit is 1800.
                        Dim NoPagaImp As Double = IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        NoPagaImp = NoPagaImp / 30 * NumeroVales
                        Dim Valor As Double = 0
                        .Item("45").Total = 0
                        ' A captured Cap1 is taken as the amount and is fully exempt in concept
                        ' 49, with no limit applied.
                        If .Item("45").Capturado = True Then
                            Valor = .Item("45").Cap1
                            .Item("45").Total = Valor
                            .Item("49").Total = .Item("45").Total

                            .Item("EX49").Total = Valor
                            .Item("49").Exento = Valor
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        Else
                            Dim tDespensa As Double
                            ' Worker types starting with S use ValesDespensaSp, and others use
                            ' ValesDespensaCp, as the fraction of the daily wage per voucher. At
                            ' 400 a day, 18 vouchers and a fraction of 0.1, the value is 720,
                            ' below the 1800 limit and so all exempt.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                tDespensa = gPARAMS02.ValesDespensaSp
                            Else
                                tDespensa = gPARAMS02.ValesDespensaCp
                            End If
                            Valor = mTRABAJADOR.SueldoDiario * NumeroVales * tDespensa
                            .Item("45").Total = Valor
                            Dim NoPagaImss As Double = IIf(.Item("45").Total <= NoPagaImp, .Item("45").Total, NoPagaImp)
                            .Item("49").Total = .Item("45").Total

                            .Item("EX49").Total = NoPagaImss
                            .Item("49").Exento = NoPagaImss
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Voucher complement (concept 45A). It is reset to 0 and set only when captured: Cap2 is a
    ''' ready amount, otherwise Cap1 is a monthly amount. The monthly amount is prorated by the days
    ''' counted in this run and capped at 30 days of the chosen base. The result is fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'COMPLEMENTO VALES
        Try
            With (mTRABAJADOR)
                With (mANUALES)
                    With (mPERIODO)
                        With (mCONCEPTOS)
                            .Item("45A").Total = 0
                            mTRABAJADOR.LoadKardexBasico()
                            Dim DiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            ' Days counted are worked, vacation, seventh and pending days, minus
                            ' absences, plus DIASO days.
                            Dim CTD As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                            CTD -= .Item("DAUS").Total
                            CTD += .Item("DIASO").Total
                            Dim CTA As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                            CTA -= mANUALES.Item("DAUS").AcumuladoMensual
                            CTA += mANUALES.Item("DIASO").AcumuladoMensual
                            Dim NoPagaImp As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                            ' The cap is rounded to whole units: a base of 100.81 gives 3024.3,
                            ' rounded to 3024.
                            NoPagaImp = Math.Round(NoPagaImp, 0)
                            If .Item("45A").Capturado = True Then
                                If .Item("45A").Cap2 <> 0 Then
                                    .Item("45A").Total = .Item("45A").Cap2
                                Else
                                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                        ' Category C prorates over 30 days; other categories use
                                        ' the calendar days of the month in which the period
                                        ' starts. Cap1 1000 with 15 days gives 500 over 30 days,
                                        ' about 535.71 in a 28-day February and about 483.87 in a
                                        ' 31-day month.
                                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * CTD
                                    Else
                                        .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * CTD
                                    End If
                                    If .Item("45A").Total > NoPagaImp Then
                                        .Item("45A").Total = NoPagaImp
                                    End If
                                End If
                            End If
                            .Item("PGR1").Total += .Item("45A").Total
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings bank liquidation (49Y): when captured, the first nonzero of Cap1 to Cap3; otherwise
    ''' the saved balance 64. With neither, Total is left as it was. No exempt or taxable split is
    ''' set.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'LIQUIDACION DE CAJA DE AHORRO
        Try
            With (mCONCEPTOS)
                If .Item("49Y").Capturado = True Then
                    If .Item("49Y").Cap1 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap1
                    ElseIf .Item("49Y").Cap2 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap2
                    ElseIf .Item("49Y").Cap3 <> 0 Then
                        .Item("49Y").Total = .Item("49Y").Cap3
                    Else
                        .Item("49Y").Total = 0
                    End If
                Else
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Item("49Y").Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest on the savings bank (49Z) is set only from captured values: the first nonzero of
    ''' Cap1 to Cap3, or 0.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'LIQUIDACION DE INTERESES
        Try
            With (mCONCEPTOS)
                If .Item("49Z").Capturado = True Then
                    If .Item("49Z").Cap1 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap1
                    ElseIf .Item("49Z").Cap2 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap2
                    ElseIf .Item("49Z").Cap3 <> 0 Then
                        .Item("49Z").Total = .Item("49Z").Cap3
                    Else
                        .Item("49Z").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Income tax for the settlement is computed entirely by
    ''' MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. The method is Overridable so a subclass can
    ''' replace it, and AplicaPagoSubs arrives from the settlement record.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 mirrors the food voucher amount in concept 45, so it depends on
    ''' p_45_ValesDespensa_FIN having run. A negative 45 gives 0, and a captured Cap1 replaces the
    ''' mirror.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                            )
        'VALES DE DESPENSA
        Try
            With (mCONCEPTOS)
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund refund: when captured, the first nonzero Cap. Otherwise, both saved balances
    ''' plus twice this period's concept 42, less what 54B has accumulated this year. Balances of
    ''' 5000 and 5000, concept 42 at 200 and 1000 already refunded give 9400.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'DEVOLUCION DEL FONDO DE AHORROS
        Try
            Dim Fodos As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS
                With mCONCEPTOS.Item("54B")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - Fodos
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues (58). The total starts at 0 and then takes either a captured Cap1 or, when DVIG
    ''' is nonzero, the company rules below.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mTRABAJADOR)
                With (mANUALES)
                    With (mCONCEPTOS)
                        .Item("58").Total = 0
                        If .Item("58").Capturado = True Then
                            .Item("58").Total = .Item("58").Cap1
                        Else
                            If .Item("DVIG").Total <> 0 Then
                                ' VB gives And precedence over Or, so this condition has two
                                ' parts. The first is category S with a nonzero CuotaSindicalMonto
                                ' and a company other than 001, 002, 003, 004, 006, 012 and 009.
                                ' The second is company 005 with a branch other than 005, and it
                                ' alone applies the fixed amount whatever the category or amount.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" _
                                And gPARAMS02.CuotaSindicalMonto <> 0 _
                                And (mTRABAJADOR.ClaveCompania.Trim <> "001" _
                                     And mTRABAJADOR.ClaveCompania.Trim <> "002" _
                                     And mTRABAJADOR.ClaveCompania.Trim <> "003" _
                                     And mTRABAJADOR.ClaveCompania.Trim <> "004" _
                                     And mTRABAJADOR.ClaveCompania.Trim <> "006" _
                                     And mTRABAJADOR.ClaveCompania.Trim <> "012" _
                                     And mTRABAJADOR.ClaveCompania.Trim <> "009") _
                                     Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                Else
                                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                            ' Company 003 pays 3% of the daily wage per day of
                                            ' pay: 400 a day over 15 days gives 180.
                                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                                        End If
                                        If mTRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                                            ' Company 009, when it has days of pay, charges twice
                                            ' the fixed amount less what 58A has accumulated this
                                            ' month. That accumulator is read before
                                            ' d_58A_SEGURO_VIDA_CROC_FIN_ runs in this sequence.
                                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - _
                                                mANUALES.Item("58A").AcumuladoMensual
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies 009 and 012, category S and at least one day of pay, this tops the month's 58A
    ''' deductions up to 69: with 40 already taken, the total is 29. At or above 69, and in all
    ''' other cases, Total keeps its previous value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                With (mANUALES)
                    With (mTRABAJADOR)
                        If (.ClaveCompania.Trim() = "009" Or .ClaveCompania.Trim() = "012") _
                        AndAlso (.CategoriaFactor.Trim() = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then

                            If mCONCEPTOS.Item("58A").Capturado = True Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            Else
                                If mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                    mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same top-up as 58A, applied to concept 58B with a monthly ceiling of 5: with 2 already
    ''' taken, the total is 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                With (mANUALES)
                    With (mTRABAJADOR)
                        If (.ClaveCompania.Trim() = "009" Or .ClaveCompania.Trim() = "012") _
                        AndAlso (.CategoriaFactor.Trim() = "S" And mCONCEPTOS.Item("DNOM").Total >= 1) Then
                            If mCONCEPTOS.Item("58B").Capturado = True Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                            Else
                                If mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Housing insurance (66) is charged only when deduction 56 has a total in this run; otherwise
    ''' it is 0. ProcesarCalculoFiniquito also calls it only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'SEGURO DE VIVIENDA
        Try
            With (mANUALES)
                With (mCONCEPTOS)
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado = True Then
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' When no Cap is nonzero, this assigns Cap1, which is 0 at this
                                ' point.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Uncaptured, it tops the bimonthly accumulator up to
                            ' PolizaSeguroInfonavit. A policy of 30 with 15 already charged gives
                            ' 15; once the policy amount is reached, it gives 0.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                .Item("66").Total = 0
                            End If
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 is set only from a captured Cap1; otherwise its Total is untouched.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO ESPECIAL
        Try
            With (mCONCEPTOS)
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTOS CALCULADOS"

    ''' <summary>
    ''' Counts incapacity days (type I) for the period. The window is the cut dates when
    ''' TipoCorteIncapacidades is A and the period dates otherwise. It starts at the worker's last
    ''' movement when that date falls inside it. Each matching absence row counts as one day.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    With (mPERIODO)
                        Dim mFechaInicial, mFechaFinal As Date
                        Dim RowssAUSE As DataTable
                        Dim Filtro As String
                        Dim Valor As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' Only a last movement inside the window moves its start; one before
                            ' the window leaves the start as it is.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            RowssAUSE = mTRABAJADOR.GetAusentismos()
                            If RowssAUSE IsNot Nothing Then
                                Filtro = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#)" _
                                         & " AND (fecha_ausentismo<=#" & Format(mFechaFinal, "MM/dd/yyyy") & "#)" _
                                         & " AND (tipo_ausentismo IN ('I'))"
                                Valor = RowssAUSE.Select(Filtro).Length()
                            End If
                            mCONCEPTOS.Item("DINCAP").Total = Valor
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences (DIASF). A captured Cap1 wins. Otherwise the count is taken only
    ''' when PagoVigencia is NO, and in other cases Total is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    With (mPERIODO)
                        Dim mFechaInicial, mFechaFinal As Date
                        Dim Filtro As String
                        Dim Valor As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial
                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The count is the number of gdtFALTAS rows whose cve146 equals
                                ' the trimmed worker key, capped at 6 for ClaveTipoNomina 1. Cap1
                                ' and Total both receive it.
                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"
                                Valor = gdtFALTAS.Select(Filtro).Length()
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Valor > 6 Then
                                    Valor = 6
                                End If
                                mCONCEPTOS.Item("DIASF").Cap1 = Valor
                                mCONCEPTOS.Item("DIASF").Total = Valor
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked for the settlement. A captured or nonzero Cap1 is used; otherwise DiasTrabajados
    ''' minus vacation days (DVAC). With PagoConfianza, a worker type other than SA and a month-end
    ''' period of 15 or more days, more than 15 worked days are capped at 15 before DVAC is taken
    ''' off. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        If gPARAMS02.PagoConfianza = True Then
                            If (mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin = True) Then
                                If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                    ' A 16-day period with 18 worked days and 3 vacation days
                                    ' gives 12; without the cap it would give 15.
                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    End If
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates and
    ''' stores the count in DAUS. It then subtracts the count from DVIG, flooring DVIG at 0. Because
    ''' it subtracts from DVIG on every call, running it twice in one run takes the absences off
    ''' twice.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    With (mPERIODO)
                        Dim RowssAUSE As DataTable
                        Dim Filtro As String
                        Dim mMes, mAno As Integer
                        mMes = CType(.FechaCorteFinal.Month.ToString, Integer) - 1
                        mAno = CType(.FechaCorteFinal.Year.ToString, Integer)
                        If mMes <= 0 Then
                            mMes = 12
                            mAno = mAno - 1
                        End If
                        Dim mFechaInicial As Date = CDate("23/" & mMes & "/" & mAno)
                        Dim mFechaFinal As Date = CDate("22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString)
                        RowssAUSE = mTRABAJADOR.GetAusentismos
                        Dim Valor As Integer = 0
                        If RowssAUSE IsNot Nothing Then
                            Filtro = "(fecha_ausentismo>=#" & Format(.FechaCorteInicial, "MM/dd/yyyy") & "#)" _
                             & " AND (fecha_ausentismo<=#" & Format(.FechaCorteFinal, "MM/dd/yyyy") & "#)" _
                             & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                            Valor = RowssAUSE.Select(Filtro).Length
                        End If
                        mCONCEPTOS.Item("DAUS").Total = 0
                        mCONCEPTOS.Item("DAUS").Total = Valor
                        mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                        If mCONCEPTOS.Item("DVIG").Total < 0 Then
                            mCONCEPTOS.Item("DVIG").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to whole units and moves the difference into REDO, which is added to
    ''' deductions so that PERC - DEDU equals the rounded TOTA. PERC 10000.40 and DEDU 1500 give
    ''' TOTA 8500, REDO 0.40 and DEDU 1500.40. A net of 8500.60 gives 8501 and a REDO of -0.40.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'TOTAL DE NOMINA EN EFECTIVO
        Try
            With (mCONCEPTOS)
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round with no mode rounds halves to even, so a net of 8500.50 becomes 8500
                ' and one of 8501.50 becomes 8502.
                Dim GETTOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim RduTOTA As Double = .Item("TOTA").Total - GETTOTA
                RduTOTA = Math.Round(RduTOTA, 2)
                .Item("REDO").Total = RduTOTA
                .Item("TOTA").Total = GETTOTA
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exemptions for the indemnity concepts are computed by MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_
    ''' from the concepts as they stand when it is called.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Runs the full settlement calculation for one worker in a fixed order: day counters,
    ''' percepciones, perception totals, deductions and tax, provisions, and finally the perception
    ''' and deduction totals again. Later steps read totals written by earlier ones (DVAC, 21, 45,
    ''' 56, PGR1), so moving a call can change results. The methods of this class catch their own
    ''' exceptions and let the sequence go on; an exception that reaches this Try stops every step
    ''' after it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh day is counted only for SEMANAL periods whose TipoNomina is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A_VacacionesProporcion comes before p_20B and p_21 because it seeds concept 21
            ' and DVAC.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Aguinaldo reads the annual EX30 accumulator from mANUALES to cap its exemption.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Indemnity exemptions are computed after 32, 32A, 32B and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45_ValesDespensa_FIN uses DVIG, DNOM, SEPD and DPEND from the counters above, and
            ' d_53_VALES_DESPENSA_FIN later mirrors its total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception, exempt and PGR1 totals are built here, before the deductions and the tax
            ' step that follow.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The tax step takes its subsidy flag from the settlement's AplicaPagoSubs.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' d_53 mirrors concept 45 as computed earlier in this run.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The Infonavit credit and, further down, the housing insurance are charged only when
            ' DVIG is positive; d_66 also needs a nonzero 56 to charge anything.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' For company 009, d_58 subtracts the monthly 58A accumulator, not the 58A that the
            ' next call computes.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC and DEDU are built again at the end, after all deductions and provisions are in
            ' place.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
