' Computes a severance settlement payroll for one worker by running per-concept formulas that read
' and write one shared collection of concepts keyed by short codes. Each concept holds captured
' inputs (Capturado, Cap1 to Cap3) and results (Total, Exento, Gravado). ProcesarCalculoFiniquito
' fixes the order: day counters first, then earnings that add their taxable parts into PGR1, then
' totals, deductions, tax and provisions. Several routines rely on values left by earlier ones,
' such as EX10 for later overtime ceilings, 20A filling 21 before the vacation premium, and 45
' feeding 53. Every routine works by side effect, returns nothing, and shows exceptions in a
' message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT.CALCULO.FACTORES
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS


Partial Public Class CLS_CRYSTAL_VTA_fin
    Inherits CLS_CRYSTAL_VTA

    Dim OPERACION As String

    ''' <summary>
    ''' Prices double overtime (10), triple overtime (11) and concepts 17 and 18 from the worker's
    ''' daily wage, and splits each into exempt and taxable parts. One exempt ceiling is shared
    ''' across 10, 17 and 18: 17 may only use what EX10 left, and 18 only what EX10 plus EX17 left,
    ''' so the three blocks must stay in this order. Taxable parts are added into PGR1, except in
    ''' the minimum-wage case, where everything is exempt.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim miTRABAJADOR As CLS_TRABAJADOR
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            miTRABAJADOR = mTRABAJADOR
            ' 10, 11 and EX10 are zeroed first so a repeated run does not reuse old totals, and so
            ' EX10 reads as 0 in the 17 and 18 tests when 10 is not captured.
            CONCEPTOS("10").Total = 0
            CONCEPTOS("11").Total = 0
            CONCEPTOS("EX10").Total = 0
            Dim Horas As Integer
            Dim TopeExento As Double
            ' Horas picks the ceiling multiplier from 10's captured count: under 9 gives 1, 9 or
            ' more gives 2. It is taken before the Capturado check and reused unchanged for 17 and
            ' 18.
            Horas = IIf(CONCEPTOS("10").Cap1 < 9, 1, 2)
            If CONCEPTOS("10").Capturado Then
                ' Cap1 alone means hours priced at twice the hourly rate (daily wage / 8), and
                ' Cap2 alone is a ready amount; if both or neither are set, Total stays at the
                ' zero written above. Example: wage 400 and Cap1 4 give 400 / 8 * 2 * 4 = 400.
                If CONCEPTOS("10").Cap1 <> 0 And CONCEPTOS("10").Cap2 = 0 Then CONCEPTOS("10").Total = (miTRABAJADOR.SueldoDiario / 8) * 2 * CONCEPTOS("10").Cap1
                If CONCEPTOS("10").Cap1 = 0 And CONCEPTOS("10").Cap2 <> 0 Then CONCEPTOS("10").Total = CONCEPTOS("10").Cap2
                ' Ceiling is 5 times the daily UMA or minimum wage, times Horas. With minimum wage
                ' 250 and Horas 1 it is 1250; with Horas 2 it is 2500.
                TopeExento = IIf(CONCEPTOS("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Horas
                ' A worker whose daily wage is at or below the minimum wage gets the whole amount
                ' exempt and nothing taxable. Nothing is then added to PGR1.
                If miTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("EX10").Total = CONCEPTOS("10").Total
                    CONCEPTOS("10").Exento = CONCEPTOS("10").Total
                    CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                Else
                    ' Otherwise half the amount is exempt while that half fits under the ceiling.
                    ' Example: Total 400, half 200, ceiling 1250, so 200 is exempt and the other
                    ' 200 goes to PGR1 and Gravado.
                    If (CONCEPTOS("10").Total / 2) <= TopeExento Then
                        CONCEPTOS("EX10").Total = CONCEPTOS("10").Total / 2
                        CONCEPTOS("PGR1").Total += CONCEPTOS("10").Total / 2
                        CONCEPTOS("10").Exento = CONCEPTOS("10").Total / 2
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    Else
                        ' Half exceeds the ceiling, so the exempt part is clipped to the ceiling
                        ' and all the rest becomes taxable. Example: Total 3000 and ceiling 1250
                        ' give 1250 exempt and 1750 added to PGR1.
                        CONCEPTOS("EX10").Total = TopeExento
                        CONCEPTOS("PGR1").Total += CONCEPTOS("10").Total - TopeExento
                        CONCEPTOS("10").Exento = TopeExento
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    End If
                End If
            End If

            If CONCEPTOS("11").Capturado Then
                ' Triple time is priced at three times the hourly rate and is wholly taxable; it
                ' has no ready-amount path, so only Cap1 counts. Example: wage 400 and 2 hours
                ' give 400 / 8 * 3 * 2 = 300, all into PGR1.
                CONCEPTOS("11").Total = (miTRABAJADOR.SueldoDiario / 8) * 3 * CONCEPTOS("11").Cap1
                CONCEPTOS("PGR1").Total += CONCEPTOS("11").Total
                CONCEPTOS("11").Exento = 0
                CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento
            End If

            ' Sábados 17
            If CONCEPTOS("17").Capturado Then
                ' 17 is priced in whole days at twice the daily wage rather than in hours, or
                ' taken from Cap2 as a ready amount; with both or neither set, 17 keeps its prior
                ' Total.
                If CONCEPTOS("17").Cap1 <> 0 And CONCEPTOS("17").Cap2 = 0 Then CONCEPTOS("17").Total = miTRABAJADOR.SueldoDiario * 2 * CONCEPTOS("17").Cap1
                If CONCEPTOS("17").Cap1 = 0 And CONCEPTOS("17").Cap2 <> 0 Then CONCEPTOS("17").Total = CONCEPTOS("17").Cap2
                ' Same ceiling formula as for 10, and Horas still comes from 10's Cap1, not from
                ' 17.
                TopeExento = IIf(CONCEPTOS("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Horas
                If miTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("EX17").Total = CONCEPTOS("17").Total
                    CONCEPTOS("17").Exento = CONCEPTOS("17").Total
                    CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                Else
                    ' The test adds what 10 already took, so 10 and 17 share one ceiling. Example:
                    ' ceiling 1250, EX10 200, 17 Total 800: 400 + 200 = 600 fits, so 400 is exempt
                    ' and 400 taxable.
                    If CONCEPTOS("17").Total / 2 + CONCEPTOS("EX10").Total <= TopeExento Then
                        CONCEPTOS("EX17").Total = CONCEPTOS("17").Total / 2
                        CONCEPTOS("PGR1").Total += CONCEPTOS("17").Total / 2
                        CONCEPTOS("17").Exento = CONCEPTOS("17").Total / 2
                        CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    Else
                        ' Only the ceiling left after EX10 is exempt. Example: ceiling 1250, EX10
                        ' 1000, 17 Total 800: 400 + 1000 exceeds it, so 250 is exempt and 550 goes
                        ' to PGR1 and Gravado.
                        CONCEPTOS("EX17").Total = TopeExento - CONCEPTOS("EX10").Total
                        CONCEPTOS("PGR1").Total += CONCEPTOS("17").Total - CONCEPTOS("EX17").Total
                        CONCEPTOS("17").Exento = TopeExento - CONCEPTOS("EX10").Total
                        CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    End If
                End If
            End If

            ' Domingos 18
            If CONCEPTOS("18").Capturado Then
                ' 18 mirrors 17: whole days at twice the daily wage, or Cap2 as a ready amount.
                If CONCEPTOS("18").Cap1 <> 0 And CONCEPTOS("18").Cap2 = 0 Then CONCEPTOS("18").Total = miTRABAJADOR.SueldoDiario * 2 * CONCEPTOS("18").Cap1
                If CONCEPTOS("18").Cap1 = 0 And CONCEPTOS("18").Cap2 <> 0 Then CONCEPTOS("18").Total = CONCEPTOS("18").Cap2
                TopeExento = IIf(CONCEPTOS("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * Horas
                If miTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("EX18").Total = CONCEPTOS("18").Total
                    CONCEPTOS("18").Exento = CONCEPTOS("18").Total
                    CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                Else
                    ' The shared ceiling now carries both EX10 and EX17, so 18 can only claim what
                    ' those two left. Example: ceiling 1250, EX10 200, EX17 400, 18 Total 1000:
                    ' 500 + 600 = 1100 fits, so 500 is exempt.
                    If CONCEPTOS("18").Total / 2 + CONCEPTOS("EX10").Total + CONCEPTOS("EX17").Total <= TopeExento Then
                        CONCEPTOS("EX18").Total = CONCEPTOS("18").Total / 2
                        CONCEPTOS("PGR1").Total += CONCEPTOS("18").Total / 2
                        CONCEPTOS("18").Exento = CONCEPTOS("18").Total / 2
                        CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                    Else
                        ' Exempt part is the ceiling minus EX10 and EX17, and the rest of 18's
                        ' Total is taxable. Example: ceiling 1250, EX10 600, EX17 400, 18 Total
                        ' 1000: 250 exempt, 750 taxable.
                        CONCEPTOS("EX18").Total = TopeExento - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total
                        CONCEPTOS("PGR1").Total += CONCEPTOS("18").Total - CONCEPTOS("EX18").Total
                        CONCEPTOS("18").Exento = TopeExento - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total
                        CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                    End If
                End If
            End If
            ' Términamos las formulas
        Catch ex As Exception
            ' Any failure in the block lands here; concepts keep whatever was written before the
            ' failing step.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium (19) as days times daily wage times the PrimaDominical
    ''' parameter, with an exemption of one daily UMA or minimum wage per day counted. A Cap2 day
    ''' count is used as given; a Cap1 count first passes the worker exclusions. Only the part above
    ''' the exemption is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Runs when either count is set or the concept is captured; Capturado alone with both
            ' counts at 0 reaches neither branch and leaves 19 untouched.
            If CONCEPTOS("19").Cap1 <> 0 Or CONCEPTOS("19").Cap2 <> 0 Or CONCEPTOS("19").Capturado = True Then
                Dim TopeExento As Double
                ' Cap2 takes priority over Cap1 and bypasses the worker-type, department, job and
                ' rest-day exclusions below.
                If CONCEPTOS("19").Cap2 <> 0 Then
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * miTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    TopeExento = IIf(CONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The exemption scales with the day count. Example with PrimaDominical taken
                    ' as 0.25: Cap2 2 at wage 400 gives 200; the limit with minimum wage 250 is
                    ' 500, so all 200 is exempt.
                    If CONCEPTOS("19").Total > TopeExento * CONCEPTOS("19").Cap2 Then
                        ' Above the limit the exempt part is the limit and the excess goes to
                        ' PGR1. Example: Total 900 against 500 gives 500 exempt and 400 taxable.
                        CONCEPTOS("EX19").Total = TopeExento * CONCEPTOS("19").Cap2
                        CONCEPTOS("PGR1").Total += CONCEPTOS("19").Total - TopeExento * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Exento = TopeExento * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                ElseIf CONCEPTOS("19").Cap1 <> 0 Then
                    ' The exclusion lists are parameter strings searched with InStr, so a worker
                    ' matches when the trimmed code appears anywhere inside the list as a
                    ' substring. A match clears Capturado and jumps past the calculation, leaving
                    ' 19's totals as they were.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, miTRABAJADOR.TipoTrabajador.Trim) <> 0 Then CONCEPTOS("19").Capturado = False : GoTo LINEA
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, miTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then CONCEPTOS("19").Capturado = False : GoTo LINEA
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, miTRABAJADOR.ClavePuesto.Trim) <> 0 Then CONCEPTOS("19").Capturado = False : GoTo LINEA
                    ' Workers with Sunday in either rest-day field get no premium, with the same
                    ' jump and cleared Capturado.
                    If miTRABAJADOR.Descanso1.Trim = "DOMINGO" Or miTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS("19").Capturado = False
                        GoTo LINEA
                    End If
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * miTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    TopeExento = IIf(CONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Same split as the Cap2 path, scaled by Cap1 days; the excess over the limit
                    ' goes to PGR1 and Gravado.
                    If CONCEPTOS("19").Total > TopeExento * CONCEPTOS("19").Cap1 Then
                        CONCEPTOS("EX19").Total = TopeExento * CONCEPTOS("19").Cap1
                        CONCEPTOS("PGR1").Total += CONCEPTOS("19").Total - TopeExento * CONCEPTOS("19").Cap1
                        CONCEPTOS("19").Exento = TopeExento * CONCEPTOS("19").Cap1
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                End If
LINEA:
            End If
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes proportional vacation pay (20A) and publishes its day count to DVAC and, unless 21
    ''' is already set, to 21's Cap1 with Capturado on, so the vacation premium later takes its
    ''' captured routine. Captured input is days (Cap1) or an amount (Cap2). Otherwise settlement
    ''' type F09 looks the days up in a factor table by whole years of service, and every other type
    ''' accrues days since the last anniversary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            If CONCEPTOS("20A").Capturado Then
                ' Cap1 is days times the daily wage; a zero Cap1 falls back to Cap2 as a ready
                ' amount. This path leaves 21 as it was.
                If CONCEPTOS("20A").Cap1 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * miTRABAJADOR.SueldoDiario
                Else
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap2
                End If
                ' Vacation pay here is wholly taxable, so the full Total goes to PGR1 and Gravado.
                CONCEPTOS("PGR1").Total += CONCEPTOS("20A").Total
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            Else
                If (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
TRADICIONAL:
                    ' 21 is cleared so the copy at the end of the method fills it from this
                    ' calculation.
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                    Dim Ausentismo As Double
                    ' fnUltimoAniversario receives the hire date; if the leaving date comes before
                    ' the date it returns, that date is moved back one year so the span starts at
                    ' the anniversary before leaving.
                    Dim UltimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < UltimoAniversario Then UltimoAniversario = DateAdd(DateInterval.Year, -1, UltimoAniversario)
                    Dim Dias As Integer
                    ' Inclusive day count: leaving on the anniversary itself gives 1 day.
                    Dias = DateDiff(DateInterval.Day, UltimoAniversario, mFINIQUITO.FechaBaja) + 1

                    Dim ValorDia As Double
                    Dim FactorAusentismos As Double
                    Dim PorcentajeAusentismos As Double
                    Dim TotalVacaciones As Double
                    Dim TotalPrimaVacacional As Double

                    ' Days earned per calendar day is the yearly vacation entitlement over 365.
                    ' Example: 12 days a year and 146 days since the anniversary give 12 / 365 *
                    ' 146 = 4.8 days; at wage 400 the Total is 1920.
                    ValorDia = miTRABAJADOR.PrestacionVacaciones / 365
                    FactorAusentismos = Ausentismo
                    PorcentajeAusentismos = ValorDia * Dias
                    TotalVacaciones = PorcentajeAusentismos * miTRABAJADOR.SueldoDiario
                    TotalPrimaVacacional = CONCEPTOS("20A").Total * (miTRABAJADOR.PrestacionPrimaVacacional / 100)

                    ' Cap1 keeps the earned days, not money; DVAC and 21 read it below.
                    CONCEPTOS("20A").Cap1 = PorcentajeAusentismos
                    CONCEPTOS("20A").Total = TotalVacaciones

                    ' The accrued amount is added to PGR1 here; the F09 path below sets Gravado
                    ' without adding to PGR1.
                    CONCEPTOS("PGR1").Total += TotalVacaciones
                    CONCEPTOS("20A").Exento = 0
                    CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
                Else
                    mCONCEPTOS("21").Cap1 = 0
                    mCONCEPTOS("21").Capturado = False

                    Dim Dias As Integer
                    ' Service span in days, inclusive of both ends, before it is reduced to whole
                    ' years for the lookup.
                    Dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Integer division keeps whole years only. For example, 547 days and
                    ' 548 days both give 1.
                    Dias \= 365
                    Dias = Math.Truncate(Dias)
                    ' A span under one year gives 0 and is raised to 1 here, so the
                    ' factor table is always looked up with at least one year.
                    Dias = IIf(Dias <= 0, 1, Dias)

                    Dim DiasDiferente As Double
                    Dim Vacaciones As Double

                    Dim objTableDiferente As DataTable
                    Dim objRowDiferente As DataRow
                    ' Factors come from mFINIQUITO.FactoresDiferentes for the company, the fixed
                    ' keys SAE and SA and the year count; only VACACIONES_DIF of the first row is
                    ' read.
                    objTableDiferente = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Dias)
                    ' With no table, or a null VACACIONES_DIF, the day count stays 0 and so does
                    ' 20A's Total; an empty table throws on Rows(0) and ends in the message box.
                    If objTableDiferente IsNot Nothing Then
                        objRowDiferente = objTableDiferente.Rows(0)
                        DiasDiferente = IIf(Not IsDBNull(objRowDiferente("VACACIONES_DIF")), objRowDiferente("VACACIONES_DIF"), 0)
                    End If

                    Vacaciones = DiasDiferente

                    ' Cap1 holds the looked-up days, as in the accrual path, so DVAC and 21
                    ' receive days. Example: 6 factor days at wage 400 give 2400.
                    CONCEPTOS("20A").Cap1 = Vacaciones
                    CONCEPTOS("20A").Total = Vacaciones * miTRABAJADOR.SueldoDiario
                    CONCEPTOS("20A").Exento = 0
                    CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento

                End If
            End If
            ' DVAC is written on every path; on the captured path it holds Cap1, which is 0 when
            ' the amount came from Cap2. p_45A_ComplementoVales_FIN_ counts DVAC as days.
            mCONCEPTOS("DVAC").Total = CONCEPTOS("20A").Cap1

            ' Programa: Se modifico las vacaciones proporcinales usa la 21 cap1 y 2 con una equivalencia 
            ' el capturado decimo tercero con los dias capturados
            ' Parte la captura 21 cap1
            ' Si esta capturado no hacemos nada
            If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                ' Si cap 1 es 0 o 1
                If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                    ' Reached only when 21 has Cap3 0, is not captured and has Cap1 0. On the
                    ' uncaptured paths Cap1 and Capturado were just cleared, so only a nonzero
                    ' Cap3 stops the copy. Setting Capturado makes p_21_PRIMA_VACACIONAL_FIN_
                    ' choose its captured routine.
                    mCONCEPTOS("21").Cap1 = CONCEPTOS("20A").Cap1
                    mCONCEPTOS("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ' Poceso Normal y administrativos del 01 = 

    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        ' Pays the vacation balance (20B) as days times daily wage, wholly taxable and not added
        ' to PGR1. Captured days come from Cap1; otherwise, when the settlement has PagaVac "SI",
        ' the first gdtVACACIONESSALDOS row for the worker supplies SALDO, PRESTACION and
        ' DURACION. With neither source every field ends at 0.
        Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miFINIQUITO As CLS_FINIQUITO = mFINIQUITO

            Dim ROWS() As DataRow
            Dim Dias As Integer = 0
            Dim Factor_Vac As Integer = 0
            Dim Dur_Vac_Tbl As Integer = 0

            If CONCEPTOS("20B").Capturado Then
                ' On the captured path only Cap1 is used; Factor_Vac and Dur_Vac_Tbl stay 0, so
                ' the writes after the If reset Cap2 and Cap3 to 0.
                Dias = CONCEPTOS("20B").Cap1
            Else
                ' LiquidaSi Paga Vacaciones
                ' Tenemos que traer lo información de la tabla de vacaciones
                If miFINIQUITO.PagaVac = "SI" Then
                    ' Single quotes in the key are doubled so the DataTable filter stays a valid
                    ' string literal; only the first matching row is read, and no row leaves all
                    ' three values at 0.
                    ROWS = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(miFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    If ROWS.Length > 0 Then
                        Dias = ROWS(0)("SALDO")
                        Factor_Vac = ROWS(0)("PRESTACION")
                        Dur_Vac_Tbl = ROWS(0)("DURACION")

                        CONCEPTOS("20B").Cap1 = Dias
                        CONCEPTOS("20B").Cap2 = Factor_Vac
                        CONCEPTOS("20B").Cap3 = Dur_Vac_Tbl
                    End If
                End If
            End If
            ' Written on every path, so the concept always shows the values actually used.
            CONCEPTOS("20B").Cap1 = Dias
            CONCEPTOS("20B").Cap2 = Factor_Vac
            CONCEPTOS("20B").Cap3 = Dur_Vac_Tbl
            ' Example: 6 days at wage 400 give 2400, all of it taxable.
            CONCEPTOS("20B").Total = Dias * miTRABAJADOR.SueldoDiario
            CONCEPTOS("20B").Exento = 0
            CONCEPTOS("20B").Gravado = CONCEPTOS("20B").Total
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional vacation-premium routines. Because
    ''' p_20A_VacacionesProporcion normally marks 21 captured with its day count, the captured
    ''' routine is the usual result when that method ran first; the proportional one runs only when
    ''' 21 has neither Capturado nor a nonzero Cap3.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim miPERIODO As CLS_PERIODO = mPERIODO
            Dim miConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            If CONCEPTOS("21").Capturado Or CONCEPTOS("21").Cap3 <> 0 Then
                ' SI esta capturado ocupamos el capturado
                p_21_PRIMA_VACACIONAL_CAPTURADA_(miTRABAJADOR, miPERIODO, CONCEPTOS, miConceptosAnuales)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(miTRABAJADOR, miPERIODO, CONCEPTOS, miConceptosAnuales)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus share (30) and splits it against an annual exemption of 30 daily
    ''' UMA or minimum wages, less what EX30 has already used this year. Captured values are ready
    ''' amounts; F09 settlements use factor days by whole years of service; all other types accrue
    ''' bonus days from the start of the leaving year, less absences. None of this touches PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Si esta capturado ocupamos el capturado

            If CONCEPTOS("30").Capturado Then
                ' Captured Cap1 or Cap2 is an amount, not days; Cap1 wins when both are set, and
                ' neither set gives 0.
                If CONCEPTOS("30").Cap1 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap1
                ElseIf CONCEPTOS("30").Cap2 <> 0 Then
                    CONCEPTOS("30").Total = CONCEPTOS("30").Cap2
                Else
                    CONCEPTOS("30").Total = 0
                End If
            Else
                ' Every type other than F09 takes the accrual path; the ElseIf below catches F09
                ' only.
                If (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
TRADICIONAL:
                    ' The year comes from the leaving date. A worker hired that year counts
                    ' from the hire date.
                    Dim PrimerDiaAguinaldo As Date = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                    ' 29/10/2008
                    '  Pago Proporcional 
                    If mFINIQUITO.FechaIngreso >= PrimerDiaAguinaldo Then PrimerDiaAguinaldo = mFINIQUITO.FechaIngreso

                    ' Vamos a buscar la incapacidad
                    Dim Ausentismo As Integer
                    Dim objTable As DataTable
                    Dim SQLQuery As String
                    ' Absence records come from the worker; if GetAusentismos returns Nothing, the
                    ' absence count stays 0.
                    objTable = miTRABAJADOR.GetAusentismos
                    If Not objTable Is Nothing Then
                        ' Counts rows dated from the start date through the leaving date whose
                        ' type is F, P, X or S; each row counts as one day off the accrual.
                        SQLQuery = "(fecha_ausentismo>=#" & Format(PrimerDiaAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                          "(tipo_ausentismo IN ('F','P','X','S'))"
                        Ausentismo = objTable.Select(SQLQuery).Length
                    End If

                    Dim Dias As Integer
                    Dim ValorDia As Double
                    Dim FactorAusentismos As Double
                    Dim PorcentajeAusentismos As Double
                    Dim TotalAguinaldo As Double

                    ValorDia = miTRABAJADOR.PrestacionAguinaldo / 365
                    ' Inclusive span minus absences. Example: 181 days with 6 absences gives 175;
                    ' with 15 bonus days a year, 15 / 365 * 175 is about 7.19 days, and at wage
                    ' 400 about 2876.71.
                    Dias = DateDiff(DateInterval.Day, PrimerDiaAguinaldo, mFINIQUITO.FechaBaja) + 1
                    Dias = Dias - Ausentismo
                    FactorAusentismos = Dias
                    PorcentajeAusentismos = ValorDia * Dias
                    TotalAguinaldo = PorcentajeAusentismos * miTRABAJADOR.SueldoDiario

                    ' Cap1 keeps the bonus days and Total the money.
                    CONCEPTOS("30").Cap1 = ValorDia * Dias
                    CONCEPTOS("30").Total = TotalAguinaldo
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    Dim Dias As Integer
                    ' Service span in days, inclusive, turned into years for the factor lookup.
                    Dias = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Dias is Integer, so /= divides as Double and rounds to the nearest whole
                    ' number on assignment, halves to even: 547 days gives 1 year and 548 gives 2.
                    ' The Truncate that follows then acts on a whole number.
                    Dias /= 365
                    Dias = Math.Truncate(Dias)
                    ' A span that rounds to 0 years is lifted to 1, so the lookup always asks for
                    ' at least one year.
                    Dias = IIf(Dias <= 0, 1, Dias)

                    Dim DiasDiferente As Integer
                    Dim Aguinaldo As Double

                    Dim objTableDiferente As DataTable
                    Dim objRowDiferente As DataRow
                    objTableDiferente = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Dias)
                    If objTableDiferente IsNot Nothing Then
                        objRowDiferente = objTableDiferente.Rows(0)
                        ' DiasDiferente is Integer, so a fractional AGUINALDO_DIF is rounded to
                        ' whole days; a missing table or null column leaves 0, and an empty table
                        ' throws on Rows(0).
                        DiasDiferente = IIf(Not IsDBNull(objRowDiferente("AGUINALDO_DIF")), objRowDiferente("AGUINALDO_DIF"), 0)
                    End If

                    Aguinaldo = DiasDiferente

                    CONCEPTOS("30").Cap1 = Aguinaldo
                    CONCEPTOS("30").Total = Aguinaldo * miTRABAJADOR.SueldoDiario

                End If
            End If

            Dim TopeCalcular As Double
            ' Annual ceiling of 30 daily UMA or minimum wages. Example: minimum wage 250 gives
            ' 7500; with 2000 already in EX30 for the year, 5500 remains.
            TopeCalcular = IIf(CONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            TopeCalcular -= CONCEPTOANUAL("EX30").AcumuladoAnual
            ' Floored at 0 so a year already past the ceiling gives no exemption instead of a
            ' negative one.
            TopeCalcular = IIf(TopeCalcular < 0, 0, TopeCalcular)

            ' Over the remaining ceiling, the exempt part is that ceiling. Example: 7000 against
            ' 5500 gives 5500 exempt and 1500 taxable.
            If CONCEPTOS("30").Total > TopeCalcular And TopeCalcular > 0 Then
                CONCEPTOS("EX30").Total = TopeCalcular
                CONCEPTOS("30").Exento = TopeCalcular
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            ElseIf CONCEPTOS("30").Total <= TopeCalcular And TopeCalcular > 0 Then
                ' Within the remaining ceiling the whole amount is exempt; 2876.71 against 5500 is
                ' all exempt.
                CONCEPTOS("EX30").Total = CONCEPTOS("30").Total
                CONCEPTOS("30").Exento = CONCEPTOS("30").Total
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            ElseIf TopeCalcular = 0 Then
                ' No ceiling left: the exemption is 0 and the full amount is taxable.
                CONCEPTOS("EX30").Total = 0
                CONCEPTOS("30").Exento = 0
                CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes indemnity (32). Settlement type F05 uses Cap3 as the daily rate in place of the
    ''' worker's daily wage and ignores the other captured values; other types use captured inputs
    ''' when present, or else the settlement's amounts and day counts. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("32")

            ' Si esta capturado ocupamos el capturado

            If CONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                ' Captured Cap1 is days at the daily wage; otherwise the first nonzero of Cap2 and
                ' Cap3 is a ready amount.
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
TRADICIONAL:
                ' First nonzero source wins: a fixed amount, then months at 30 days each, then
                ' indemnity days, then seniority days. Cap1 always ends as days. Example: 3 months
                ' at wage 400 give Cap1 90 and Total 36000. If all four are 0, 32 keeps its prior
                ' Total.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' Days are backed out of the fixed amount: 12000 at wage 400 gives Cap1 30.
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    CONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    CONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else
                ' Same order of sources priced at Cap3 instead of the daily wage; a captured F05
                ' also comes here. Example: 90 days at Cap3 350 give 31500.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / CONCEPTO.Cap3
                    CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    CONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * CONCEPTO.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    CONCEPTO.Total = mFINIQUITO.IndeminizacionDias * CONCEPTO.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    CONCEPTO.Total = mFINIQUITO.AntiguedadDias * CONCEPTO.Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A, wholly taxable. Years come from captured Cap1 or from the settlement's
    ''' AntiguedadDias; the amount is rewritten only for settlement type F03 or workers with
    ''' Antiguedad of 15 or more, and otherwise stays at captured Cap2 or its prior value.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            Dim Tope As Double
            Tope = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Anios As Double
            If mCONCEPTOS("32A").Capturado Then
                Anios = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                ' Years of service from days: a fraction of 0.49 or more rounds up to the next
                ' year, a smaller one is kept as a fraction. Example: 2005 days is 5.49 years and
                ' becomes 6; 1900 days stays 5.205.
                Anios = mFINIQUITO.AntiguedadDias
                Anios /= 365
                If (Anios - Math.Truncate(Anios)) >= 0.49 Then
                    Anios = Math.Truncate(Anios) + 1
                Else
                    Anios = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' Zero or negative years skip the recalculation and leave Total as set above.
            If Anios > 0 Then
                ' 31/Dec/2012
                ' Factor activo se quito anterior mente
                ' El 20 x años se suma a la indemnizacion constitucional
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 becomes Anios times Antiguedad times 365, and Total that many days at
                    ' the daily wage. Example: Anios 6, Antiguedad 0.5, wage 400 give Cap1 1095
                    ' and Total 438000.
                    mCONCEPTOS("32A").Cap1 = Anios * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
                ' Same formula for long-service workers; when both conditions hold, this writes
                ' the same result again.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = Anios * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1
                End If
            End If
            ' All of 32A is taxable; it is not added to PGR1 here.
            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 32B; otherwise its Total stays as it was, and no exempt or taxable
    ''' split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Si esta capturado ocupamos el capturado

            If CONCEPTOS("32B").Capturado Then
                CONCEPTOS("32B").Total = CONCEPTOS("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium (33) with the daily rate capped at twice the daily UMA or
    ''' minimum wage. Captured Cap1 is days and Cap2 a ready amount; without capture it is paid only
    ''' for settlement type F03 or workers with Antiguedad of 15 or more, as premium days per year
    ''' times rounded years.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        Try
            ' Pagar periodos completos

            Dim TopeMaximo As Double
            TopeMaximo = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: minimum wage 250 caps the rate at 500, so a wage of 600 is priced
                    ' at 500 and a wage of 450 at 450.
                    If mTRABAJADOR.SueldoDiario > TopeMaximo * 2 Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (TopeMaximo * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If
            Else
                Dim AnosCompletos As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    AnosCompletos = mFINIQUITO.Antiguedad
                    ' Years round up from a fraction of 0.49 and are truncated below it: 6.49
                    ' gives 7, 6.48 gives 6.
                    If (AnosCompletos - Math.Truncate(AnosCompletos)) >= 0.49 Then
                        AnosCompletos = Math.Truncate(AnosCompletos) + 1
                    Else
                        AnosCompletos = Math.Truncate(AnosCompletos)
                    End If
                    If mTRABAJADOR.SueldoDiario > TopeMaximo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Cap1 stores the premium days per year from the settlement, not the total
                        ' days. Example: rate 500, 12 days a year and 7 years give 42000.
                        mCONCEPTOS("33").Total = (TopeMaximo * 2) * mFINIQUITO.PrimaAntiguedad * AnosCompletos
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AnosCompletos
                    End If
                End If

                ' Repeats the same calculation for long-service workers; an F03 worker with 15 or
                ' more years gets the same value written twice. When neither case applies, 33
                ' keeps its prior Total.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    AnosCompletos = mFINIQUITO.Antiguedad
                    If (AnosCompletos - Math.Truncate(AnosCompletos)) >= 0.49 Then
                        AnosCompletos = Math.Truncate(AnosCompletos) + 1
                    Else
                        AnosCompletos = Math.Truncate(AnosCompletos)
                    End If
                    If mTRABAJADOR.SueldoDiario > TopeMaximo * 2 Then
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = (TopeMaximo * 2) * mFINIQUITO.PrimaAntiguedad * AnosCompletos
                    Else
                        mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * AnosCompletos
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 40B; either way its current Total is added to PGR1 and counted
    ''' wholly taxable, so a 40B amount set earlier in the run is included.
    ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_ adds to 40B later.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("40B").Capturado Then
                CONCEPTOS("40B").Total = CONCEPTOS("40B").Cap1
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("40B").Total
            CONCEPTOS("40B").Exento = 0
            CONCEPTOS("40B").Gravado = CONCEPTOS("40B").Total - CONCEPTOS("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap2 is an amount and wins over Cap1. The result is copied to 53E, and 41A's Total,
    ''' captured or not, is added to PGR1 as wholly taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("41A").Capturado Then
                If CONCEPTOS("41A").Cap2 <> 0 Then
                    CONCEPTOS("41A").Total = CONCEPTOS("41A").Cap2
                Else
                    CONCEPTOS("41A").Total = CONCEPTOS("41A").Cap1
                End If
                CONCEPTOS("53E").Total = CONCEPTOS("41A").Total
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("41A").Total
            CONCEPTOS("41A").Exento = 0
            CONCEPTOS("41A").Gravado = CONCEPTOS("41A").Total - CONCEPTOS("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds 41C to PGR1 whether or not it was captured, and when captured also folds its amount
    ''' into 40B's totals.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If CONCEPTOS("41C").Capturado Then
                ' Cap1 is days at the daily wage. The same amount is added to 40B, which
                ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ has already added to PGR1, so PGR1 keeps the
                ' earlier 40B figure.
                CONCEPTOS("41C").Total = CONCEPTOS("41C").Cap1 * miTRABAJADOR.SueldoDiario
                CONCEPTOS("40B").Total = CONCEPTOS("40B").Total + CONCEPTOS("41C").Total
                CONCEPTOS("40B").Exento = 0
                CONCEPTOS("40B").Gravado = CONCEPTOS("40B").Total - CONCEPTOS("40B").Exento
            End If

            ' Counted in PGR1 here through 41C itself, since the share folded into 40B arrives
            ' after 40B's own addition.
            CONCEPTOS("PGR1").Total += CONCEPTOS("41C").Total
            CONCEPTOS("41C").Exento = 0
            CONCEPTOS("41C").Gravado = CONCEPTOS("41C").Total - CONCEPTOS("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worker's savings-fund payout (44), all of it exempt, and sets EX44 from it.
    ''' Captured: first nonzero Cap value. Otherwise: balance 54 plus this run's 42 amount.
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds to EX44, so this method has to run before it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
                CONCEPTO.Exento = CONCEPTO.Total
                ' Assignment, not addition: EX44 restarts from this concept.
                mCONCEPTOS("EX44").Total = CONCEPTO.Exento
            Else
                ' With no 54 balance, Total and Exento keep their prior values and 42 is added on
                ' top of them.
                If Not mSALDOS("54") Is Nothing Then
                    CONCEPTO.Total = mSALDOS("54").Saldo
                    CONCEPTO.Exento = mSALDOS("54").Saldo
                End If
                ' Le sumamos las indemnizaciones
                CONCEPTO.Total += mCONCEPTOS("42").Total
                CONCEPTO.Exento += mCONCEPTOS("42").Total
                mCONCEPTOS("EX44").Total = CONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            ' Employer counterpart of 44, computed the same way from balance 54A, with its exempt
            ' part added to EX44.
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")

            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
                CONCEPTO.Exento = CONCEPTO.Total
                ' Adds to what p_44_LiquidacionFondoAhorroTrabajador wrote, so EX44 covers both
                ' payouts. Example: 5000 from 44 and 5000 here give 10000.
                mCONCEPTOS("EX44").Total += CONCEPTO.Exento
            Else
                If Not mSALDOS("54A") Is Nothing Then
                    CONCEPTO.Total = mSALDOS("54A").Saldo
                    CONCEPTO.Exento = mSALDOS("54A").Saldo
                End If
                ' Le sumamos las indemnizaciones
                CONCEPTO.Total += mCONCEPTOS("42").Total
                CONCEPTO.Exento += mCONCEPTOS("42").Total
                ' Same accumulation on the uncaptured path: balance 54A plus this run's 42 amount.
                mCONCEPTOS("EX44").Total += CONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes food vouchers (45) from a day count and a rate, copies the amount into 49, and
    ''' splits 49 into an exempt part of up to one daily UMA or minimum wage per day and a taxable
    ''' rest. 45 itself gets no split, and nothing goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim miTRABAJADOR As CLS_TRABAJADORc
        Dim miPERIODO As CLS_PERIODO
        Try
            miPERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            miTRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Dim TopeExento As Double

            ' 03/12/2008
            ' Periodo vigente mes anterior si es administrativo entonces si calcula el mes anterior
            ' si se a regresado entonces lo calcula completo
            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(miTRABAJADOR.Clave.Trim, miPERIODO.Ejercicio, miPERIODO.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(miTRABAJADOR.Clave.Trim, miPERIODO.Ejercicio, miPERIODO.MesAcumula)
            Dim Dias As Integer
            ' Day basis: DVIG alone, DNOM alone, or DNOM when both are set; when both are 0, Dias
            ' stays 0 before SEPD and DPEND are added.
            If CONCEPTOS("DVIG").Total <> 0 And CONCEPTOS("DNOM").Total = 0 Then
                Dias = CONCEPTOS("DVIG").Total
            ElseIf CONCEPTOS("DVIG").Total = 0 And CONCEPTOS("DNOM").Total <> 0 Then
                Dias = CONCEPTOS("DNOM").Total
            ElseIf CONCEPTOS("DVIG").Total <> 0 And CONCEPTOS("DNOM").Total <> 0 Then
                ' Administrativos
                Dias = CONCEPTOS("DNOM").Total
            End If
            ' Añadimos los Dias de dependencia y septimo dia
            Dias += CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            TopeExento = IIf(CONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Multiplying then dividing by 30 leaves the daily figure as it was.
            TopeExento *= 30
            TopeExento /= 30
            ' Ceiling per day counted. Example: 250 for 15 days gives 3750.
            TopeExento *= Dias

            Dim dTotalMonto As Double
            dTotalMonto = 0

            ' Reset so an uncaptured run does not keep an old total.
            CONCEPTOS("45").Total = 0

            ' 06/12/2008 tope para todos los vales de despensa
            ' PASA A LA QUINCENA SIGUIENTE

            If CONCEPTOS("45").Capturado Then
                ' Captured Cap1 is the amount and is treated as wholly exempt in 49, with no
                ' ceiling applied.
                dTotalMonto = CONCEPTOS("45").Cap1
                CONCEPTOS("45").Total = dTotalMonto
                CONCEPTOS("49").Total = CONCEPTOS("45").Total
                CONCEPTOS("EX49").Total = dTotalMonto
                CONCEPTOS("49").Exento = dTotalMonto
                CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
            Else
                Dim dTasa As Double
                ' The rate depends on the first letter of the worker type: S uses ValesDespensaSp,
                ' anything else ValesDespensaCp.
                If Mid(miTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    dTasa = gPARAMS02.ValesDespensaSp
                Else
                    dTasa = gPARAMS02.ValesDespensaCp
                End If
                ' Example: wage 400, 15 days and rate 0.1 give 600.
                dTotalMonto = miTRABAJADOR.SueldoDiario * Dias * dTasa
                ' 06/December/2008
                ' Pasa a la quincena siguente
                CONCEPTOS("45").Total = dTotalMonto

                Dim EXENTO As Double
                ' Exempt part is the lesser of the amount and the ceiling: 600 against 3750 is all
                ' exempt, while 4000 gives 3750 exempt and 250 taxable.
                EXENTO = IIf(CONCEPTOS("45").Total <= TopeExento, CONCEPTOS("45").Total, TopeExento)
                CONCEPTOS("49").Total = CONCEPTOS("45").Total
                CONCEPTOS("EX49").Total = EXENTO
                CONCEPTOS("49").Exento = EXENTO
                CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & miTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher complement (45A), wholly taxable and added to PGR1. It stays 0 unless
    ''' captured: Cap2 is a ready amount, and Cap1 is a monthly amount prorated by this period's
    ''' days for company 003 only, then capped at 30 daily UMA or minimum wages rounded to a whole
    ''' number.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim miPERIODO As CLS_PERIODO = mPERIODO

            ' 05/03/2008
            Dim Dias As Double
            ' Starts at 0 so an uncaptured worker, or a captured Cap1 outside company 003, pays
            ' nothing.
            CONCEPTOS("45A").Total = 0
            miTRABAJADOR.LoadKardexBasico()

            Dim Meses As Double

            ' Meses is the number of days in the month where the period starts, used as the
            ' proration divisor outside category C.
            Meses = System.DateTime.DaysInMonth(Year(miPERIODO.FechaInicial), Month(miPERIODO.FechaInicial))

            Dim DiasQ As Double
            Dim DiasANualesQ As Double
            ' Days of the period: worked, vacation, SEPD and DPEND days, minus absences, plus
            ' DIASO.
            DiasQ = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            DiasQ -= CONCEPTOS("DAUS").Total
            DiasQ += CONCEPTOS("DIASO").Total

            DiasANualesQ = CONCEPTOSANUALES("DVIG").AcumuladoMensual + CONCEPTOSANUALES("DVAC").AcumuladoMensual + CONCEPTOSANUALES("SEPD").AcumuladoMensual + CONCEPTOSANUALES("DPEND").AcumuladoMensual
            DiasANualesQ -= CONCEPTOSANUALES("DAUS").AcumuladoMensual
            DiasANualesQ += CONCEPTOSANUALES("DIASO").AcumuladoMensual
            Dim Tope As Double
            Tope = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Tope *= 30
            ' Example: minimum wage 250 gives 7500; the cap applies only on the Cap1 path.
            Tope = Math.Round(Tope, 0)

            If CONCEPTOS("45A").Capturado Then
                If CONCEPTOS("45A").Cap2 <> 0 Then
                    CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap2
                Else
                    ' Porcentaje Entre el tiempo laborado
                    If miTRABAJADOR.ClaveCompania.Trim = "003" Then
                        ' 13/05/2008
                        If miTRABAJADOR.CategoriaFactor.Trim = "C" Then ' Entre 30
                            ' Category C divides by a flat 30 days. Example: Cap1 900 and DiasQ 12
                            ' give 360.
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * DiasQ
                        Else
                            ' Other categories divide by the real month length; 900 over 31 days
                            ' for 12 days gives about 348.39.
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / Meses) * DiasQ
                        End If
                    End If
                    ' 27/04/2007 
                    If CONCEPTOS("45A").Total > Tope Then CONCEPTOS("45A").Total = Tope
                End If
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("45A").Total
            CONCEPTOS("45A").Exento = 0

            CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            ' Pays the savings-box balance (49Y): the first nonzero captured Cap value, otherwise
            ' balance 64 when present. With no 64 balance and no capture, Total keeps its prior
            ' value; no exempt split is made here.
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Y")

            ' Si esta capturado ocupamos el capturado
            ' Caso setenta calculo de transferencia
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                If Not mSALDOS("64") Is Nothing Then
                    CONCEPTO.Total = mSALDOS("64").Saldo
                End If
            End If
            ' Hay un caso en que no hay informacion
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            ' Only captured values set 49Z, the first nonzero Cap winning; otherwise its Total is
            ' left as it was.
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("49Z")

            ' Si esta capturado ocupamos el capturado
            ' Caso setenta calculo de transferencia
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the whole tax step to CalculaISRFiniquitoIncisoC with the settlement's AplicaPagoSubs
    ''' flag; Overridable, so a subclass can replace the tax step without changing
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean) As Object
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 equals the voucher amount in 45 unless captured, floored at 0, so it has to run
    ''' after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("53").Capturado Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
            Else
                If CONCEPTOS("45").Total < 0 Then
                    CONCEPTOS("53").Total = 0
                Else
                    CONCEPTOS("53").Total = CONCEPTOS("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund return (54B): both fund balances plus twice this run's 42 amount,
    ''' less what 54B has accumulated this year. Example: 5000 + 5000 + 2 * 300 - 1000 = 9600.
    ''' Captured values replace it, first nonzero Cap winning; with no 54 balance the Total is left
    ''' as it was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            Dim Saldo As Double
            Saldo = mANUALES("54B").AcumuladoAnual

            ' Si esta capturado ocupamos el capturado

            With mCONCEPTOS("54B")
                If .Capturado Then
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
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS("42").Total * 2) - Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes union dues (58), reset to 0 first. Captured Cap1 is used as given; otherwise dues
    ''' apply only when DVIG is nonzero, as a fixed parameter amount for most companies, or as a
    ''' percentage or top-up amount for companies 003 and 009.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim miTRABAJADOR As CLS_TRABAJADOR
            Dim miPERIODO As CLS_PERIODO
            miPERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            miTRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            Dim Tope As Double
            Tope = IIf(CONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' La cuota sindical solo se descuenta mensual o semanal
            CONCEPTOS("58").Total = 0

            ' 11/04/2008
            ' Nómina alegria 70% del salario minimo
            ' Si esta capturado ocupamos el capturado

            If CONCEPTOS("58").Capturado Then
                CONCEPTOS("58").Total = CONCEPTOS("58").Cap1
            ElseIf CONCEPTOS("DVIG").Total <> 0 Then
                ' VB And binds tighter than Or: the fixed amount applies when the category is S,
                ' the parameter is nonzero and the company is outside 001, 002, 003, 004, 006, 009
                ' and 012, or on its own for company 005 outside branch 005.
                If (miTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (miTRABAJADOR.ClaveCompania.Trim <> "001" And miTRABAJADOR.ClaveCompania.Trim <> "002" And miTRABAJADOR.ClaveCompania.Trim <> "003" And miTRABAJADOR.ClaveCompania.Trim <> "004" And miTRABAJADOR.ClaveCompania.Trim <> "006" And _
                                                    miTRABAJADOR.ClaveCompania.Trim <> "012" And miTRABAJADOR.ClaveCompania.Trim <> "009")) Or (miTRABAJADOR.ClaveCompania.Trim = "005" And miTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf miTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' *** DNOM COMO BASE DEL 3 %
                    If miTRABAJADOR.ClaveCompania.Trim = "003" Then
                        ' Company 003 pays 3% of the daily wage per DNOM day. Example: 400 * 0.03
                        ' * 15 = 180.
                        CONCEPTOS("58").Total = miTRABAJADOR.SueldoDiario * 0.03 * CONCEPTOS("DNOM").Total
                    End If
                    If miTRABAJADOR.ClaveCompania.Trim = "009" And CONCEPTOS("DNOM").Total > 0 Then
                        ' Company 009 with DNOM days pays twice the parameter amount less this
                        ' month's accumulated 58A.
                        CONCEPTOS("58").Total = (gPARAMS02.CuotaSindicalMonto) * 2 - mANUALES("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges 58A only for companies 009 and 012, category S, with at least one DNOM day. Captured
    ''' Cap1 is used as given; otherwise the month is topped up to 69. Example: 40 already this
    ''' month gives 29. At 69 or more nothing is written and Total keeps its prior value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If (miTRABAJADOR.ClaveCompania.Trim = "009" Or miTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (miTRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS("DNOM").Total >= 1) Then
                ' Si el importe es amenor a 69
                ' El importe se menor semanal
                If CONCEPTOS("58A").Capturado Then
                    CONCEPTOS("58A").Total = CONCEPTOS("58A").Cap1
                Else
                    If CONCEPTOSANUALES("58A").AcumuladoMensual < 69 Then
                        CONCEPTOS("58A").Total = 69 - CONCEPTOSANUALES("58A").AcumuladoMensual
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_ with a monthly target of 5 for 58B: 3 already
    ''' accumulated gives 2.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If (miTRABAJADOR.ClaveCompania.Trim = "009" Or miTRABAJADOR.ClaveCompania.Trim = "012") AndAlso (miTRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS("DNOM").Total >= 1) Then
                ' Si el importe es amenor a 69
                ' El importe se menor semanal
                If CONCEPTOS("58B").Capturado Then
                    CONCEPTOS("58B").Total = CONCEPTOS("58B").Cap1
                Else
                    If CONCEPTOSANUALES("58B").AcumuladoMensual < 5 Then
                        CONCEPTOS("58B").Total = 5 - CONCEPTOSANUALES("58B").AcumuladoMensual
                        ' 12/06/2009
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges 66 only when 56 has a nonzero Total in this run, and zeroes it otherwise. Captured:
    ''' first nonzero Cap, falling back to Cap1, which is then 0. Not captured: tops the bimonthly
    ''' accumulation up to PolizaSeguroInfonavit. Example: policy 150 with 100 accumulated gives 50;
    ''' at or above the policy, 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            CONCEPTOSANUALES = mANUALES

            If CONCEPTOS("56").Total <> 0 Then
                If CONCEPTOS("66").Capturado Then
                    If CONCEPTOS("66").Cap1 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    ElseIf CONCEPTOS("66").Cap2 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap2
                    ElseIf CONCEPTOS("66").Cap3 <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap3
                    Else
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    End If
                Else
                    If CONCEPTOSANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - CONCEPTOSANUALES("66").AcumuladoBimestral
                    Else
                        CONCEPTOS("66").Total = 0
                    End If
                End If
            Else
                CONCEPTOS("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 99; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Si esta capturado ocupamos el capturado

            If CONCEPTOS("99").Capturado Then
                CONCEPTOS("99").Total = CONCEPTOS("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim miPERIODO As CLS_PERIODO = mPERIODO
            Dim Incapacidad As Integer = 0

            ' Si esta capturado ocupamos el capturado

            If CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                ' Vamos a buscar la incapacidad
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' TipoCorteIncapacidades "A" uses the cut-off dates; any other value uses the
                ' period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = miPERIODO.FechaCorteInicial
                    FechaFinal = miPERIODO.FechaCorteFinal
                Else
                    FechaInicial = miPERIODO.FechaInicial
                    FechaFinal = miPERIODO.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, counting starts from that
                ' day, so earlier rows are not counted.
                If miTRABAJADOR.FechaUltimoMov >= FechaInicial And miTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = miTRABAJADOR.FechaUltimoMov
                End If

                Dim objTable As DataTable
                Dim SQLQuery As String
                objTable = miTRABAJADOR.GetAusentismos
                If Not objTable Is Nothing Then
                    ' Each matching row counts as one day; with no absence table, the count stays
                    ' 0.
                    SQLQuery = "(fecha_ausentismo>=#" & Format(FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                    Incapacidad = objTable.Select(SQLQuery).Length
                End If

                CONCEPTOS("DINCAP").Total = Incapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days (DIASF): captured Cap1, or, only when PagoVigencia is "NO",
    ''' the number of gdtFALTAS rows for the worker. With any other PagoVigencia and no capture,
    ''' DIASF keeps its prior value.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim miPERIODO As CLS_PERIODO = mPERIODO
            Dim Faltas As Integer = 0
            Dim SQLQuery As String
            ' Si esta capturado ocupamos el capturado

            If CONCEPTOS("DIASF").Capturado Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
            Else
                '21 Junio 2010
                '22 Junio 2010
                ' Cuando los ausentimos se calculan de vigencia
                ' se tiene que tomar en cuenta la fecha de ultimo movimiento
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date
                    ' TipoCorteAusentismo "A" picks the cut-off dates, any other value the period
                    ' dates, with the start moved to the last movement when it falls inside.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = miPERIODO.FechaCorteInicial
                        FechaFinal = miPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = miPERIODO.FechaInicial
                        FechaFinal = miPERIODO.FechaFinal
                    End If
                    If miTRABAJADOR.FechaUltimoMov >= FechaInicial And miTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = miTRABAJADOR.FechaUltimoMov
                    End If
                    ' gdtFALTAS is filtered by the worker key in column cve146, quotes doubled,
                    ' and every matching row is counted.
                    SQLQuery = "(cve146='" & miTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                    Faltas = gdtFALTAS.Select(SQLQuery).Length
                    ' Reglas de paro de trabajo se puede cancelar las faltas si tiene puntualidad
                    If miTRABAJADOR.ClaveTipoNomina.Trim = "1" And Faltas > 6 Then Faltas = 6
                    ' After the payroll-type 1 cap, 9 rows give 6; the count goes to both Cap1 and
                    ' Total.
                    CONCEPTOS("DIASF").Cap1 = Faltas
                    CONCEPTOS("DIASF").Total = Faltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked days (DVIG): a nonzero or captured Cap1 as given, otherwise DiasTrabajados
    ''' minus vacation days in DVAC, so DVAC must be set first. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim miTRABAJADOR As CLS_TRABAJADORc
        Dim miPERIODO As CLS_PERIODO
        Try
            miTRABAJADOR = mTRABAJADOR
            miPERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    ' With PagoConfianza, non-SA workers in a month-end period are held to 15 days
                    ' when the period has at least 15 days and DiasTrabajados exceeds 15. Example:
                    ' 16 worked days and 3 vacation days in a 16-day period give 12.
                    If miTRABAJADOR.TipoTrabajador.Trim <> "SA" And miPERIODO.IsMesFin = True Then
                        ' Hay que calcular los dias de vigencia para Laborales
                        ' Porque sales pasa los domingos que pagan descanso
                        If miPERIODO.Dias >= 15 And miTRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS("DVIG").Total = 15 - CONCEPTOS("DVAC").Total
                        Else
                            CONCEPTOS("DVIG").Total = miTRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        End If
                    Else
                        CONCEPTOS("DVIG").Total = miTRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                    End If
                Else
                    CONCEPTOS("DVIG").Total = miTRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                End If
            End If
            ' A negative result, such as more vacation days than worked days, becomes 0.
            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & miTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates into
    ''' DAUS and subtracts them from DVIG, floored at 0. DVIG must already hold worked days, and a
    ''' second call subtracts again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim miPERIODO As CLS_PERIODO
        Try
            Dim miTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            miPERIODO = mPERIODO

            ' Month before the cut-off's month, wrapping January back to December of the prior
            ' year.
            Dim MesA As Integer = CInt(miPERIODO.FechaCorteFinal.Month.ToString) - 1
            Dim EjercicioA As Integer = miPERIODO.FechaCorteFinal.Year.ToString
            If MesA <= 0 Then
                MesA = 12
                EjercicioA -= 1
            End If
            Dim FechaInicial As Date
            Dim FechaFinal As Date
            Dim Ausentismos As Integer
            FechaInicial = CDate("23/" & MesA & "/" & EjercicioA)
            FechaFinal = CDate("22/" & miPERIODO.FechaCorteFinal.Month.ToString & "/" & miPERIODO.FechaCorteFinal.Year.ToString)

            Dim objTable As DataTable
            Dim SQLQuery As String
            objTable = miTRABAJADOR.GetAusentismos
            If Not objTable Is Nothing Then
                SQLQuery = "(fecha_ausentismo>=#" & Format(miPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(miPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                  "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Ausentismos = objTable.Select(SQLQuery).Length
            End If
            CONCEPTOS("DAUS").Total = 0
            CONCEPTOS("DAUS").Total = Ausentismos

            CONCEPTOS("DVIG").Total -= CONCEPTOS("DAUS").Total

            If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds net pay to whole units and books the rounding difference in REDO, which is added to
    ''' deductions so PERC minus DEDU equals the rounded TOTA. Example: 5432.67 rounds to 5433, REDO
    ''' is -0.33 and DEDU falls by 0.33. Math.Round sends halves to even, so 1000.5 gives 1000 and
    ''' REDO 0.5.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            Dim REDO As Double
            ' 12/05/2008
            CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            Dim TOTT As Double
            TOTT = Math.Round(CONCEPTOS("TOTA").Total, 0)
            REDO = CONCEPTOS("TOTA").Total - TOTT
            REDO = Math.Round(REDO, 2) ' Era dos pero si hay 3 se altera el resumen
            CONCEPTOS("REDO").Total = REDO
            CONCEPTOS("TOTA").Total = TOTT
            CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the indemnity exemption step to EXENTOS_INDEMNIZACION_G_ and reports any exception in
    ''' a message box.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order. Day counters come first because
    ''' later earnings read DVIG, DVAC, DNOM and DAUS; earnings follow, adding taxable parts into
    ''' PGR1 before the PERC, EXEN and PGR1 totals; then deductions and tax, provisions, and a
    ''' second PERC and DEDU pass. An exception that escapes a step stops the remaining steps; the
    ''' routines defined in this class catch their own.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' FORMULAS PRIMERA PARTE SIN PASADAS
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
            ' Seventh-day counting runs only for weekly periods whose payroll type is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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
            ' 20A must run before 21: it sets DVAC and fills 21's Cap1 and Capturado, which decide
            ' the routine p_21_PRIMA_VACACIONAL_FIN_ picks.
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
            ' 29/10/2008
            ' Mandamos las pasadas para pago proporcional
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Indemnity, 20-days-a-year, retirement and seniority concepts are set before
            ' c_EXENTOS_INDEMNIZACION_, so that step sees this run's totals.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' 40B runs before 41C, which then adds its amount to 40B after 40B has already been
            ' counted in PGR1.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 45 runs before 45A and before d_53_VALES_DESPENSA_FIN, which copies 45's Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' ok 26/03/2014
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' 49Z and 49Y each write only their own concept, so their relative order does not
            ' change either result.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' First totals pass, taken after all earnings and before any deduction.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Percepcion gravada es la suma de concepto que disminuye la base grav.
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' FORMULAS SEGUNDA PARTE CON PASADAS
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The settlement's AplicaPagoSubs flag goes to the tax step; LiqPrestamos was passed
            ' just before to fnAplicaSaldoSyDeducciones.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Housing credit runs only while worked days remain; d_66_SEGURO_VIVIENDA_FIN_ has the
            ' same guard and charges only when 56 is nonzero, so it must follow this call.
            If mCONCEPTOS("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Second pass of PERC, then DEDU, so the totals include every deduction, adjustment
            ' and provision above; CHEQ and the percentage step run after them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
