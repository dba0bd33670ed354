' Computes a worker's termination settlement by filling one shared concept collection, keyed by
' code, in place: each method sets a concept's Total and often its Cap1 to Cap3, Exento and
' Gravado. ProcesarCalculoFiniquito runs a fixed sequence of day counters (c_), perception
' formulas (p_), deductions (d_) and totals, and later steps read what earlier ones wrote (DVIG,
' DVAC, 42, 45, EX10, EX44 and others), so the call order is part of the contract. Many
' perceptions add their taxed share to PGR1 and book their exempt share in an EX concept. The
' exempt share is capped by a daily base from MOD_GLOBAL.gPARAMS02, chosen per concept between
' UMA_Diario and SalarioMinimoDf and multiplied by a count. Each method catches its own exceptions
' and shows them in a message box, so the sequence carries on with whatever values had been
' written.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Public Class CLS_LORVAVEX_fin
    Inherits CLS_LORVAVEX

    Private OPERACION As String

    ''' <summary>
    ''' Splits overtime concepts 10, 11, 17 and 18 into amounts and exempt and taxed parts. Concept
    ''' 10 is computed first and uses part of a shared exemption ceiling; 17 and then 18 can only
    ''' use what 10, and then 17, left of it, so the order of the three blocks matters. In the
    ''' blocks for 10, 17 and 18, a worker at or below minimum wage gets everything exempt and
    ''' nothing is added to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            Dim c_TRAB As CLS_TRABAJADOR
            With mCONCEPTOS
                c_TRAB = mTRABAJADOR

                'inicializa a cero
                .Item("10").Total = 0
                .Item("11").Total = 0
                ' EX10 has to start at zero because the exemption tests for 17 and 18 subtract it;
                ' when 10 is not captured it stays zero.
                .Item("EX10").Total = 0

                Dim dblUMAD As Double
                ' vNumHoras comes from concept 10's Cap1 alone: below 9 gives 1, and 9 or more
                ' gives 2. It multiplies every ceiling in this method, including those for 17 and
                ' 18. Example: Cap1 = 6 gives 1, and Cap1 = 12 gives 2.
                Dim vNumHoras As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)

                ' When 10 is not captured, its Total stays at the zero set above, so EX10 stays
                ' zero and 17 and 18 get the full ceiling.
                If .Item("10").Capturado = True Then

                    ' Cap1 holds hours priced at the hourly rate (SueldoDiario / 8) times 2: a
                    ' daily wage of 400 and 3 hours give 50 × 2 × 3 = 300. If Cap1 and Cap2 are
                    ' both set or both zero, neither branch runs and Total stays 0.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        'Horas extras normales(DOBLE)
                        .Item("10").Total = ((c_TRAB.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If
                    ' Cap2 holds a ready amount that is taken as it is.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        'Horas extras capturadas
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Ceiling = daily base × 5 × vNumHoras, with the base chosen by Exento_UMA
                    ' between UMA_Diario and SalarioMinimoDf. Example: base 100 and vNumHoras 1
                    ' give 500.
                    dblUMAD = IIf(.Item("10").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 5 * vNumHoras
                    ' A worker paid at or below SalarioMinimoDf gets the whole amount exempt: EX10
                    ' and Exento equal Total, Gravado is 0 and PGR1 is not touched.
                    If c_TRAB.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the ceiling. With a ceiling
                        ' of 500, a Total of 300 gives 150 exempt and 150 to PGR1. A Total of 1200
                        ' halves to 600, which is above 500, so 500 is exempt and 700 goes to
                        ' PGR1.
                        If .Item("10").Total / 2 <= dblUMAD Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = dblUMAD
                            .Item("PGR1").Total += (.Item("10").Total - dblUMAD)
                            .Item("10").Exento = dblUMAD
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                If .Item("11").Capturado = True Then
                    ' Concept 11 uses three times the hourly rate and is fully taxed: a daily wage
                    ' of 400 and 2 hours give 50 × 3 × 2 = 300, all added to PGR1. Its Total was
                    ' reset above, so an uncaptured 11 contributes nothing.
                    .Item("11").Total = ((c_TRAB.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 prices Cap1 at twice the full daily wage, not at the hourly rate used
                ' for 10: a daily wage of 400 and Cap1 of 1 give 800.
                If .Item("17").Capturado = True Then

                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        'todas las Horas extras normales
                        .Item("17").Total = c_TRAB.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        'todas las Horas extras capturadas
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' The ceiling is rebuilt with 17's own Exento_UMA flag, but it still uses
                    ' vNumHoras derived from concept 10.
                    dblUMAD = IIf(.Item("17").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 5 * vNumHoras
                    If c_TRAB.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The ceiling is shared, and EX10 has already used part of it. Example:
                        ' ceiling 500, EX10 150 and a 17 Total of 800. Half of 800 is 400, and 400
                        ' + 150 = 550 exceeds 500, so EX17 = 350 and PGR1 receives 800 − 350 =
                        ' 450.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= dblUMAD Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The exempt part is whatever room EX10 left in the ceiling, and the
                            ' rest of 17 is taxed.
                            .Item("EX17").Total = dblUMAD - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = dblUMAD - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                ' Concept 18 is priced the same way as 17 (Cap1 × daily wage × 2, or Cap2 as an
                ' amount). It takes what is left of the ceiling after both EX10 and EX17.
                If .Item("18").Capturado = True Then

                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        'todas las Horas extras triples
                        .Item("18").Total = c_TRAB.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        'todas las Horas extras Capturadas
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    dblUMAD = IIf(.Item("18").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 5 * vNumHoras
                    If c_TRAB.SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The room left is ceiling − EX10 − EX17. Example: ceiling 500, EX10 150
                        ' and EX17 350 leave 0, so the else branch sets EX18 to 0 and sends all of
                        ' 18 to PGR1. EX17 is read as it stands, and this method writes it only
                        ' when 17 is captured.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= dblUMAD Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = dblUMAD - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = dblUMAD - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' When EX10 and EX17 together exceed the ceiling the remainder is
                        ' negative, and the EX18 total is floored at zero.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            ' Errors are shown to the user and swallowed, and the function returns nothing. The
            ' caller goes on with whatever totals were written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 19 as a Sunday count (Cap2 first, then Cap1) × daily wage × PrimaDominical.
    ''' It then splits the result into an exempt part of one daily base per counted day and a taxed
    ''' excess added to PGR1. Only the Cap1 path checks the exclusion lists and the rest-day rule;
    ''' any match clears Capturado and returns before Total is set.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(
                                               ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                             )
        Try
            Dim c_TRAB As CLS_TRABAJADORc
            With mTRABAJADOR
                c_TRAB = mTRABAJADOR
            End With

            Dim c_COL As CLS_COLLECTION_CONCEPTOS
            With mCONCEPTOS
                c_COL = mCONCEPTOS

                ' Runs when either count is nonzero or the concept is flagged. With both counts
                ' zero and the flag set, neither inner branch produces a Total.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                    ' A numeric Cap2 is tested as a Boolean, so any nonzero value selects this
                    ' branch and Cap1 is ignored. Example: Cap2 2, daily wage 400 and
                    ' PrimaDominical 0.25 give 200.
                    If .Item("19").Cap2 Then
                        .Item("19").Total = .Item("19").Cap2 * c_TRAB.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical

                        ' The exempt limit is one daily base per counted day: base 100 and Cap2 2
                        ' give 200. A Total of 200 is not above it, so all 200 is exempt and PGR1
                        ' gets nothing.
                        Dim vMontoExento As Double = IIf(.Item("19").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (vMontoExento * .Item("19").Cap2) Then
                            .Item("EX19").Total = (vMontoExento * .Item("19").Cap2)
                            .Item("PGR1").Total += (.Item("19").Total - (vMontoExento * .Item("19").Cap2))
                            .Item("19").Exento = (vMontoExento * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    Else
                        If .Item("19").Cap1 Then
                            ' InStr returns the 1-based position of the trimmed code inside the
                            ' parameter string, and any nonzero position counts as a match. Codes
                            ' are therefore matched as substrings of the list: list 'A1,B2' and
                            ' code 'B2' give position 4. A match clears Capturado and leaves
                            ' without touching Total.
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalTT, c_TRAB.TipoTrabajador.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalDepto, c_TRAB.ClaveDepartamento.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalPuesto, c_TRAB.ClavePuesto.Trim) Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker whose first or second rest day is exactly 'DOMINGO' after
                            ' trimming is excluded in the same way.
                            If c_TRAB.Descanso1.Trim = "DOMINGO" Or c_TRAB.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            .Item("19").Total = .Item("19").Cap1 * c_TRAB.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical

                            Dim vMontoExento As Double = IIf(.Item("19").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                            ' Same split as the Cap2 branch, with Cap1 as the day count. A Total
                            ' of 300 against base 100 × 2 days = 200 gives 200 exempt and 100 to
                            ' PGR1.
                            If .Item("19").Total > (vMontoExento * .Item("19").Cap1) Then
                                .Item("EX19").Total = (vMontoExento * .Item("19").Cap1)
                                .Item("PGR1").Total += (.Item("19").Total - (vMontoExento * .Item("19").Cap1))
                                .Item("19").Exento = (vMontoExento * .Item("19").Cap1)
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
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function




    ''' <summary>
    ''' Sets concept 20A, a day count and its pay, in one of three ways: captured values, accrual
    ''' since the last anniversary, or a table factor for key F09. Whatever Cap1 ends up holding is
    ''' copied into DVAC. When concept 21 has no input of its own, Cap1 is also copied into 21's
    ''' Cap1 with Capturado set, which later steers p_21_PRIMA_VACACIONAL_FIN_ onto its captured
    ''' path.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(
                                       ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
                                      )

        Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            If c_COL.Item("20A").Capturado Then
                ' A nonzero Cap1 is a day count priced at the daily wage; otherwise Cap2 is taken
                ' as an amount. Either way the whole Total is taxed and added to PGR1.
                If c_COL.Item("20A").Cap1 Then
                    c_COL.Item("20A").Total = c_COL.Item("20A").Cap1 * c_TRAB.SueldoDiario
                Else
                    c_COL.Item("20A").Total = c_COL.Item("20A").Cap2
                End If

                c_COL.Item("PGR1").Total += c_COL.Item("20A").Total
                c_COL.Item("20A").Exento = 0
                c_COL.Item("20A").Gravado = c_COL.Item("20A").Total - c_COL.Item("20A").Exento
            ElseIf mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                Dim vValor As Double = 0
                Dim c_Fecha As DateTime = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                ' The window must start on or before FechaBaja, so an anniversary that falls after
                ' the termination date is moved back one year.
                If mFINIQUITO.FechaBaja < c_Fecha Then
                    c_Fecha = DateAdd(DateInterval.Year, -1, c_Fecha)
                End If
                ' DateDiff in days plus one counts both ends: 1 March to 30 March gives 29 + 1 =
                ' 30 days.
                Dim c_DiasTrab As Integer = DateDiff(DateInterval.Day, c_Fecha, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1

                'Proporción vacacional mensual
                Dim vPropVacacionalDiario As Double = (c_TRAB.PrestacionVacaciones / 365)
                ' vValor is 0 here, so the running figure starts from zero.
                Dim vPropVacacionalMensual As Double = vValor
                ' Accrued days = PrestacionVacaciones / 365 × days in the window. Example: 12 days
                ' a year over 100 days gives about 3.29 days.
                vPropVacacionalMensual += vPropVacacionalDiario * c_DiasTrab

                ' Pay is accrued days × daily wage: 3.29 × 400 ≈ 1315, all taxed.
                Dim vTotalPropVac As Double = (vPropVacacionalMensual * c_TRAB.SueldoDiario)
                Dim vTotalPrimaVacacional As Double = (c_COL.Item("20A").Total * (c_TRAB.PrestacionPrimaVacacional / 100))


                ' Cap1 keeps the fractional day count, and that is the value DVAC and concept 21
                ' receive below.
                c_COL.Item("20A").Cap1 = vPropVacacionalMensual
                c_COL.Item("20A").Total = vTotalPropVac
                c_COL.Item("PGR1").Total += vTotalPropVac
                c_COL.Item("20A").Exento = 0
                c_COL.Item("20A").Gravado = c_COL.Item("20A").Total - c_COL.Item("20A").Exento

                ' Concept 21's Cap1 and flag are cleared so the block after the branches can
                ' refill them from 20A's days.
                mCONCEPTOS.Item("21").Cap1 = 0
                mCONCEPTOS.Item("21").Capturado = False

            ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                ' Integer division drops the fraction, so 548 days (1.501 years) gives 1 and 730
                ' days gives 2. The Truncate below then sees a whole number.
                Dim vDiferenciaAnos As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                vDiferenciaAnos \= 365
                vDiferenciaAnos = Math.Truncate(vDiferenciaAnos)
                ' A stay shorter than a year still looks up the first-year factor, because zero is
                ' turned into 1.
                vDiferenciaAnos = IIf(vDiferenciaAnos <= 0, 1, vDiferenciaAnos)

                Dim vValor As Double = 0
                ' FactoresDiferentes is called with the company key and the fixed keys 'SAE' and
                ' 'SA'. A non-null table must have a first row, or Rows(0) throws and the catch
                ' reports it. A DBNull VACACIONES_DIF gives 0 days.
                Dim c_Tabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", vDiferenciaAnos)
                If c_Tabla IsNot Nothing Then
                    Dim c_row As DataRow = c_Tabla.Rows(0)
                    vValor = IIf(IsDBNull(c_row.Item("VACACIONES_DIF")) = False, c_row.Item("VACACIONES_DIF"), 0)
                End If

                ' Cap1 stores the factor as days, and Total prices them at the daily wage. Unlike
                ' the other two branches, this one adds nothing to PGR1.
                c_COL.Item("20A").Cap1 = vValor
                c_COL.Item("20A").Total = vValor * c_TRAB.SueldoDiario
                c_COL.Item("20A").Exento = 0
                c_COL.Item("20A").Gravado = c_COL.Item("20A").Total - c_COL.Item("20A").Exento
            End If

            ' DVAC takes 20A's Cap1 in every branch; in the captured branch that is 0 when the
            ' amount came through Cap2.
            mCONCEPTOS.Item("DVAC").Total = c_COL.Item("20A").Cap1

            ' Concept 21 inherits 20A's days only when it has no Cap3, no Cap1 and no flag.
            ' Setting Capturado makes p_21_PRIMA_VACACIONAL_FIN_ take its captured path with these
            ' days.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = c_COL.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the outstanding vacation balance as concept 20B. The days come from Cap1 when captured,
    ''' or from the worker's row in MOD_TABLAS.gdtVACACIONESSALDOS when PagaVac is 'SI', and are
    ''' priced at the daily wage and fully taxed. This method adds nothing for 20B to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(
                                       ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
                                      )

        Try
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mFIN As FINIQUITOS.CLS_FINIQUITO = mFINIQUITO

            ' All three stay 0 when neither source applies, so Total ends at 0.
            Dim vDiasVacac As Integer = 0
            Dim vPrestacion As Integer = 0
            Dim vDuracionVacaciones As Integer = 0

            If c_COL.Item("20B").Capturado = True Then
                vDiasVacac = c_COL.Item("20B").Cap1
            ElseIf mFIN.PagaVac = "SI" Then
                ' Single quotes in the worker key are doubled so the DataTable filter string stays
                ' valid, and only the first matching row is read.
                Dim c_Row() As DataRow = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFIN.ClaveTrabajador, "'", "''") & "'")
                If c_Row.Length > 0 Then
                    vDiasVacac = c_Row(0).Item("SALDO")
                    vPrestacion = c_Row(0).Item("PRESTACION")
                    vDuracionVacaciones = c_Row(0).Item("DURACION")

                    c_COL.Item("20B").Cap1 = vDiasVacac
                    c_COL.Item("20B").Cap2 = vPrestacion
                    c_COL.Item("20B").Cap3 = vDuracionVacaciones

                End If
            End If


            ' These writes happen on every path, so a captured 20B keeps its Cap1 but has Cap2 and
            ' Cap3 set to 0. Example: 5 days × 400 gives a Total of 2000 and Gravado of 2000.
            c_COL.Item("20B").Cap1 = vDiasVacac
            c_COL.Item("20B").Cap2 = vPrestacion
            c_COL.Item("20B").Cap3 = vDuracionVacaciones
            c_COL.Item("20B").Total = vDiasVacac * c_TRAB.SueldoDiario
            c_COL.Item("20B").Exento = 0
            c_COL.Item("20B").Gravado = c_COL.Item("20B").Total

        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional routines for concept 21. Concept 21 counts as
    ''' captured when flagged or when Cap3 is nonzero. p_20A_VacacionesProporcion may have set that
    ''' flag, so it has to run first.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(
                                               ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                                             )

        Try
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim c_PER As CLS_PERIODO = mPERIODO
            Dim c_COLA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If c_COL.Item("21").Capturado = True Or c_COL.Item("21").Cap3 <> 0 Then
                ' Before the captured routine runs, Cap2 is overwritten with c_TRAB.f_pvaca.
                c_COL.Item("21").Cap2 = c_TRAB.f_pvaca
                p_21_PRIMA_VACACIONAL_CAPTURADA_(c_TRAB, c_PER, c_COL, c_COLA)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(c_TRAB, c_PER, c_COL, c_COLA)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 30 in one of three ways: from captured amounts; for ordinary settlements,
    ''' from days since 1 January (or since hire) minus absences; or from a table factor for key
    ''' F09. On every path it then splits the amount against an exempt limit of 30 daily bases, less
    ''' what EX30 has already accumulated this year. This method adds no part of 30 to PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
                                        )

        'calculo de días trabajados '
        Dim c_TRAB As CLS_TRABAJADOR
        Dim c_COL As CLS_COLLECTION_CONCEPTOS

        Try
            c_COL = mCONCEPTOS
            c_TRAB = mTRABAJADOR

            If c_COL.Item("30").Capturado = True Then
                ' Cap1 and Cap2 are both amounts here; the first nonzero one wins, and both zero
                ' give 0.
                If c_COL.Item("30").Cap1 Then
                    c_COL.Item("30").Total = c_COL.Item("30").Cap1
                ElseIf c_COL.Item("30").Cap2 Then
                    c_COL.Item("30").Total = c_COL.Item("30").Cap2
                Else
                    c_COL.Item("30").Total = 0
                End If
            Else

                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    Dim vAusentismos As Integer

                    'Fecha de ingreso
                    Dim c_Fecha As DateTime = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    ' Counting starts at 1 January of the termination year, or at the hire date if
                    ' the worker joined later that year. Day and month are both 01, so the CDate
                    ' text reads the same in either date order.
                    If mFINIQUITO.FechaIngreso >= c_Fecha Then c_Fecha = mFINIQUITO.FechaIngreso

                    'Ausentismos generales
                    Dim c_Table As DataTable = c_TRAB.GetAusentismos
                    ' vAusentismos keeps its Integer default of 0 when there is no absence table.
                    If Not c_Table Is Nothing Then
                        Dim c_Where As String = "(fecha_ausentismo>=#" & Format(c_Fecha, "MM/dd/yyyy") & "#)" & _
                                                " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                                " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        ' Each row of type F, P, X or S dated from the start up to FechaBaja
                        ' inclusive removes one day. Dates are written as #MM/dd/yyyy# for the
                        ' DataTable expression.
                        vAusentismos = c_Table.Select(c_Where).Length
                    End If

                    ' The step below adds the end day, so the count includes both ends. Example: 1
                    ' Jan to 31 Mar in a non-leap year gives 89 here; with 1 absence that leaves 88,
                    ' and the step below makes it 89.
                    Dim vDiferenciaAnos As Integer = DateDiff(DateInterval.Day, c_Fecha, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday)
                    vDiferenciaAnos = vDiferenciaAnos - vAusentismos

                    ' A hire date after the termination date gives a negative span, which is
                    ' replaced by 0 instead of having the end day added.
                    If mFINIQUITO.FechaBaja >= c_Fecha Then
                        vDiferenciaAnos = vDiferenciaAnos + 1
                    Else : vDiferenciaAnos = 0
                    End If

                    ' Accrual per day is PrestacionAguinaldo / 365. Example: 15 / 365 × 89 days ≈
                    ' 3.66 days, and × a daily wage of 400 ≈ 1463.
                    Dim vProporcionalDia As Double = (c_TRAB.PrestacionAguinaldo / 365)
                    Dim vProporcionalMes As Integer = vDiferenciaAnos
                    Dim vTotal As Double = vProporcionalDia * vProporcionalMes
                    vTotal *= c_TRAB.SueldoDiario

                    ' Cap1 keeps the fractional days and Total keeps the amount.
                    c_COL.Item("30").Cap1 = vProporcionalDia * vProporcionalMes
                    c_COL.Item("30").Total = vTotal

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' Same whole-year count as the F09 branch of p_20A_VacacionesProporcion: days
                    ' counted inclusively, integer-divided by 365, and floored to 1.
                    Dim vDiferenciaAnos As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                    vDiferenciaAnos \= 365
                    vDiferenciaAnos = Math.Truncate(vDiferenciaAnos)
                    vDiferenciaAnos = IIf(vDiferenciaAnos <= 0, 1, vDiferenciaAnos)

                    ' vValor is an Integer, so a fractional AGUINALDO_DIF is rounded to a whole
                    ' number of days when assigned.
                    Dim vValor As Integer = 0
                    Dim c_Tabla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", vDiferenciaAnos)
                    If c_Tabla IsNot Nothing Then
                        Dim c_row As DataRow = c_Tabla.Rows(0)
                        vValor = IIf(IsDBNull(c_row.Item("AGUINALDO_DIF")) = False, c_row.Item("AGUINALDO_DIF"), 0)
                    End If
                    c_COL.Item("30").Cap1 = vValor
                    c_COL.Item("30").Total = vValor * c_TRAB.SueldoDiario
                End If

            End If

            ' Exempt limit = 30 daily bases (UMA or minimum wage, by Exento_UMA) less the EX30
            ' already accumulated this year, never below 0. Example: base 100 gives 3000; with
            ' 1000 accumulated, 2000 remains.
            Dim mSalarioMinimo As Double = IIf(c_COL.Item("30").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario * 30, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 30)
            mSalarioMinimo -= mANUALES.Item("EX30").AcumuladoAnual
            mSalarioMinimo = IIf(mSalarioMinimo < 0, 0, mSalarioMinimo)

            ' With 2000 remaining, a Total of 2500 gives 2000 exempt and 500 taxed, while a Total
            ' of 1463 is fully exempt.
            If c_COL.Item("30").Total > mSalarioMinimo And mSalarioMinimo > 0 Then
                c_COL.Item("EX30").Total = mSalarioMinimo
                c_COL.Item("30").Exento = mSalarioMinimo
                c_COL.Item("30").Gravado = c_COL.Item("30").Total - c_COL.Item("30").Exento
            ElseIf c_COL.Item("30").Total <= mSalarioMinimo And mSalarioMinimo > 0 Then
                c_COL.Item("EX30").Total = c_COL.Item("30").Total
                c_COL.Item("30").Exento = c_COL.Item("30").Total
                c_COL.Item("30").Gravado = c_COL.Item("30").Total - c_COL.Item("30").Exento
            ElseIf mSalarioMinimo = 0 Then
                c_COL.Item("EX30").Total = 0
                c_COL.Item("30").Exento = 0
                c_COL.Item("30").Gravado = c_COL.Item("30").Total - c_COL.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets concept 32's day count (Cap1) and Total. A captured concept uses Cap1 days × daily
    ''' wage, or else Cap2 or Cap3 as amounts. Otherwise the first nonzero settlement field among
    ''' AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and AntiguedadDias is used. Key F05
    ''' goes to the last branch whether or not 32 is captured, and there Cap3 replaces the daily
    ''' wage as the rate. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(
                                       ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
                                     )

        Try
            Dim c_CONC As CLS_CONCEPTO = mCONCEPTOS.Item("32")

            ' The key is compared without trimming, unlike the F09 checks in the vacation and
            ' year-end methods.
            If c_CONC.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If c_CONC.Cap1 <> 0 Then
                    c_CONC.Total = c_CONC.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf c_CONC.Cap2 <> 0 Then
                    c_CONC.Total = c_CONC.Cap2
                ElseIf c_CONC.Cap3 <> 0 Then
                    c_CONC.Total = c_CONC.Cap3
                Else
                    c_CONC.Total = 0
                End If

            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then

                If mFINIQUITO.AntiguedadMonto <> 0 Then 'recarga directamente el campos capturador con el monto y luego lo divide en el calculo  entre el sueldo diario
                    ' A money amount is converted back to days by dividing by the daily wage:
                    ' 12000 / 400 = 30 days, with a Total of 12000.
                    c_CONC.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    c_CONC.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months count as 30 days: 3 months give a Cap1 of 90 and a Total of 90 × 400
                    ' = 36000.
                    c_CONC.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    c_CONC.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    c_CONC.Cap1 = mFINIQUITO.IndeminizacionDias
                    c_CONC.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    c_CONC.Cap1 = mFINIQUITO.AntiguedadDias
                    c_CONC.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    c_CONC.Cap1 = mFINIQUITO.AntiguedadMonto / c_CONC.Cap3
                    c_CONC.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    c_CONC.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    c_CONC.Total = (mFINIQUITO.IndemnizacionMeses * 30) * c_CONC.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    c_CONC.Cap1 = mFINIQUITO.IndeminizacionDias
                    c_CONC.Total = mFINIQUITO.IndeminizacionDias * c_CONC.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    c_CONC.Cap1 = mFINIQUITO.AntiguedadDias
                    c_CONC.Total = mFINIQUITO.AntiguedadDias * c_CONC.Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 32A from captured amounts. Otherwise, for key F03 or when the worker's
    ''' Antiguedad is 15 or more, it uses a year figure derived from AntiguedadDias. On every path
    ''' the Total is added to PGR3 and is fully taxed.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
                                                   )
        Try
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dblUMAD As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            Dim mCantDias As Double

            If mCONCEPTOS.Item("32A").Capturado = True Then
                ' Cap1 and Cap2 are amounts; the first nonzero one wins.
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1

                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2

                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If

            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCantDias = mFINIQUITO.AntiguedadDias
                    ' Years = AntiguedadDias / 365. A fractional part of 0.49 or more rounds up to
                    ' the next whole year; below that, the exact fraction is kept rather than
                    ' truncated. Example: 2010 days → 5.507 → 6, while 2000 days → 5.479 stays
                    ' 5.479.
                    mCantDias = mCantDias / 365
                    'redondear hacia arriva
                    If mCantDias - Math.Truncate(CDec(mCantDias)) >= 0.49 Then
                        mCantDias = Math.Truncate(CDec(mCantDias)) + 1
                    Else
                        mCantDias = (mFINIQUITO.AntiguedadDias / 365)
                    End If

                    ' Cap1 is that year figure × (Antiguedad × 365), and Total is Cap1 × daily
                    ' wage.
                    mCONCEPTOS.Item("32A").Cap1 = mCantDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                ' This test is independent of the F03 block, so for an F03 worker with Antiguedad
                ' 15 or more the same values are computed again and overwrite the first ones. When
                ' neither test passes, Cap1 and Total keep their previous values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCantDias = mFINIQUITO.AntiguedadDias
                    mCantDias = mCantDias / 365
                    'redondear hacia arriva
                    If mCantDias - Math.Truncate(CDec(mCantDias)) >= 0.49 Then
                        mCantDias = Math.Truncate(CDec(mCantDias)) + 1
                    Else
                        mCantDias = (mFINIQUITO.AntiguedadDias / 365)
                    End If

                    mCONCEPTOS.Item("32A").Cap1 = mCantDias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            ' 32A is added to PGR3, not PGR1.
            c_COL.Item("PGR3").Total += c_COL.Item("32A").Total
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 32B is set from Cap1 only when captured; otherwise its Total is left as it was.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(
                                              ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                             )

        Try
            With mCONCEPTOS

                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 with the daily wage capped at twice the daily base (UMA or minimum wage,
    ''' by AplicaUma). A captured Cap1 is a day count at that capped rate, and Cap2 is an amount.
    ''' Otherwise, for key F03 or Antiguedad 15 or more, Total = capped rate × PrimaAntiguedad ×
    ''' rounded years. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(
                                           ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
                                          )

        Try
            Dim dblUMAD As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 Then

                    ' Example: base 100 caps the rate at 200. A daily wage of 400 exceeds it, so a
                    ' Cap1 of 12 gives 12 × 200 = 2400; a daily wage of 150 would give 12 × 150 =
                    ' 1800.
                    If mTRABAJADOR.SueldoDiario > (dblUMAD * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (dblUMAD * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2

                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If

            Else
                Dim mCantAntig As Double
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCantAntig = mFINIQUITO.Antiguedad
                    'redondear hacia arriva
                    If mCantAntig - Math.Truncate(CDec(mCantAntig)) >= 0.49 Then
                        mCantAntig = Math.Truncate(CDec(mCantAntig)) + 1
                    Else
                        mCantAntig = Math.Truncate(CDec(mCantAntig))
                    End If

                    If mTRABAJADOR.SueldoDiario > (dblUMAD * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Cap1 stores the PrimaAntiguedad factor, not the years. Example: cap 200,
                        ' factor 12 and 5 years give 200 × 12 × 5 = 12000.
                        mCONCEPTOS.Item("33").Total = ((dblUMAD * 2) * mFINIQUITO.PrimaAntiguedad) * mCantAntig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mCantAntig
                    End If
                End If

                ' This test is independent of the F03 one, so both blocks may run and the second
                ' result overwrites the first.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCantAntig = mFINIQUITO.Antiguedad
                    'redondear hacia arriva
                    If mCantAntig - Math.Truncate(CDec(mCantAntig)) >= 0.49 Then
                        mCantAntig = Math.Truncate(CDec(mCantAntig)) + 1
                    Else
                        mCantAntig = Math.Truncate(CDec(mCantAntig))
                    End If
                    If mTRABAJADOR.SueldoDiario > (dblUMAD * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((dblUMAD * 2) * mFINIQUITO.PrimaAntiguedad) * mCantAntig
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mCantAntig
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 40B from Cap1 when captured, then in every case adds 40B's Total to PGR1 and
    ''' marks it fully taxed. A Total written elsewhere is therefore counted as well;
    ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_ writes one.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(
                                                     ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                                   )

        Try
            With mCONCEPTOS

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41A is the Cap2 amount when nonzero, otherwise Cap1, and it is mirrored into 53E
    ''' only when captured. PGR1 receives 41A's Total whether captured or not, and the Total is
    ''' fully taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                                 )

        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 Then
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
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41C is Cap1 days × daily wage when captured. It is then copied into 40B, with 40B
    ''' marked fully taxed. PGR1 receives 41C's Total in every case.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(
                                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                               )

        Try
            With mCONCEPTOS
                Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * c_TRAB.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 is fully exempt. When captured it is the first nonzero of Cap1, Cap2 and Cap3,
    ''' taken as an amount; otherwise it is balance 54 plus concept 42's Total. EX44 is assigned
    ''' rather than added to, so this must run before p_44A_LiquidacionFondoAhorroEmpresa, which
    ''' adds to it.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(
                                                           ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                           ByVal mPERIODO As CLS_PERIODO,
                                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION
                                                         )

        Try
            Dim c_CONC As CLS_CONCEPTO = mCONCEPTOS.Item("44")

            If c_CONC.Capturado Then
                If c_CONC.Cap1 <> 0 Then
                    c_CONC.Total = c_CONC.Cap1
                ElseIf c_CONC.Cap2 <> 0 Then
                    c_CONC.Total = c_CONC.Cap2
                ElseIf c_CONC.Cap3 <> 0 Then
                    c_CONC.Total = c_CONC.Cap3
                Else
                    c_CONC.Total = 0
                End If

                c_CONC.Exento = c_CONC.Total
                mCONCEPTOS.Item("EX44").Total = c_CONC.Exento

            Else
                ' Without a balance 54, Total and Exento keep their prior values and 42 is added
                ' on top. Example: a balance of 3000 and a 42 of 200 give a Total and Exento of
                ' 3200.
                If mSALDOS.Item("54") IsNot Nothing Then
                    c_CONC.Total = mSALDOS.Item("54").Saldo
                    c_CONC.Exento = mSALDOS.Item("54").Saldo
                End If
                c_CONC.Total += mCONCEPTOS.Item("42").Total
                c_CONC.Exento += mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total = c_CONC.Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for concept 44A, using balance 54A and also
    ''' adding concept 42's Total. It adds its exempt amount to EX44 instead of replacing it.
    ''' Example: EX44 of 3200 from 44 plus a 44A of 3200 gives EX44 6400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(
                                                        ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION
                                                        )

        Try
            Dim c_CONC As CLS_CONCEPTO = mCONCEPTOS.Item("44A")

            If c_CONC.Capturado Then
                If c_CONC.Cap1 <> 0 Then
                    c_CONC.Total = c_CONC.Cap1
                ElseIf c_CONC.Cap2 <> 0 Then
                    c_CONC.Total = c_CONC.Cap2
                ElseIf c_CONC.Cap3 <> 0 Then
                    c_CONC.Total = c_CONC.Cap3
                Else
                    c_CONC.Total = 0
                End If

                c_CONC.Exento = c_CONC.Total
                mCONCEPTOS.Item("EX44").Total += c_CONC.Exento

            Else
                If mSALDOS.Item("54A") IsNot Nothing Then
                    c_CONC.Total = mSALDOS.Item("54A").Saldo
                    c_CONC.Exento = mSALDOS.Item("54A").Saldo
                End If
                c_CONC.Total += mCONCEPTOS.Item("42").Total
                c_CONC.Exento += mCONCEPTOS.Item("42").Total

                mCONCEPTOS.Item("EX44").Total += c_CONC.Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 from a captured Cap1, or else from wage × payable days × a factor chosen
    ''' by worker type. Unless Cap2 is set, it then rounds the amount and splits it against a
    ''' monthly limit of one daily base per payable day, booking EX49 and EXEN and adding the rest
    ''' to PGR1. Payable days come from DVIG or DNOM plus SEPD and DPEND, so those counters must
    ''' already be set.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(
                                           ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                          )

        Dim c_TRAB As CLS_TRABAJADORc
        Dim c_COL As CLS_COLLECTION_CONCEPTOS
        Dim c_PER As CLS_PERIODO
        Dim c_TRABI As CLS_COLLECTION_CONCEPTOS
        Try

            c_PER = mPERIODO

            c_TRAB = mTRABAJADOR
            c_COL = mCONCEPTOS
            c_TRABI = mANUALES

            'A quincena anterior el trabajador debio encontrarse vigente
            Dim mTrabMesAnt As Boolean = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(c_TRAB.Clave.Trim,
                                                                                      c_PER.Ejercicio,
                                                                                      c_PER.MesAcumula)
            Dim mTrabMesAct As Boolean = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(c_TRAB.Clave.Trim,
                                                                                    c_PER.Ejercicio,
                                                                                    c_PER.MesAcumula)

            Dim mDiasPagar As Integer
            ' Payable days are DVIG when only DVIG is nonzero, and DNOM when only DNOM is nonzero
            ' or when both are; they are 0 when both are 0. SEPD and DPEND are then added.
            ' Example: DVIG 10, DNOM 0, SEPD 2 and DPEND 1 give 13.
            If c_COL.Item("DVIG").Total <> 0 And c_COL.Item("DNOM").Total = 0 Then
                mDiasPagar = c_COL.Item("DVIG").Total
            ElseIf c_COL.Item("DVIG").Total = 0 And c_COL.Item("DNOM").Total <> 0 Then
                mDiasPagar = c_COL.Item("DNOM").Total
            ElseIf c_COL.Item("DVIG").Total <> 0 And c_COL.Item("DNOM").Total <> 0 Then
                mDiasPagar = c_COL.Item("DNOM").Total
            End If
            mDiasPagar = mDiasPagar + c_COL.Item("SEPD").Total + c_COL.Item("DPEND").Total

            '-----------------------------------------------------

            'INICIA LINEAS FORMULA
            Dim valoresmp_limite As Double = IIf(c_COL.Item("45").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 30
            ' The 30-day monthly limit is prorated back to days, which equals base × days: base
            ' 100 and 13 days give 1300.
            Dim M_LimMensual As Double = (valoresmp_limite / 30) * (mDiasPagar)

            Dim vRecalculoSdivale As Double = 0
            ' Total is zeroed first, so an exception before the next assignment leaves 0 rather
            ' than an earlier figure.
            c_COL.Item("45").Total = vRecalculoSdivale

            If c_COL.Item("45").Capturado = True Then
                vRecalculoSdivale = c_COL.Item("45").Cap1


            Else
                Dim vValesDespensa As Double

                ' Only the first character of the trimmed worker type matters: 'S' picks
                ' ValesDespensaSp, and anything else picks ValesDespensaCp.
                If Mid(c_TRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    vValesDespensa = MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                Else : vValesDespensa = MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                End If

                ' Example: daily wage 400 × 13 days × factor 0.1 = 520.
                vRecalculoSdivale = ((c_TRAB.SueldoDiario * mDiasPagar) * vValesDespensa)

            End If

            'SE DECLARA EL CONCEPTO 45 EN REALIDAD ES EL 44
            '-------------------------------------------------------------------
            c_COL.Item("45").Total = vRecalculoSdivale


            ' The limit and the split apply only to a nonzero amount with Cap2 at 0. Otherwise 45
            ' keeps its unrounded Total and no exempt or taxed part is booked.
            If vRecalculoSdivale <> 0 And c_COL.Item("45").Cap2 = 0 Then  'se da sentencia de no ser cero y no capturado
                If M_LimMensual > 0 Then
                    ' If this amount plus what 45 has accumulated this month passes the limit, the
                    ' amount becomes the whole limit, not the remainder.
                    If vRecalculoSdivale + c_TRABI.Item("45").AcumuladoMensual > M_LimMensual Then
                        vRecalculoSdivale = M_LimMensual
                    End If
                End If


                ' Rounds to a whole number: a fractional part above 0.5 goes up, and exactly 0.5
                ' goes down, so 520.6 → 521 and 520.5 → 520. The rounded value is not written back
                ' to 45.
                If vRecalculoSdivale - Math.Truncate(CDec(vRecalculoSdivale)) > 0.5 Then
                    vRecalculoSdivale = Math.Truncate(CDec(vRecalculoSdivale)) + 1
                Else
                    vRecalculoSdivale = Math.Truncate(CDec(vRecalculoSdivale))
                End If
                ' The exempt part reads 45's stored Total, which is the value before capping and
                ' rounding. Example with limit 1300: a Total of 520 with 600 accumulated gives 520
                ' exempt, while 900 accumulated gives 1300.
                Dim dblExcluido As Double = IIf(c_COL.Item("45").Total + mANUALES.Item("45").AcumuladoMensual <= M_LimMensual,
                                                c_COL.Item("45").Total,
                                                M_LimMensual)

                ' The exempt amount goes to EX49 and is added to EXEN, and the rest of 45 goes to
                ' PGR1. Concept 49's Exento is set to the same figure, and its Gravado is derived
                ' from 49's own Total.
                c_COL.Item("EX49").Total = dblExcluido
                c_COL.Item("EXEN").Total += c_COL.Item("EX49").Total
                c_COL.Item("PGR1").Total += (c_COL.Item("45").Total - c_COL.Item("EX49").Total)

                c_COL.Item("49").Exento = dblExcluido
                c_COL.Item("49").Gravado = c_COL.Item("49").Total - c_COL.Item("49").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " + c_TRAB.Clave.Trim + "): " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept 45A from captured values only: Cap2 as an amount, or Cap1 as a monthly
    ''' amount prorated over payable days and capped at 30 daily bases rounded to a whole number. An
    ''' uncaptured 45A ends at 0. The Total is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                        )

        Try
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim c_ANUA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim c_PER As CLS_PERIODO = mPERIODO

            c_COL.Item("45A").Total = 0

            c_TRAB.LoadKardexBasico()

            Dim mDiasMes As Double = DateTime.DaysInMonth(Year(c_PER.FechaInicial), Month(c_PER.FechaInicial))

            'PARA CONIDERAR DIAS A APAGR EN NOMINA
            Dim mDiasPagar As Double = c_COL.Item("DVIG").Total + c_COL.Item("DVAC").Total +
                                       c_COL.Item("SEPD").Total + c_COL.Item("DPEND").Total
            ' Payable days = DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. Example: 10 + 3 + 2 + 0 −
            ' 1 + 0 = 14.
            mDiasPagar -= c_COL.Item("DAUS").Total
            mDiasPagar += c_COL.Item("DIASO").Total

            Dim mDiasPagados As Double = c_ANUA.Item("DVIG").AcumuladoMensual + c_ANUA.Item("DVAC").AcumuladoMensual +
                                         c_ANUA.Item("SEPD").AcumuladoMensual + c_ANUA.Item("DPEND").AcumuladoMensual
            mDiasPagados -= c_ANUA.Item("DAUS").AcumuladoMensual
            mDiasPagados += c_ANUA.Item("DIASO").AcumuladoMensual

            Dim vLimiteComp As Double = ((IIf(c_COL.Item("45A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * 30))
            ' Example: base 103.74 gives 3112.2, which is rounded to 3112.
            vLimiteComp = Math.Round(vLimiteComp, 0)

            If c_COL.Item("45A").Capturado = True Then
                If c_COL.Item("45A").Cap2 Then
                    c_COL.Item("45A").Total = c_COL.Item("45A").Cap2
                Else
                    ' Cap1 is a 30-day amount prorated by days: 900 / 30 × 14 = 420, then capped
                    ' at the limit.
                    c_COL.Item("45A").Total = (c_COL.Item("45A").Cap1 / 30) * mDiasPagar
                    If c_COL.Item("45A").Total > vLimiteComp Then c_COL.Item("45A").Total = vLimiteComp
                End If
            End If
            c_COL.Item("PGR1").Total += c_COL.Item("45A").Total
            c_COL.Item("45A").Exento = 0
            c_COL.Item("45A").Gravado = c_COL.Item("45A").Total - c_COL.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 49Y is the first nonzero of Cap1, Cap2 and Cap3 when captured; otherwise it is
    ''' balance 64 when present. With no capture and no balance, Total is left unchanged.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(
                                                 ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION
                                               )

        Try
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_ANUA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim c_SALD As CLS_SALDOS_COLLECTION = mSALDOS
            Dim c_CONC As CLS_CONCEPTO = c_COL.Item("49Y")

            If c_CONC.Capturado Then
                If c_CONC.Cap1 <> 0 Then
                    c_CONC.Total = c_CONC.Cap1
                ElseIf c_CONC.Cap2 <> 0 Then
                    c_CONC.Total = c_CONC.Cap2
                ElseIf c_CONC.Cap3 <> 0 Then
                    c_CONC.Total = c_CONC.Cap3
                Else
                    c_CONC.Total = 0
                End If

            ElseIf c_SALD.Item("64") IsNot Nothing Then
                c_CONC.Total = mSALDOS.Item("64").Saldo
            End If

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z is set only when captured, from the first nonzero capture field or 0; otherwise
    ''' Total keeps its previous value.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION
                                                   )

        Try
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_ANUA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim c_SALD As CLS_SALDOS_COLLECTION = mSALDOS
            Dim c_CONC As CLS_CONCEPTO = c_COL.Item("49Z")

            If c_CONC.Capturado Then
                If c_CONC.Cap1 <> 0 Then
                    c_CONC.Total = c_CONC.Cap1
                ElseIf c_CONC.Cap2 <> 0 Then
                    c_CONC.Total = c_CONC.Cap2
                ElseIf c_CONC.Cap3 <> 0 Then
                    c_CONC.Total = c_CONC.Cap3
                Else
                    c_CONC.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable hook that passes everything, including the settlement's AplicaPagoSubs flag, to
    ''' CalculaISRFiniquitoIncisoC. A subclass can replace the tax step without changing
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(
                                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal AplicaPagoSubs As Boolean
                                                  )

        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 is Cap1 when captured; otherwise it is a copy of 45's Total, with a negative
    ''' value replaced by 0. In the sequence it runs after p_45_ValesDespensa_FIN, so it copies the
    ''' Total stored there.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(
                                            ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           )


        Try
            With mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54B is the captured cascade. Otherwise, when balance 54 exists, it is balances 54
    ''' and 54A plus twice concept 42, minus the 54B accumulated this year. Example: 5000 + 5000 + 2
    ''' × 200 − 300 = 10100.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(
                                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION
                                               )
        Try
            Dim dblInteresesNetos As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim c_CONC As CLS_CONCEPTO = mCONCEPTOS.Item("54B")

            If c_CONC.Capturado Then
                If c_CONC.Cap1 <> 0 Then
                    c_CONC.Total = c_CONC.Cap1
                ElseIf c_CONC.Cap2 <> 0 Then
                    c_CONC.Total = c_CONC.Cap2
                ElseIf c_CONC.Cap3 <> 0 Then
                    c_CONC.Total = c_CONC.Cap3
                Else
                    c_CONC.Total = 0
                End If

            ElseIf mSALDOS.Item("54") IsNot Nothing Then
                c_CONC.Total = (mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo +
                                (mCONCEPTOS.Item("42").Total * 2)) - dblInteresesNetos
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58 is Cap1 when captured. Otherwise, only when DVIG is nonzero, it is either the
    ''' fixed CuotaSindicalMonto or 3% of the wage over paid days for category 'S'. It starts from
    ''' 0, so a worker with no DVIG and no capture owes nothing.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                        )

        Try
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_ANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim dblUMAD As Double = IIf(c_COL.Item("58").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            c_COL.Item("58").Total = 0

            If c_COL.Item("58").Capturado = True Then
                c_COL.Item("58").Total = c_COL.Item("58").Cap1

            ElseIf c_COL.Item("DVIG").Total <> 0 Then
                ' VB evaluates And before Or, so this reads as (category S And a nonzero amount
                ' And a company outside the listed keys) Or (company 005 And a branch other than
                ' 005). The second group applies regardless of category or amount.
                If c_TRAB.CategoriaFactor.Trim = "S" And MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto <> 0 And
                   (c_TRAB.ClaveCompania.Trim <> "001" And c_TRAB.ClaveCompania.Trim <> "002" And
                    c_TRAB.ClaveCompania.Trim <> "003" And c_TRAB.ClaveCompania.Trim <> "004" And
                    c_TRAB.ClaveCompania.Trim <> "006" And c_TRAB.ClaveCompania.Trim <> "012" And
                    c_TRAB.ClaveCompania.Trim <> "009") Or
                   (c_TRAB.ClaveCompania.Trim = "005" And c_TRAB.ClaveSucursal.Trim <> "005") Then
                    c_COL.Item("58").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto
                ElseIf c_TRAB.CategoriaFactor.Trim = "S" Then
                    Dim vDiasPagar As Double
                    ' Days = DVIG + DPEND − DAUS. Example: daily wage 400 × 0.03 × 13 days = 156.
                    vDiasPagar = c_COL.Item("DVIG").Total + c_COL.Item("DPEND").Total -
                                 c_COL.Item("DAUS").Total
                    c_COL.Item("58").Total = c_TRAB.SueldoDiario * 0.03 * vDiasPagar
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies to companies 009 and 012, category 'S' and at least one DNOM day. Concept 58A is
    ''' then Cap1 when captured, or otherwise tops the month up to 69: 40 already accumulated gives
    ''' 29. At 69 or more, Total is not changed.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                        )

        Try
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_ANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR

            If c_TRAB.ClaveCompania.Trim = "009" Or c_TRAB.ClaveCompania.Trim = "012" Then
                If c_TRAB.CategoriaFactor.Trim = "S" And c_COL.Item("DNOM").Total >= 1 Then
                    If c_COL.Item("58A").Capturado = True Then
                        c_COL.Item("58A").Total = c_COL.Item("58A").Cap1
                    Else
                        If c_ANU.Item("58A").AcumuladoMensual < 69 Then
                            c_COL.Item("58A").Total = 69 - c_ANU.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_, for concept 58B with a monthly target of 5: 2
    ''' already accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                        )

        Try
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_ANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR

            If c_TRAB.ClaveCompania.Trim = "009" Or c_TRAB.ClaveCompania.Trim = "012" Then
                If c_TRAB.CategoriaFactor.Trim = "S" And c_COL.Item("DNOM").Total >= 1 Then
                    If c_COL.Item("58B").Capturado = True Then
                        c_COL.Item("58B").Total = c_COL.Item("58B").Cap1
                    Else
                        If c_ANU.Item("58B").AcumuladoMensual < 5 Then
                            c_COL.Item("58B").Total = 5 - c_ANU.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 66 applies only when concept 56 is nonzero; otherwise it is 0. When captured it is
    ''' the first nonzero capture field. Otherwise it tops the bimester up to PolizaSeguroInfonavit:
    ''' a policy of 15 with 10 accumulated gives 5.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(
                                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                             )

        Try

            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_ANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            If c_COL.Item("56").Total <> 0 Then
                If c_COL.Item("66").Capturado = True Then
                    If c_COL.Item("66").Cap1 Then
                        c_COL.Item("66").Total = c_COL.Item("66").Cap1
                    ElseIf c_COL.Item("66").Cap2 Then
                        c_COL.Item("66").Total = c_COL.Item("66").Cap2
                    ElseIf c_COL.Item("66").Cap3 Then
                        c_COL.Item("66").Total = c_COL.Item("66").Cap3
                    Else
                        ' Reached only when all three capture fields are zero, so Total becomes 0.
                        c_COL.Item("66").Total = c_COL.Item("66").Cap1
                    End If
                Else
                    If c_ANU.Item("66").AcumuladoBimestral < MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit Then
                        c_COL.Item("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - c_ANU.Item("66").AcumuladoBimestral
                    Else
                        c_COL.Item("66").Total = 0
                    End If
                End If
            Else : c_COL.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 99 is Cap1 when captured; otherwise its Total stays as it was.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                               )

        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function


    'ACTUALIZAR TABLA PARA QUE TOME LOS DIAS DE INCAPACIDAD
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(
                                                 ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                )


        Try
            Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_PER As CLS_PERIODO = mPERIODO

            ' DINCAP is Cap1 when captured. Otherwise it is the number of absence rows of type 'I'
            ' inside a window chosen by TipoCorteIncapacidades.
            If c_COL.Item("DINCAP").Capturado Then
                c_COL.Item("DINCAP").Total = c_COL.Item("DINCAP").Cap1
            Else
                'verificar que paraga dell tomar el calculo del corte general o por inicio y fin de periodo
                Dim c_FechaIni As DateTime
                Dim c_FechaFin As DateTime
                ' 'A' uses the period's cut-off dates; any other value uses the period's start and
                ' end dates.
                If MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                    c_FechaIni = c_PER.FechaCorteInicial
                    c_FechaFin = c_PER.FechaCorteFinal
                Else
                    c_FechaIni = c_PER.FechaInicial
                    c_FechaFin = c_PER.FechaFinal
                End If
                'Revisar si la ultima fecha de incapacidad es mayor o igual a la inicial y 
                'menor o igual a la final, se hace el cambio de la fecha inicial por la fecha 
                'inicial de incapacidad
                If c_TRAB.FechaUltimoMov >= c_FechaIni And c_TRAB.FechaUltimoMov <= c_FechaFin Then
                    c_FechaIni = c_TRAB.FechaUltimoMov
                End If

                Dim vDiasIncap As Integer = 0
                Dim c_Table As DataTable = c_TRAB.GetAusentismos
                If Not c_Table Is Nothing Then
                    Dim c_Where As String = "(fecha_ausentismo>=#" & Format(c_FechaIni, "MM/dd/yyyy") & "#)" &
                                            " AND (fecha_ausentismo<=#" & Format(c_FechaFin, "MM/dd/yyyy") & "#)" &
                                            " AND (tipo_ausentismo IN ('I'))"
                    ' Each matching row counts as one day, with both window ends included; no
                    ' table leaves 0.
                    vDiasIncap = c_Table.Select(c_Where).Length
                End If
                c_COL.Item("DINCAP").Total = vDiasIncap
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DIASF is Cap1 when captured. Otherwise, only when PagoVigencia is 'NO', it counts the rows
    ''' in MOD_TABLAS.gdtFALTAS whose cve146 equals the trimmed worker key, caps that at 6 for pay
    ''' type '1', and writes the count to both Cap1 and Total. With PagoVigencia other than 'NO',
    ''' nothing is written.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(
                                                 ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                )

        Try
            Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_PER As CLS_PERIODO = mPERIODO

            Dim mDiasFaltas As Integer = 0
            If c_COL.Item("DIASF").Capturado Then
                c_COL.Item("DIASF").Total = c_COL.Item("DIASF").Cap1
            Else
                If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then

                    Dim c_WHERE As String
                    'verificar que paraga dell tomar el calculo del corte general o por inicio y fin de periodo
                    Dim c_FechaIni As DateTime
                    Dim c_FechaFin As DateTime
                    If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                        c_FechaIni = c_PER.FechaCorteInicial
                        c_FechaFin = c_PER.FechaCorteFinal
                    Else
                        c_FechaIni = c_PER.FechaInicial
                        c_FechaFin = c_PER.FechaFinal
                    End If
                    'Revisar si la ultima fecha de ausentismos es mayor o igual a la inicial y menor o igual a la final,
                    'se hace el cambio de la fecha inicial por la fecha inicial de ausentismos
                    If c_TRAB.FechaUltimoMov >= c_FechaIni And c_TRAB.FechaUltimoMov <= c_FechaFin Then c_FechaIni = c_TRAB.FechaUltimoMov

                    ' Quotes in the key are doubled for the filter expression.
                    c_WHERE = "(cve146='" + Replace(c_TRAB.Clave.Trim, "'", "''") + "')"

                    mDiasFaltas = MOD_TABLAS.gdtFALTAS.Select(c_WHERE).Length

                    'validar si el TT es quincenal y si el total de dias faltas es mas de 6, por eso se pone la condicion de 1
                    If c_TRAB.ClaveTipoNomina.Trim = "1" And mDiasFaltas > 6 Then
                        ' Example: 8 rows for a worker with pay type '1' give 6.
                        mDiasFaltas = 6
                    End If

                    c_COL.Item("DIASF").Cap1 = mDiasFaltas
                    c_COL.Item("DIASF").Total = mDiasFaltas
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DVIG is Cap1 when captured or nonzero; otherwise it is DiasTrabajados less DVAC. The
    ''' exception is when PagoConfianza is on and a non-'SA' worker, in a month-end period of 15 or
    ''' more days, has worked over 15 days; that worker gets 15 − DVAC. The result is floored at 0,
    ''' and DVAC must already be set.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                        )
        Dim c_TRAB As CLS_TRABAJADORc
        Try
            c_TRAB = mTRABAJADOR
            Dim c_PER As CLS_PERIODO = mPERIODO
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If c_COL.Item("DVIG").Cap1 <> 0 Or c_COL.Item("DVIG").Capturado Then
                c_COL.Item("DVIG").Total = c_COL.Item("DVIG").Cap1
            ElseIf MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then 'tipo T 
                If c_TRAB.TipoTrabajador.Trim <> "SA" And c_PER.IsMesFin Then
                    ' Example: Dias 15, DiasTrabajados 16 and DVAC 3 give 12, while DiasTrabajados
                    ' 14 would give 11.
                    If c_PER.Dias >= 15 And c_TRAB.DiasTrabajados > 15 Then
                        'pagar todos los dias'
                        c_COL.Item("DVIG").Total = 15 - c_COL.Item("DVAC").Total
                    Else
                        c_COL.Item("DVIG").Total = c_TRAB.DiasTrabajados - c_COL.Item("DVAC").Total
                    End If
                Else
                    c_COL.Item("DVIG").Total = c_TRAB.DiasTrabajados - c_COL.Item("DVAC").Total
                End If
            Else
                c_COL.Item("DVIG").Total = c_TRAB.DiasTrabajados - c_COL.Item("DVAC").Total
            End If

            If c_COL.Item("DVIG").Total < 0 Then
                c_COL.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + c_TRAB.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


    'ACTUALIZAR TABLA PARA QUE TOME LOS DIAS DE INCAPACIDAD
    Public Function c_DAUS_DiasAusentismos_FIN(
                                              ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                             )

        ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates
        ' into DAUS, then subtracts them from DVIG and floors DVIG at 0. Because it subtracts from
        ' DVIG, it has to run after DVIG is set and only once per calculation.
        Try
            Dim c_TRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim c_COL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim c_PER As CLS_PERIODO = mPERIODO

            'declaracion de fechas de ausentismos
            Dim mMesAnt As Integer = CInt(c_PER.FechaCorteFinal.Month.ToString()) - 1
            Dim mAño As Integer = CInt(c_PER.FechaCorteFinal.Year.ToString())
            ' January gives month 0, which wraps to December of the previous year.
            If mMesAnt <= 0 Then
                'si el mes es nover y quiera generar finiquito es diciembre
                mMesAnt = 12
                mAño = mAño - 1
            End If
            Dim FechaAvisoIni As Date = CDate("23" & "/" & mMesAnt & "/" & mAño)
            Dim FechaAvisoFin As Date = CDate("22" & "/" & c_PER.FechaCorteFinal.Month.ToString & "/" & c_PER.FechaCorteFinal.Year.ToString)

            Dim vAusentismos As Integer 'inicializar #ausentismos
            Dim c_Table As DataTable = c_TRAB.GetAusentismos
            If Not c_Table Is Nothing Then
                Dim c_Where As String = "(fecha_ausentismo>=#" & Format(c_PER.FechaCorteInicial, "MM/dd/yyyy") & "#)" &
                                        " AND (fecha_ausentismo<=#" & Format(c_PER.FechaCorteFinal, "MM/dd/yyyy") & "#)" &
                                        " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                vAusentismos = c_Table.Select(c_Where).Length
            End If

            c_COL.Item("DAUS").Total = 0
            c_COL.Item("DAUS").Total = vAusentismos
            c_COL.Item("DVIG").Total -= c_COL.Item("DAUS").Total
            If c_COL.Item("DVIG").Total < 0 Then
                c_COL.Item("DVIG").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay TOTA = PERC − DEDU rounded to a whole number. The difference is kept in REDO and
    ''' added to DEDU, so that PERC − DEDU matches TOTA. Example: 1234.56 gives TOTA 1235, REDO
    ''' −0.44, and DEDU lowered by 0.44.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(
                                                   ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                  )

        Dim c_COL As CLS_COLLECTION_CONCEPTOS
        Try
            c_COL = mCONCEPTOS

            c_COL.Item("TOTA").Total = c_COL.Item("PERC").Total - c_COL.Item("DEDU").Total

            'REDONDEO
            Dim c_TOTA As Double = Math.Round(c_COL.Item("TOTA").Total, 0)
            ' Math.Round with no rounding mode sends halves to the even number: 1234.5 gives 1234
            ' and a REDO of 0.5.
            Dim c_REDONDEO As Double = c_COL.Item("TOTA").Total - c_TOTA
            c_REDONDEO = Math.Round(c_REDONDEO, 2)

            c_COL.Item("REDO").Total = c_REDONDEO
            c_COL.Item("TOTA").Total = c_TOTA

            c_COL.Item("DEDU").Total += c_COL.Item("REDO").Total


        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Passes the worker, period and concepts to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ and reports
    ''' any exception.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(
                                              ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                             )

        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the whole settlement over one concept collection in a fixed order. Most steps read
    ''' totals written by earlier ones, so reordering the calls changes the results. mFINIQUITO and
    ''' LiqPrestamos reach only the steps that take them as arguments.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean
                                       )

        Try
            'día de ausentismo
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The day counters run before any p_ formula, because the formulas below read their
            ' totals (DVIG, DNOM, DAUS, SEPD and others).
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
            ' SEPD is counted only for periods whose trimmed Categoria is 'SEMANAL'; otherwise it
            ' keeps whatever it held, and p_45_ValesDespensa_FIN still adds it to its payable
            ' days.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime and the other perceptions that add to PGR1 all run before
            ' c_PGR1_PERCEPCION_GRAVADA_.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' 20A must come before 20B and 21. It rewrites DVAC with its day count and may fill
            ' concept 21 and flag it captured, and p_21_PRIMA_VACACIONAL_FIN_ then follows that
            ' flag.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs only after 32, 32A and 33 have their Totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 42 is computed before 44 and 44A, which both add its Total. 44 comes before 44A
            ' because 44 assigns EX44 and 44A adds to it.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' 45 comes before d_53_VALES_DESPENSA_FIN, which copies its Total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'a prevision social si se incluye en los cortes


            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' c_PERC_PERCEPCIONES_ runs here, ahead of the tax step, and again after all the
            ' deductions and provisions below.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The settlement's AplicaPagoSubs flag is passed to the overridable tax hook.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' d_56_CreditoInfonavit and d_66_SEGURO_VIVIENDA_FIN_ are called only when DVIG is
            ' positive, and the latter also needs concept 56 to be nonzero.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' Most steps report their own errors and return; an exception that still reaches here
            ' stops the remaining steps.
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try


    End Sub


End Class
