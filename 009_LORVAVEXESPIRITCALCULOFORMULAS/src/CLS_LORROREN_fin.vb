' Computes the concepts of a worker's settlement payroll by reading and writing entries of a
' concept collection keyed by short codes such as 10, 20A, DVIG, PGR1 or EX30.
' ProcesarCalculoFiniquito drives the run in a fixed order: day counts, then earnings, the exempt
' indemnity step, earnings totals, deductions and tax, provisions and closing totals. Later
' methods read the days, amounts and exempt portions that earlier ones left in the shared
' collection. Most methods first honour a captured entry (Capturado with Cap1, Cap2 or Cap3) and
' derive a value only when none was entered, often splitting it into Exento and Gravado, adding
' the taxable part to the running PGR1 total and the exempt part to a matching EX concept. Limits
' come from gPARAMS02, chiefly the daily UMA or minimum wage chosen per concept. The Functions
' never set a return value, and each catches its own errors and shows them in a message box, so a
' failing method leaves the collection partly updated and the run goes on.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Settlement formulas built on CLS_LORROREN; c_DINCAP_DiasIncapacidadEGFIN,
''' c_DIASF_DiasFaltaInjustificada_FIN and d_51_ISPT_ProyectaSUBSMen_FIN are Overridable, so a
''' subclass can replace how incapacity days, unjustified absences and the settlement tax are worked
''' out.
''' </summary>
Public Class CLS_LORROREN_fin
    Inherits CLS_LORROREN

    Dim OPERACION As String

    ''' <summary>
    ''' Works out the settlement overtime concepts 10 (hours at double pay), 11 (hours at triple
    ''' pay), 17 and 18 (days at twice the daily pay). Concepts 10, 17 and 18 share one exempt
    ''' ceiling and use it up in that order: EX10 holds what 10 took, and EX17 and EX18 take only
    ''' what is left, while taxable parts are added to PGR1. Concept 11, when captured, is fully
    ''' taxable.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'HORAS EXTRAS - FINIQUITOS
        Try
            Dim TRABAJADOR As CLS_TRABAJADOR
            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                ' Only 10, 11 and EX10 are reset first, so a second run does not start from stale
                ' totals for them; concept 10 keeps Total at 0 when neither capture mode below
                ' applies.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                Dim UMAS As Double
                Dim FactorDias As Integer
                ' FactorDias doubles the exempt ceiling once Cap1 of concept 10 reaches 9: Cap1 =
                ' 6 gives 1, Cap1 = 12 gives 2. It is taken from concept 10 even when only 17 or
                ' 18 were captured, and those two reuse it.
                FactorDias = IIf(.Item("10").Cap1 < 9, 1, 2)


                If .Item("10").Capturado Then
                    ' Factor mode: Cap1 is a count of hours paid at twice the hourly rate, the
                    ' daily pay over 8. With a daily pay of 400 and Cap1 = 4: 400 / 8 * 2 * 4 =
                    ' 400. When Cap1 and Cap2 are both nonzero, or both zero, neither this line
                    ' nor the next applies and Total stays 0.
                    If CDbl(.Item("10").Cap1) <> 0 And CDbl(.Item("10").Cap2) = 0 Then .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1 'Capt el factor
                    ' Amount mode: Cap2 is the overtime amount itself, used as entered.
                    If CDbl(.Item("10").Cap1) = 0 And CDbl(.Item("10").Cap2) <> 0 Then .Item("10").Total = .Item("10").Cap2 'Capt el Importe

                    ' The ceiling is five daily bases (UMA when Exento_UMA is set, otherwise the
                    ' minimum wage) times FactorDias. With a base of 100 it is 500 when FactorDias
                    ' is 1 and 1000 when it is 2.
                    UMAS = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FactorDias

                    ' A worker whose daily pay is at or below the minimum wage gets the whole
                    ' amount exempt, with no ceiling and nothing added to PGR1.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the ceiling. With a ceiling
                        ' of 500: a total of 400 gives 200 exempt and 200 taxable; a total of 1200
                        ' has a half of 600, over 500, so 500 is exempt and 700 taxable.
                        If .Item("10").Total / 2 <= UMAS Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            ' PGR1 is a running sum shared with other earnings in this class, so
                            ' taxable parts are added to it and never assigned.
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total / 2)
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        Else
                            ' EX10 records the exempt amount used, which the checks for 17 and 18
                            ' subtract from their own ceiling.
                            .Item("EX10").Total = UMAS
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("10").Total - UMAS)
                            .Item("10").Exento = UMAS
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        End If

                    End If

                End If

                If .Item("11").Capturado Then

                    ' Cap1 counts hours at three times the hourly rate: a daily pay of 400 and
                    ' Cap1 = 2 give 400 / 8 * 3 * 2 = 300. Cap2 is not consulted here and the
                    ' whole amount is taxable.
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    ' Cap1 here counts days at twice the daily pay: one day at 400 gives 400 * 2 *
                    ' 1 = 800.
                    If CDbl(.Item("17").Cap1) <> 0 And CDbl(.Item("17").Cap2) = 0 Then .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1 'Capt el factor
                    If CDbl(.Item("17").Cap1) = 0 And CDbl(.Item("17").Cap2) <> 0 Then .Item("17").Total = .Item("17").Cap2 'Capt el Importe

                    ' The ceiling is rebuilt with 17's own Exento_UMA flag but with the FactorDias
                    ' taken from concept 10.
                    UMAS = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FactorDias

                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exempt half of 17 is checked together with what 10 already used.
                        ' Ceiling 500, EX10 = 200 and a total of 800: 400 + 200 = 600 exceeds 500,
                        ' so the else branch gives EX17 = 300 and adds 800 - 300 = 500 to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= UMAS Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total / 2)
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        Else
                            ' Only the ceiling left after EX10 is exempt; when EX10 already equals
                            ' the ceiling, EX17 is 0 and all of 17 goes to PGR1.
                            .Item("EX17").Total = UMAS - .Item("EX10").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = UMAS - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                        End If

                    End If
                End If

                If .Item("18").Capturado Then 'Capt el factor
                    If CDbl(.Item("18").Cap1) <> 0 And CDbl(.Item("18").Cap2) = 0 Then .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    If CDbl(.Item("18").Cap1) = 0 And CDbl(.Item("18").Cap2) <> 0 Then .Item("18").Total = .Item("18").Cap2 'Capt el Importe

                    UMAS = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FactorDias

                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 comes last and may use only what 10 and 17 left. Continuing
                        ' the example, EX10 = 200 and EX17 = 300 already fill a ceiling of 500, so
                        ' EX18 is 0 and the whole of 18 goes to PGR1.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= UMAS Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = UMAS - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = UMAS - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the settlement Sunday premium, concept 19, as a count of Sundays times the daily
    ''' pay times gPARAMS02.PrimaDominical, with one daily base (UMA or minimum wage) exempt per
    ''' Sunday and the excess added to PGR1. A count in Cap2 is used as given; a count in Cap1 is
    ''' used only after checking that the worker is not excluded by type, department, position or a
    ''' Sunday rest day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PRIMA DOMINICAL - FINIQUITOS
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Entered when either count is nonzero or the concept is flagged captured; a
                ' captured concept with both counts at zero matches neither branch below, so
                ' nothing is computed.
                If CDbl(.Item("19").Cap1) <> 0 Or CDbl(.Item("19").Cap2) <> 0 Or .Item("19").Capturado Then

                    Dim UMAS As Double

                    ' Cap2 wins over Cap1 and skips the exclusion checks. Cap2 is multiplied by
                    ' the pay, so it acts as a Sunday count: 2 Sundays, a daily pay of 400 and a
                    ' premium of 0.25 give 2 * 400 * 0.25 = 200.
                    If CDbl(.Item("19").Cap2) <> 0 Then ' Si esta capturado el importe
                        .Item("19").Total = (CDbl(.Item("19").Cap2) * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)

                        ' The exempt limit is one daily base per Sunday counted.
                        UMAS = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' With a base of 100 the limit for 2 Sundays is 200: a total of 200 is not
                        ' above it and is fully exempt; at a daily pay of 600 the total is 300, so
                        ' 200 is exempt and 100 goes to PGR1.
                        If CDbl(.Item("19").Total) > (UMAS * CDbl(.Item("19").Cap2)) Then

                            .Item("EX19").Total = UMAS * CDbl(.Item("19").Cap2)
                            .Item("PGR1").Total = .Item("PGR1").Total + (CDbl(.Item("19").Total) - (UMAS * CDbl(.Item("19").Cap2)))

                            .Item("19").Exento = UMAS * CDbl(.Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = CDbl(.Item("19").Total)
                            .Item("19").Exento = CDbl(.Item("19").Total)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                        End If
                    ElseIf CDbl(.Item("19").Cap1) <> 0 Then


                        ' A code is excluded only where it stands whole between commas in the
                        ' parameter text, so a blank code is never excluded. On exclusion only
                        ' Capturado is cleared; Total, EX19, Exento and Gravado keep their prior
                        ' values.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker whose first or second rest day is Sunday is excluded the same
                        ' way, matched on the trimmed text DOMINGO.
                        If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same formula and exempt split as the Cap2 path, with Cap1 as the count.
                        .Item("19").Total = (CDbl(.Item("19").Cap1) * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)

                        UMAS = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > (UMAS * CDbl(.Item("19").Cap1)) Then

                            .Item("EX19").Total = UMAS * CDbl(.Item("19").Cap1)
                            .Item("PGR1").Total = .Item("PGR1").Total + (CDbl(.Item("19").Total) - (UMAS * CDbl(.Item("19").Cap1)))
                            .Item("19").Exento = UMAS * CDbl(.Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = CDbl(.Item("19").Total)
                            .Item("19").Exento = CDbl(.Item("19").Total)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out proportional vacation pay, concept 20A. A captured entry is used as days times
    ''' daily pay (Cap1) or as an amount (Cap2). Otherwise a settlement whose key is not F09 accrues
    ''' PrestacionVacaciones / 365 days for each day since the last anniversary, while F09 reads a
    ''' day count from mFINIQUITO.FactoresDiferentes by whole years of service. The day count ends
    ''' in 20A.Cap1, which is copied to DVAC and, when concept 21 has no entry of its own, to
    ''' 21.Cap1.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try
                If .Item("20A").Capturado Then
                    If CDbl(.Item("20A").Cap1) <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    ' In the captured path the whole amount is taxable and added to PGR1.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then 'Finiquito normal
                        ' Concept 21 is cleared here so that the copy at the end of the method
                        ' hands it the freshly computed days.
                        .Item("21").Cap1 = 0
                        .Item("21").Capturado = False
                        Dim NumDiasVac As Double = 0

                        ' fnUltimoAniversario works from the hire date; if the end date falls
                        ' before the date it returns, the start moves back one year so the count
                        ' below begins at an anniversary that is not after the end date.
                        Dim ultimoAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        'Si la fechabaja es menor que la fecha del ultimo aniversario.
                        If mFINIQUITO.FechaBaja < ultimoAniversario Then
                            ultimoAniversario = DateAdd(DateInterval.Year, -1, ultimoAniversario)
                        End If

                        'Calculamos la diferencia de días laborados, apartir del último aniversario.
                        Dim DiferenciaDias As Integer
                        ' Inclusive count: an anniversary of 1 March and an end date of 30 March
                        ' give 29 + 1 = 30 days.
                        DiferenciaDias = DateDiff(DateInterval.Day, ultimoAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1

                        ' Daily accrual of vacation days. With 12 days a year and 30 days counted:
                        ' 12 / 365 * 30 = 0.986 days, and at a daily pay of 400 that is 394.52.
                        Dim diaVacaciones As Double = TRABAJADOR.PrestacionVacaciones / 365
                        Dim NumVacaciones As Double = NumDiasVac
                        NumVacaciones += (diaVacaciones * DiferenciaDias)

                        Dim TOTALFINIQUITO As Double = NumVacaciones * TRABAJADOR.SueldoDiario

                        Dim totalPrima As Double
                        totalPrima = .Item("20A").Total * (TRABAJADOR.PrestacionPrimaVacacional / 100)

                        ' Cap1 keeps the fractional day count for DVAC and concept 21.
                        .Item("20A").Cap1 = NumVacaciones
                        .Item("20A").Total = TOTALFINIQUITO
                        ' This path is fully taxable and adds its amount to PGR1.
                        .Item("PGR1").Total = .Item("PGR1").Total + TOTALFINIQUITO
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        'FINIQUITO ANUAL-INICIAL
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        .Item("21").Cap1 = 0
                        .Item("21").Capturado = False
                        Dim diferenciaAnios As Integer
                        ' Inclusive days of service from hire to end date, turned into whole years
                        ' below.
                        diferenciaAnios = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        ' Integer division keeps whole years only, so 547 and 548 inclusive days
                        ' both give 1.
                        diferenciaAnios = diferenciaAnios \ 365
                        diferenciaAnios = Convert.ToInt32(Decimal.Truncate(diferenciaAnios))
                        ' Fewer than 365 days still counts as 1 year, so the table lookup never
                        ' asks for year 0.
                        diferenciaAnios = IIf(diferenciaAnios <= 0, 1, diferenciaAnios)

                        Dim numVacaciones As Double = 0

                        'Leemos la tabla tmp_Factores para obtener los días correspondiente de vacaciones dependiendo los años laborados
                        Dim DtTablaFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", diferenciaAnios)
                        'Verificamos que se encontraron datos
                        If DtTablaFactores IsNot Nothing Then
                            'Obtenemos la primer fila, para poder verificar si existe uan columna con el nombre de VACACIONES_DIF
                            Dim Rw As DataRow = DtTablaFactores.Rows(0) 'Obtemos la primer fila
                            'Valor en la columna de VACACIONES_DIF
                            numVacaciones = IIf(Not IsDBNull(Rw("VACACIONES_DIF")), Rw("VACACIONES_DIF"), 0)

                        End If

                        ' When FactoresDiferentes returns no table, numVacaciones stays 0 and the
                        ' concept is zero. This branch sets Exento and Gravado but does not add to
                        ' PGR1.
                        .Item("20A").Cap1 = numVacaciones
                        .Item("20A").Total = numVacaciones * TRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If

                ' Runs after every path, including the captured one; a captured amount in Cap2
                ' with Cap1 at 0 leaves DVAC at 0.
                mCONCEPTOS("DVAC").Total = .Item("20A").Cap1
                ' Concept 21 receives the vacation days and is flagged captured only when it has
                ' no Cap3 and no capture of its own. After the non-captured paths it was just
                ' cleared, so this always applies there, which sends p_21_PRIMA_VACACIONAL_FIN_
                ' into its captured path with these days.
                If mCONCEPTOS("21").Cap3 = 0 And mCONCEPTOS("21").Capturado = False Then
                    If mCONCEPTOS("21").Cap1 = 0 And mCONCEPTOS("21").Capturado = False Then
                        mCONCEPTOS("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS("21").Capturado = True
                    End If
                End If


            Catch ex As Exception
                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays out the remaining vacation balance, concept 20B, as balance days times daily pay, fully
    ''' taxable. The days come from Cap1 when captured or, when the settlement's PagaVac is SI, from
    ''' the first row for the worker's key in MOD_TABLAS.gdtVACACIONESSALDOS; otherwise they are 0.
    ''' Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'Liq. Saldo Vacaciones
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim FINIQUITO As CLS_FINIQUITO = mFINIQUITO
                ' SaldoVac, prestacionVac and DuracionVac are Integers, so a fractional balance or
                ' Cap1 is rounded on assignment with banker's rounding: 2.5 becomes 2 and 3.5
                ' becomes 4.
                Dim SaldoVac As Integer = 0
                Dim prestacionVac As Integer = 0

                Dim drVAC1() As DataRow
                Dim DuracionVac As Integer = 0

                If .Item("20B").Capturado Then
                    ' A captured balance keeps only Cap1; Cap2 and Cap3 are overwritten with 0
                    ' below because prestacionVac and DuracionVac stay 0 in this path.
                    SaldoVac = .Item("20B").Cap1
                Else
                    If FINIQUITO.PagaVac = "SI" Then
                        drVAC1 = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & FINIQUITO.ClaveTrabajador & "'")
                        ' No matching row leaves all three values at 0, so the concept pays
                        ' nothing.
                        If drVAC1.Length > 0 Then
                            SaldoVac = drVAC1(0)("SALDO")
                            prestacionVac = drVAC1(0)("PRESTACION")
                            DuracionVac = drVAC1(0)("DURACION")

                            .Item("20B").Cap1 = SaldoVac
                            .Item("20B").Cap2 = prestacionVac
                            .Item("20B").Cap3 = DuracionVac
                        End If
                    End If

                End If

                ' Written in every path so Cap1, Cap2 and Cap3 match the values used for the
                ' total.
                .Item("20B").Cap1 = SaldoVac
                .Item("20B").Cap2 = prestacionVac
                .Item("20B").Cap3 = DuracionVac

                .Item("20B").Total = SaldoVac * TRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the captured and the proportional holiday premium for concept 21.
    ''' p_20A_VacacionesProporcion runs first in ProcesarCalculoFiniquito and may have set 21.Cap1
    ''' and Capturado, which routes the work to p_21_PRIMA_VACACIONAL_CAPTURADA_.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'PRIMA VACACIONAL - FINIQUITOS
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' A nonzero Cap3 alone also selects the captured calculation.
            If CONCEPTOS("21").Capturado = True Or CONCEPTOS("21").Cap3 <> 0 Then
                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            Else
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the settlement Christmas bonus, concept 30, then splits it against an exempt limit
    ''' of 30 daily bases reduced by the exempt bonus already paid this year. Captured entries use
    ''' Cap1 or Cap2 as the amount. Otherwise a settlement not keyed F09 accrues PrestacionAguinaldo
    ''' / 365 days per day of this year's span less absences, while F09 reads a day count by whole
    ''' years of service from FactoresDiferentes. The taxable part is not added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'Aguinaldo
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

                If .Item("30").Capturado Then
                    If CDbl(.Item("30").Cap1) <> 0 Then
                        ' Cap1 is taken as the amount itself, not multiplied by the daily pay.
                        .Item("30").Total = .Item("30").Cap1 'Si esta capturado el factor
                    ElseIf CDbl(.Item("30").Cap2) <> 0 Then
                        .Item("30").Total = .Item("30").Cap2 'Si esta capturado el Total
                    Else
                        .Item("30").Total = 0 'No esta capturado
                    End If

                Else

                    'Calculamos el aguinaldo proporcional por diferencia de dias.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then 'Finiquito normal

                        'Obtenemos el primer día del año.
                        Dim primerDia As Date = CDate("01/01/" + mFINIQUITO.FechaBaja.Year.ToString)

                        'Verificaciones
                        'Si la fecha del primer dia es mayor o igual que la fecha de ingreso 
                        If mFINIQUITO.FechaIngreso >= primerDia Then
                            'Establecemos que el primer dia es igual a la fecha de ingreso
                            primerDia = mFINIQUITO.FechaIngreso
                        End If

                        Dim filtro As String
                        Dim Ausentismos() As DataRow

                        ' Stays 0 when the worker has no absence table, so every calendar day in
                        ' the span counts.
                        Dim numAusentismos As Integer = 0

                        ' Obtenemos la tabla de ausentismos
                        Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos()
                        ' Schema: 'CVE_PAIS CVE_ZONA CVE_AUSENT FEC_INI_AUS FEC_FIN_AUS

                        If dtAusentismos IsNot Nothing Then
                            ' Counts absence rows of type F, P, X or S dated from the span start
                            ' to the end date; each matching row takes one day off. Dates go
                            ' between # signs in MM/dd/yyyy form because DataTable filter
                            ' expressions read # dates in that order.
                            filtro = "(fecha_ausentismo>=#" & Format(primerDia, "MM/dd/yyyy") & _
                            "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & _
                            "#) AND (tipo_ausentismo IN ('F','P','X','S'))"


                            Ausentismos = dtAusentismos.Select(filtro)
                            numAusentismos = Ausentismos.Length

                        End If



                        ' Counts inclusive days from the first day of the end date's year, or
                        ' from the hire date if that is later, up to the end
                        ' date, minus the absences. Example: a 90-day span with 2 absences gives
                        ' 88. With 15 days a year and a daily pay of 400 that is 15 / 365 * 88 =
                        ' 3.62 days, or 1446.58.
                        Dim DiferenciaDias As Integer = DateDiff(DateInterval.Day, primerDia, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1 - numAusentismos

                        'Calculamos el aguinaldo por cada día de diferencia.
                        Dim DiasAguinaldoYear As Double = TRABAJADOR.PrestacionAguinaldo / 365
                        Dim AguinaldoDispersado As Integer = DiferenciaDias
                        'Calculamos el Aguinaldo Proporcional en relación al sueldo diario
                        Dim MontoAguinaldoProporcional As Double = DiasAguinaldoYear * AguinaldoDispersado * TRABAJADOR.SueldoDiario

                        ' Cap1 keeps the accrued days and Total their value at the daily pay.
                        .Item("30").Cap1 = DiasAguinaldoYear * AguinaldoDispersado
                        .Item("30").Total = MontoAguinaldoProporcional

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        Dim diferenciaAnios As Integer
                        diferenciaAnios = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday) + 1
                        ' Same as in p_20A_VacacionesProporcion: whole years only, so 548
                        ' inclusive days counts as 1 year.
                        diferenciaAnios = diferenciaAnios \ 365
                        diferenciaAnios = Convert.ToInt32(Decimal.Truncate(diferenciaAnios))
                        diferenciaAnios = IIf(diferenciaAnios <= 0, 1, diferenciaAnios)

                        Dim numAguinaldo = 0

                        'Leemos la tabla tmp_Factores para obtener los días correspondiente de aguinaldo dependiendo los años laborados
                        Dim DtTablaFactores As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", diferenciaAnios)
                        'Verificamos que se encontraron datos
                        If DtTablaFactores IsNot Nothing Then
                            ' Only the first row of the lookup is read; a table with no rows makes
                            ' Rows(0) raise an error, which the Catch shows, and the exempt split
                            ' below is then skipped.
                            Dim Rw As DataRow = DtTablaFactores.Rows(0) 'Obtemos la primer fila
                            'Valor en la columna de AGUINALDO_DIF
                            numAguinaldo = IIf(Not IsDBNull(Rw("AGUINALDO_DIF")), Rw("AGUINALDO_DIF"), 0)


                        End If
                        ' With no table, numAguinaldo stays 0 and so does the bonus.
                        .Item("30").Cap1 = numAguinaldo
                        .Item("30").Total = numAguinaldo * TRABAJADOR.SueldoDiario

                    End If
                End If

                ' The yearly exempt limit is 30 daily bases, UMA or minimum wage by Exento_UMA,
                ' less the EX30 amount accumulated this year in mANUALES. With a base of 100 that
                ' is 3000; if 1000 was already exempt this year, 2000 remain.
                Dim ExentoUmap As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ExentoUmap = ExentoUmap - mANUALES("EX30").AcumuladoAnual


                ' A limit already used up is floored at 0 instead of going negative.
                ExentoUmap = IIf(ExentoUmap < 0, 0, ExentoUmap)

                ' With 2000 remaining: a bonus of 2500 gives 2000 exempt and 500 taxable; a bonus
                ' of 1500 is fully exempt; with nothing remaining the whole bonus is taxable.
                If .Item("30").Total > ExentoUmap And ExentoUmap > 0 Then

                    .Item("EX30").Total = ExentoUmap
                    .Item("30").Exento = ExentoUmap
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total < ExentoUmap And ExentoUmap > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf ExentoUmap = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the indemnity, concept 32. A captured entry gives days times pay in Cap1 or an
    ''' amount in Cap2 or Cap3. Otherwise the settlement record supplies the first nonzero of
    ''' AntiguedadMonto, IndemnizacionMeses (30 days each), IndeminizacionDias and AntiguedadDias,
    ''' and Cap1 is set to the matching day count. A settlement keyed F05 always takes the derived
    ''' path and uses Cap3 as the daily rate instead of the worker's daily pay. No exempt split is
    ''' done here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'Indemnizacion 
        Try
            With mCONCEPTOS("32")
                ' ClaveFiniquito is compared without trimming here, unlike the F09 checks
                ' elsewhere in this class.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If CDbl(.Cap1) <> 0 Then
                        .Total = CDbl(.Cap1) * mTRABAJADOR.SueldoDiario 'Si esta capturado el factor
                    ElseIf CDbl(.Cap2) <> 0 Then
                        .Total = CDbl(.Cap2) 'Si esta capturado el Total
                    ElseIf CDbl(.Cap3) <> 0 Then
                        .Total = CDbl(.Cap3) 'Si esta capturado el Total
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then

                        ' When all four fields are zero, Cap1 and Total keep their prior values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' The day count is derived back from the amount: 12000 at a daily pay
                            ' of 400 gives 30 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario 'Si esta capturado el factor
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' Months become 30-day blocks: 3 months at 400 a day give Cap1 = 90
                            ' and Total = 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario 'Si esta capturado el Total
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario 'Si esta capturado el Factor
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' For F05 the rate in Cap3 replaces the daily pay in each formula, so
                            ' Cap3 has to hold a daily amount before this step runs.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / CDbl(.Cap3)
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * CDbl(.Cap3)
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * CDbl(.Cap3) 'Si esta capturado el Total
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * CDbl(.Cap3) 'Si esta capturado el Factor
                        End If
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out concept 32A from a year count: the captured Cap1 (with Cap2 as the amount) or the
    ''' settlement's AntiguedadDias over 365. When the years are positive and the settlement key is
    ''' F03 or the worker's Antiguedad is 15 or more, Cap1 and Total are recomputed from the daily
    ''' pay, replacing a captured amount. The concept ends fully taxable.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'Indemnizacion por cada año de servicios
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim FINIQUITO As CLS_FINIQUITO = mFINIQUITO

            Dim Salario As Double


            Salario = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '---------------------------------
            Dim anios As Double
            If mCONCEPTOS("32A").Capturado Then
                anios = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                ' Derived years round up to the next whole year once the fraction reaches 0.49; a
                ' smaller fraction is kept. 912 days give 2.499, which becomes 3; 800 days give
                ' 2.19, which stays 2.19.
                anios = mFINIQUITO.AntiguedadDias
                anios = anios / 365
                If anios - Decimal.Truncate(anios) >= 0.49 Then
                    anios = Decimal.Add(Decimal.Truncate(anios), 1)
                Else
                    anios = mFINIQUITO.AntiguedadDias / 365
                End If
            End If

            ' Zero or negative years leave Cap1 and Total as they were.
            If anios > 0 Then

                If FINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS("32A").Cap1 = anios * (TRABAJADOR.Antiguedad * 365)

                    mCONCEPTOS("32A").Total = (TRABAJADOR.SueldoDiario) * (mCONCEPTOS("32A").Cap1)
                End If

                ' Both conditions use the same formula, so meeting both gives the same result.
                If TRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = anios * (TRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = (TRABAJADOR.SueldoDiario) * (mCONCEPTOS("32A").Cap1)
                End If

            End If


            mCONCEPTOS("32A").Exento = 0
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B only takes a captured amount from Cap1; without a capture its Total is left
    ''' unchanged.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Gratificación en Retiro
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1 'Si esta capturado el Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out the seniority premium, concept 33, with the daily rate capped at twice a daily
    ''' base (UMA when AplicaUma is SI, otherwise the minimum wage). A captured Cap1 is a day count
    ''' at that capped rate and Cap2 an amount. Without a capture, the premium days in
    ''' mFINIQUITO.PrimaAntiguedad are paid per year of mFINIQUITO.Antiguedad, but only for a
    ''' settlement keyed F03 or a worker whose Antiguedad is 15 or more; otherwise the concept keeps
    ''' its prior value.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        'Prima Antiguadad
        Try

            Dim Salario As Double = IIf(CStr(mCONCEPTOS("33").AplicaUma) = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS("33")
                If .Capturado Then
                    If CDbl(.Cap1) <> 0 Then
                        ' With a base of 100 the cap is 200 a day: a worker earning 300 is paid
                        ' 200 per captured day, while one earning 150 is paid 150.
                        If mTRABAJADOR.SueldoDiario > Salario * 2 Then
                            .Total = .Cap1 * (Salario * 2) 'Si esta capturado el Factor
                        Else
                            .Total = CDbl(.Cap1) * mTRABAJADOR.SueldoDiario 'Si esta capturado el Factor
                        End If

                    ElseIf CDbl(.Cap2) <> 0 Then
                        .Total = .Cap2 'Si esta capturado el Total
                    Else
                        .Total = 0
                    End If

                Else
                    Dim Antig As Double

                    If mFINIQUITO.ClaveFiniquito = "F03" Then

                        Antig = mFINIQUITO.Antiguedad
                        ' Years round up once the fraction reaches 0.49 and are truncated
                        ' otherwise: 4.6 gives 5 and 4.3 gives 4. With 12 premium days a year and
                        ' a capped rate of 200, 5 years give 200 * 12 * 5 = 12000.
                        If Antig - Decimal.Truncate(Antig) >= 0.49 Then
                            Antig = Decimal.Add(Decimal.Truncate(Antig), 1)
                        Else
                            Antig = Decimal.Truncate(Antig)

                        End If

                        If mTRABAJADOR.SueldoDiario > Salario * 2 Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad 'Factor
                            .Total = Salario * 2 * mFINIQUITO.PrimaAntiguedad * Antig
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad 'Factor
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig
                        End If
                    End If

                    ' Repeats the F03 calculation with the same inputs, so a settlement that meets
                    ' both conditions gets the same figures.
                    If mTRABAJADOR.Antiguedad >= 15 Then

                        Antig = mFINIQUITO.Antiguedad
                        If Antig - Decimal.Truncate(Antig) >= 0.49 Then
                            Antig = Decimal.Add(Decimal.Truncate(Antig), 1)
                        Else
                            Antig = Decimal.Truncate(Antig)
                        End If

                        If mTRABAJADOR.SueldoDiario > Salario * 2 Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad 'Factor
                            .Total = Salario * 2 * mFINIQUITO.PrimaAntiguedad * Antig
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad 'Factor
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antig
                        End If

                    End If


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B takes a captured amount from Cap1; whatever its Total holds afterwards, captured
    ''' or not, is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Prima de Puntualidad pagada proporcional - Finiquitos
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = CDbl(.Item("40B").Cap1) 'Si esta capturado el Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, 41A takes Cap2 when nonzero, otherwise Cap1, as its amount and copies it to
    ''' 53E. Whatever its Total then holds is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Prima de asistencia Proporcional - Finiquitos
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If CDbl(.Item("41A").Cap2) <> 0 Then
                        .Item("41A").Total = CDbl(.Item("41A").Cap2) 'Si esta capturado el Total
                    Else
                        .Item("41A").Total = CDbl(.Item("41A").Cap1) 'Si esta capturado el Total
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41C pays Cap1 days at the daily pay and, when captured, writes the same amount into
    ''' 40B as fully taxable. In ProcesarCalculoFiniquito this runs after
    ''' p_40B_PREMIO_PUNTUALIDAD_A_FIN_, which has already added the earlier 40B total to PGR1; here
    ''' only 41C's Total is added.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Prima de Asistencia Centro de Servicio - Finiquitos
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * Trabajador.SueldoDiario 'Si esta capturado el Total
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund, concept 44, entirely as exempt. A capture uses the first
    ''' nonzero of Cap1, Cap2 and Cap3. Otherwise the balance of saldo 54 is taken and the current
    ''' contribution in concept 42 is added. EX44 is assigned here and increased by
    ''' p_44A_LiquidacionFondoAhorroEmpresa, so this method has to run before that one.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Liquidación del Fondo de Ahorro
        Try
            With mCONCEPTOS
                'L_FOND
                'L_DEPF
                'L_RETF
                'L_PRESF
                With .Item("44")
                    If .Capturado Then
                        If CDbl(.Cap1) <> 0 Then
                            .Total = CDbl(.Cap1) 'Si esta capturado el Total
                        ElseIf CDbl(.Cap2) <> 0 Then
                            .Total = CDbl(.Cap2) 'Si esta capturado el Total
                        ElseIf CDbl(.Cap3) <> 0 Then
                            .Total = CDbl(.Cap3) 'Si esta capturado el Total
                        Else
                            .Total = 0
                        End If
                        .Exento = .Total
                        mCONCEPTOS("EX44").Total = .Exento
                    Else
                        ' Without a 54 balance, concept 42 is added to whatever Total and Exento
                        ' already held.
                        If mSALDOS("54") IsNot Nothing Then
                            .Total = mSALDOS("54").Saldo
                            .Exento = mSALDOS("54").Saldo
                        End If
                        .Total = .Total + (mCONCEPTOS("42").Total)
                        .Exento = .Exento + (mCONCEPTOS("42").Total)
                        mCONCEPTOS("EX44").Total = .Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for the company's share, using saldo 54A and
    ''' adding concept 42 again; it adds to EX44 instead of replacing it, so EX44 ends as the sum of
    ''' both exempt amounts.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Liquidación del Fondo de Ahorro de la Empresa
        Try
            With mCONCEPTOS
                'L_FOND
                'L_DEPE
                'L_RETE
                'L_PREE
                With .Item("44A")
                    If .Capturado Then
                        If CDbl(.Cap1) <> 0 Then
                            .Total = CDbl(.Cap1) 'Si esta capturado el Total
                        ElseIf CDbl(.Cap2) <> 0 Then
                            .Total = CDbl(.Cap2) 'Si esta capturado el Total
                        ElseIf CDbl(.Cap3) <> 0 Then
                            .Total = CDbl(.Cap3) 'Si esta capturado el Total
                        Else
                            .Total = 0
                        End If
                        .Exento = .Total
                        mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + .Exento
                    Else
                        If mSALDOS("54A") IsNot Nothing Then
                            .Total = mSALDOS("54A").Saldo
                            .Exento = mSALDOS("54A").Saldo
                        End If
                        .Total = .Total + (mCONCEPTOS("42").Total)
                        .Exento = .Exento + (mCONCEPTOS("42").Total)
                        mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + .Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out meal vouchers, concept 45, and mirrors them into concept 49 with its exempt split.
    ''' Days come from DNOM or DVIG plus SEPD and DPEND. A captured Cap1 amount is treated as fully
    ''' exempt; otherwise the amount is daily pay times days times a voucher rate chosen by worker
    ''' type, and only one daily base per day is exempt.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'vales despensa
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtTrab As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            Dim dtvigentemesactual As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
            ' DiasTrabajados is an Integer, so fractional day counts are rounded when assigned.
            Dim DiasTrabajados As Integer
            Dim BaseExento As Double

            ' DNOM is used whenever it is nonzero and DVIG only when DNOM is zero; with both at
            ' zero the count starts at 0.
            If CONCEPTOS("DVIG").Total <> 0 And CONCEPTOS("DNOM").Total = 0 Then
                DiasTrabajados = CONCEPTOS("DVIG").Total
            ElseIf CONCEPTOS("DVIG").Total = 0 And CONCEPTOS("DNOM").Total <> 0 Then
                DiasTrabajados = CONCEPTOS("DNOM").Total
            ElseIf CONCEPTOS("DVIG").Total <> 0 And CONCEPTOS("DNOM").Total <> 0 Then
                DiasTrabajados = CONCEPTOS("DNOM").Total
            End If

            'Aquí se va sumando conceptos que en alguna parte ya contiene DV
            DiasTrabajados = DiasTrabajados + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total


            Dim Salario As Double
            Salario = IIf(CONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

            ' The exempt base is one daily base per day: a base of 100 and 15 days give 1500.
            BaseExento = (Salario / 30) * DiasTrabajados
            Dim importevales As Double = 0
            CONCEPTOS("45").Total = importevales
            If CONCEPTOS("45").Capturado Then
                importevales = CONCEPTOS("45").Cap1
                CONCEPTOS("45").Total = importevales
                CONCEPTOS("49").Total = CONCEPTOS("45").Total
                CONCEPTOS("EX49").Total = importevales
                CONCEPTOS("49").Exento = importevales
                CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
            Else
                Dim ValeMensualTrab As Double
                ' A worker type starting with S uses ValesDespensaSp, any other type
                ' ValesDespensaCp.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ValeMensualTrab = gPARAMS02.ValesDespensaSp
                Else
                    ValeMensualTrab = gPARAMS02.ValesDespensaCp
                End If

                ' The rate multiplies pay, so it acts as a fraction: 400 a day, 15 days and a rate
                ' of 0.1 give 600.
                importevales = TRABAJADOR.SueldoDiario * DiasTrabajados * ValeMensualTrab

                CONCEPTOS("45").Total = importevales
                ' Continuing with a limit of 1500: 600 is fully exempt; at 1200 a day the amount
                ' is 1800, so 1500 is exempt and 300 taxable.
                Dim MontoExento As Double = IIf(CONCEPTOS("45").Total <= BaseExento, CONCEPTOS("45").Total, BaseExento)
                CONCEPTOS("49").Total = CONCEPTOS("45").Total
                CONCEPTOS("EX49").Total = MontoExento
                CONCEPTOS("49").Exento = MontoExento
                CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works out the voucher complement, concept 45A, only from a capture: Cap2 as an amount, or
    ''' Cap1 as a monthly amount prorated over 30 days by the days in force this period and capped
    ''' at 30 daily bases rounded to whole units. Without a capture the concept is 0. Its Total is
    ''' added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'COMPLEMENTO VALES - FINIQUITOS
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO

            CONCEPTOS("45A").Total = 0

            TRABAJADOR.LoadKardexBasico()

            Dim DiasMes As Double

            DiasMes = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            'Aquí se esta actualizando la cuenta -> (Dias Trabajados=Vacaciones + (Días Nomina + Días de vacaciones - ausentismo + incapacidades) + Días Pendientes do y j))
            Dim Dias_Vig_Ano As Double = 0
            ' Days in force are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO, so
            ' p_20A_VacacionesProporcion must have set DVAC before this runs.
            Dias_Vig_Ano = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total


            Dias_Vig_Ano = Dias_Vig_Ano - CONCEPTOS("DAUS").Total
            Dias_Vig_Ano = Dias_Vig_Ano + CONCEPTOS("DIASO").Total

            Dim Dias_Vig_Ano_Acum As Double = 0
            Dias_Vig_Ano_Acum = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual

            Dias_Vig_Ano_Acum = Dias_Vig_Ano_Acum - ANUALES("DAUS").AcumuladoMensual
            Dias_Vig_Ano_Acum = Dias_Vig_Ano_Acum + ANUALES("DIASO").AcumuladoMensual

            ' The limit is 30 daily bases rounded to whole units: a base of 103.74 gives 3112.2,
            ' which becomes 3112.
            Dim Limite As Double = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

            Limite = System.Math.Round(Limite, 0)


            If CONCEPTOS("45A").Capturado Then
                If CONCEPTOS("45A").Cap2 <> 0 Then
                    CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap2 'Si esta capturado el Total
                Else
                    ' A Cap1 of 900 with 20 days gives 900 / 30 * 20 = 600, below the limit. An
                    ' amount in Cap2 is not capped.
                    CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30) * Dias_Vig_Ano 'Si esta capturado el Total
                    If CONCEPTOS("45A").Total > Limite Then CONCEPTOS("45A").Total = Limite
                End If
            End If

            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + CONCEPTOS("45A").Total
            CONCEPTOS("45A").Exento = 0
            CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the savings box, concept 49Y: the first nonzero capture or else the balance of saldo
    ''' 64. With no capture and no saldo 64 entry, Total is left as it was.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Y")
                If .Capturado Then
                    If CDbl(.Cap1) <> 0 Then
                        .Total = CDbl(.Cap1) 'Si esta capturado el Total
                    ElseIf CDbl(.Cap2) <> 0 Then
                        .Total = CDbl(.Cap2) 'Si esta capturado el Total
                    ElseIf CDbl(.Cap3) <> 0 Then
                        .Total = CDbl(.Cap3) 'Si esta capturado el Total
                    Else
                        .Total = 0
                    End If
                Else
                    'L_CAFO
                    'L_DEPC
                    'L_RETC
                    'L_PREC
                    If mSALDOS("64") IsNot Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z only takes a captured amount, the first nonzero of Cap1, Cap2 and Cap3; without
    ''' a capture its Total is left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("49Z")
                If .Capturado Then
                    If CDbl(.Cap1) <> 0 Then
                        .Total = CDbl(.Cap1) 'Si esta capturado el Total
                    ElseIf CDbl(.Cap2) <> 0 Then
                        .Total = CDbl(.Cap2) 'Si esta capturado el Total
                    ElseIf CDbl(.Cap3) <> 0 Then
                        .Total = CDbl(.Cap3) 'Si esta capturado el Total
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the settlement tax to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC with the collections
    ''' and the subsidy flag; ProcesarCalculoFiniquito calls it after the earnings totals.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        'Calculadora de ISPT Al finiquito
        Try
            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 53 takes Cap1 when captured, otherwise the voucher amount in concept 45 floored at
    ''' 0, so p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'VALES DESPENSA
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1 'Si esta capturado el Total
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                    'L_VALE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund return, concept 54B: a capture uses the first nonzero Cap; otherwise the worker
    ''' and company balances plus twice the current contribution 42, less what 54B already paid this
    ''' year. Example: 5000 + 5000 + 2 * 200 - 1000 = 9400. Without a 54 balance Total is left as it
    ''' was.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'DEVOLUCIÓN FONDO DE AHORRO
        Try
            Dim EXANUAL54B As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS("54B")
                If .Capturado Then
                    If CDbl(.Cap1) <> 0 Then
                        .Total = .Cap1 'Si esta capturado el Total
                    ElseIf CDbl(.Cap2) <> 0 Then
                        .Total = .Cap2 'Si esta capturado el Total
                    ElseIf CDbl(.Cap3) <> 0 Then
                        .Total = .Cap3 'Si esta capturado el Total
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS("42").Total * 2) - EXANUAL54B
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'CUOTA SINDICAL
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Salario As Double
            Salario = IIf(CONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            CONCEPTOS("58").Total = 0
            ' Total was just reset, so without a capture and with DVIG at zero the concept stays
            ' 0.
            If CONCEPTOS("58").Capturado Then
                CONCEPTOS("58").Total = CONCEPTOS("58").Cap1
            Else
                If CONCEPTOS("DVIG").Total <> 0 Then
                    ' And binds tighter than Or, so this reads as (category S, a nonzero
                    ' CuotaSindicalMonto and a company outside 001, 002, 003, 004, 006, 012 and
                    ' 009) or (company 005 with a branch other than 005). The second half alone
                    ' grants the flat amount, whatever the category.
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (TRABAJADOR.ClaveCompania.Trim <> "001") And _
                    (TRABAJADOR.ClaveCompania.Trim <> "002") And (TRABAJADOR.ClaveCompania.Trim <> "003") And (TRABAJADOR.ClaveCompania.Trim <> "004") And _
                    (TRABAJADOR.ClaveCompania.Trim <> "006") And (TRABAJADOR.ClaveCompania.Trim <> "012") And (TRABAJADOR.ClaveCompania.Trim <> "009") Or _
                    (TRABAJADOR.ClaveCompania.Trim = "005") And (TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then 'SINDICALIZADOS
                        'CUOTA SINDICAL S/ SUELDO BASE
                        If TRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' Three percent of daily pay per payroll day: 400 * 0.03 * 15 = 180.
                            CONCEPTOS("58").Total = (TRABAJADOR.SueldoDiario * 0.03) * CONCEPTOS("DNOM").Total
                        End If

                        'CUOTA SINDICAL
                        If (TRABAJADOR.ClaveCompania.Trim = "009") And CONCEPTOS("DNOM").Total > 0 Then
                            ' Twice the flat amount less what concept 58A has accumulated this
                            ' month in mANUALES.
                            CONCEPTOS("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - ANUALES("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance deduction, concept 58A, for category S workers of companies 009 or 012 with
    ''' at least one payroll day. A capture uses Cap1; otherwise the month is topped up to 69, so
    ''' with 40 already deducted this month the Total is 29. At 69 or more the Total is left as it
    ''' was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Seguro de Vida
        'No es remunerativo
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            'Descuento Seguro de Vida
            If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") _
                    AndAlso (TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS("DNOM").Total >= 1) Then

                If CONCEPTOS("58A").Capturado Then
                    CONCEPTOS("58A").Total = CONCEPTOS("58A").Cap1

                ElseIf ANUALES("58A").AcumuladoMensual < 69 Then
                    CONCEPTOS("58A").Total = 69 - ANUALES("58A").AcumuladoMensual

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as d_58A_SEGURO_VIDA_CROC_FIN_ for concept 58B with a monthly target of 5: 3
    ''' already deducted gives 2.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'OTROS DESCUENTOS SINDICAL
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            'Descuento Sindical
            If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") _
                    AndAlso (TRABAJADOR.CategoriaFactor.Trim = "S" And CONCEPTOS("DNOM").Total >= 1) Then

                If CONCEPTOS("58B").Capturado Then
                    CONCEPTOS("58B").Total = CONCEPTOS("58B").Cap1

                ElseIf ANUALES("58B").AcumuladoMensual < 5 Then
                    CONCEPTOS("58B").Total = 5 - ANUALES("58B").AcumuladoMensual

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance, concept 66, charged only when concept 56 is nonzero; otherwise it is 0. A
    ''' capture uses the first nonzero Cap, or 0. Without one, the bimonthly policy amount is topped
    ''' up: a policy of 15 with 10 already deducted this bimester gives 5, and 15 or more gives 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'SEGURO DE VIVIENDA
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            'Uso del seguro infonavit
            If CONCEPTOS("56").Total <> 0 Then 'Pagar si tiene infonavit
                If CONCEPTOS("66").Capturado Then
                    If CDbl(CONCEPTOS("66").Cap1) <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1 'Si esta capturado el Total
                    ElseIf CDbl(CONCEPTOS("66").Cap2) <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap2 'Si esta capturado el Total
                    ElseIf CDbl(CONCEPTOS("66").Cap3) <> 0 Then
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap3 'Si esta capturado el Total
                    Else
                        'L_SEIN
                        CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                    End If
                Else
                    If ANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES("66").AcumuladoBimestral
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
    ''' Concept 99 only takes a captured Cap1; without a capture its Total is left unchanged.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SOBRE GIRO
        Try
            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1 'Si esta capturado el Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function

    ' 30/MARZO/2010
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS INCAPACIDAD
        'incapacidadenfermedadgeneral - begin
        Try
            ' Counts incapacity days, DINCAP, as absence rows of type I. The window is the
            ' period's cut dates when TipoCorteIncapacidades is A, otherwise its start and end
            ' dates. A captured Cap1 replaces the count.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim filtro As String
            Dim ausentismos() As DataRow
            Dim numAusentimos As Integer = 0

            Dim FechaCorteInico As Date
            Dim FechaCorteFin As Date

            If CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaCorteInico = PERIODO.FechaCorteInicial
                    FechaCorteFin = PERIODO.FechaCorteFinal
                Else
                    FechaCorteInico = PERIODO.FechaInicial
                    FechaCorteFin = PERIODO.FechaFinal
                End If

                ' When the worker's last movement falls inside the window, only absences from that
                ' date on count.
                If TRABAJADOR.FechaUltimoMov >= FechaCorteInico And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                    FechaCorteInico = TRABAJADOR.FechaUltimoMov
                End If

                ' Obtenemos la tabla de ausentismos
                Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos()
                ' Schema: 'CVE_PAIS CVE_ZONA CVE_AUSENT FEC_INI_AUS FEC_FIN_AUS

                If dtAusentismos IsNot Nothing Then
                    ' Each matching row counts as one day; with no absence table the count is 0.
                    filtro = "(fecha_ausentismo>=#" & Format(FechaCorteInico, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(FechaCorteFin, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"

                    ausentismos = dtAusentismos.Select(filtro)
                    numAusentimos = ausentismos.Length

                End If

                'DIAS INCAPACIDAD
                'incapacidadenfermedadgeneral - end
                CONCEPTOS("DINCAP").Total = numAusentimos
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DiasFaltaInjustificada
        ' DF
        Try

            ' Counts unjustified absence days, DIASF. A capture uses Cap1. Otherwise, only when
            ' gPARAMS02.PagoVigencia is NO, the count is the number of MOD_TABLAS.gdtFALTAS rows
            ' for the worker's key, stored in both Cap1 and Total; with any other PagoVigencia the
            ' concept is left as it was.
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim DiasFaltas As Integer = 0

            If CONCEPTOS("DIASF").Capturado Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then


                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then

                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal

                Else

                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal

                End If

                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If

                Dim Filtro As String

                Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "')"

                Dim Reg() As DataRow = MOD_TABLAS.gdtFALTAS.Select(Filtro)
                DiasFaltas = Reg.Length


                ' Payroll type 1 caps the count at 6: 8 rows give 6.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                    DiasFaltas = 6
                End If

                CONCEPTOS("DIASF").Cap1 = DiasFaltas
                CONCEPTOS("DIASF").Total = DiasFaltas

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Days in force, DVIG: a nonzero or captured Cap1 is used as is; otherwise the worker's
    ''' DiasTrabajados less the vacation days in DVAC. With PagoConfianza set, a worker whose type
    ''' is not SA, in a month-end period of at least 15 days with more than 15 days worked, is held
    ''' to 15 less DVAC. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try so the Catch can add the worker key to its message.
        Dim TRABAJADOR As CLS_TRABAJADORc
        'DA-1,962,3351,'Dias Trabajados Vigentes'
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'DVIG
            '15 - DIAS_VACA +  DIAS_AJUST

            With CONCEPTOS
                ' A nonzero Cap1 counts as an entry even when Capturado is false.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1

                ElseIf gPARAMS02.PagoConfianza Then

                    If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                        ' A period of 16 days, 16 days worked and 3 vacation days give 15 - 3 = 12
                        ' instead of 16 - 3 = 13.
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If

                Else
                    .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence days, DAUS, from rows of types F, I, O, P, R, S and PE between the period's
    ''' cut dates, then subtracts them from DVIG with a floor of 0: DVIG 15 and 2 absences leave 13.
    ''' DVIG must already be set, and each run subtracts again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DIAS AUSENTISMOS
        'diasausentismos - begin
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' gPARAMS02.TipoCorteAusentismo = D => Diario
            ' gPARAMS02.TipoCorteAusentismo = A => Acumulativo

            Dim FechaInicial As Date
            Dim FechaFinal As Date

            Dim Mes As Integer = PERIODO.FechaCorteFinal.Month.ToString
            Dim Año As Integer = PERIODO.FechaCorteFinal.Year.ToString

            Mes = Mes - 1
            If Mes <= 0 Then
                Mes = 12 'Era 11, Luego 12 (20/Mayo/2014)
                Año = Año - 1
            End If

            FechaInicial = "23/" & Mes & "/" & Año

            FechaFinal = "22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString


            ' Obtenemos la tabla de ausentismos
            Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos()
            ' Schema: 'CVE_PAIS CVE_ZONA CVE_AUSENT FEC_INI_AUS FEC_FIN_AUS
            Dim filtro As String
            Dim numAusentimos As Integer = 0
            Dim ausentismos() As DataRow

            If dtAusentismos IsNot Nothing Then
                ' Each matching row is one day; with no absence table DAUS becomes 0 and DVIG is
                ' unchanged.
                filtro = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                ausentismos = dtAusentismos.Select(filtro)
                numAusentimos = ausentismos.Length

            End If

            CONCEPTOS("DAUS").Total = 0

            CONCEPTOS("DAUS").Total = numAusentimos
            With CONCEPTOS("DVIG")
                .Total = .Total - CONCEPTOS("DAUS").Total
                If (.Total < 0) Then .Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Net pay TOTA = PERC - DEDU, rounded to a whole unit; the difference goes to REDO and is
    ''' added to DEDU so PERC - DEDU still equals TOTA. Example: PERC 10000 and DEDU 8765.44 give
    ''' 1234.56, then TOTA 1235, REDO -0.44 and DEDU 8765.00.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            ' Math.Round without a mode rounds halves to even, so 1234.5 becomes 1234 and REDO is
            ' 0.5.
            Dim Val01 As Double = Math.Round(CONCEPTOS("TOTA").Total, 0)
            Dim Val02 As Double = CONCEPTOS("TOTA").Total - Val01
            Val02 = Math.Round(Val02, 2)
            CONCEPTOS("REDO").Total = Val02
            CONCEPTOS("TOTA").Total = Val01
            CONCEPTOS("DEDU").Total = CONCEPTOS("DEDU").Total + CONCEPTOS("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the special exempt split of the indemnity concepts to
    ''' MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_; ProcesarCalculoFiniquito calls it after
    ''' p_32_Indemnizacion, p_32A_INDEMNIZACION_20_DIAS_AÑO_ and p_33_PRIMA_ANTIGUEDAD_ have set
    ''' their totals.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'EXENTOS INDEMNIZACION - EXENTOS ESPECIALES
        'gravado  =total - exntp
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs the whole settlement in a fixed order: day counts, earnings, the exempt indemnity
    ''' split, earnings totals, deductions including tax and social security, provisions, then final
    ''' totals. Each step catches its own errors and shows a message, so a failing step leaves its
    ''' concepts as they were and the later steps still run. A step that passes its error on (the
    ''' salary) ends the settlement, and the error is shown, then passed on to the caller.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try


            ' Day counts come first because earnings and deductions further down read them, for
            ' example DNOM, DVIG, SEPD and DPEND in p_45_ValesDespensa_FIN.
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

            ' Seventh-day days are counted only for weekly payrolls whose TipoNomina is not 6;
            ' otherwise SEPD keeps whatever it held.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '09/Jul/2015 - Reubicado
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

            ' The settlement overtime splits its exempt part against the shared ceiling and adds
            ' the rest to PGR1.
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
            ' 20A must precede 20B, 21 and the voucher complement: it sets DVAC and may flag
            ' concept 21 as captured with the vacation days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Reads 21's Capturado and Cap3 as left by p_20A_VacacionesProporcion.
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The annual exemption read here comes from mANUALES, so the EX30 accumulated before
            ' this settlement is what limits the bonus.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after the indemnity concepts 32, 32A and 33 have their totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Runs after p_40B_PREMIO_PUNTUALIDAD_A_FIN_ and overwrites 40B when 41C is captured.
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_45_ValesDespensa_FIN fills 45 and 49; d_53_VALES_DESPENSA_FIN reads 45 later in
            ' the run.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'FINIQUITOS 
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '10/Jul/2015 Reubicado
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' These total steps run after every earning step above and before the tax step at
            ' d_51_ISPT_ProyectaSUBSMen_FIN.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'En esta funcion se inserta las deducciones del imss
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The subsidy flag comes from the settlement record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit, like the housing insurance further down, is charged only when
            ' DVIG is positive.
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' For company 009, d_58_CUOTA_SINDICAL_FIN_ reads 58A's monthly accumulation from
            ' mANUALES, not the 58A amount computed next.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If
            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is computed again after deductions and provisions, before DEDU and the payment
            ' steps, so the closing figures use the final state of the collection.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try
    End Sub

End Class
End Namespace
