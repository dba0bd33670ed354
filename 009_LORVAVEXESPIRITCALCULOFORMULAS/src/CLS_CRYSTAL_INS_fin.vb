' Computes the amounts of one worker's termination settlement as entries in a concept collection
' keyed by code. Each entry has the inputs Cap1, Cap2 and Cap3, a Capturado flag, and the results
' Total, Exento and Gravado. Nearly every method follows one pattern: a captured value replaces
' the automatic formula, and otherwise the formula draws on worker, period, settlement and balance
' data and on the global parameters in gPARAMS02 (daily wage bases, rates, exclusion lists). Many
' methods add their taxable part to PGR1 and their exempt part to an EX concept. Several methods
' read concepts that other methods wrote, so ProcesarCalculoFiniquito fixes the order of the
' calls.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Settlement versions of payroll concept calculations, built on CLS_CRYSTAL_INS.
''' ProcesarCalculoFiniquito calls them alongside the other calculation steps it names, such as
''' p_01_Sueldo.
''' </summary>
Public Class CLS_CRYSTAL_INS_fin
    Inherits CLS_CRYSTAL_INS

    Private OPERACION As String

#Region " HORAS EXTRAS_10_11 "

    ''' <summary>
    ''' Computes overtime concepts 10 and 11 (hours at twice and three times the hourly rate, which
    ''' is SueldoDiario / 8) and 17 and 18 (days at twice SueldoDiario). It splits 10, 17 and 18
    ''' into exempt and taxable parts that share one exemption ceiling. Each exempt part goes both
    ''' into an EX concept and into the concept's own Exento. Taxable parts are added to PGR1, which
    ''' this method only ever adds to.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR
                TRABAJADOR = mTRABAJADOR

                ' Inicializa los conceptos del 10 al 11
                .Item("10").Total = 0.0
                ' Only 10, 11 and EX10 start from zero. 17, 18, EX17 and EX18 are not reset, so
                ' when they are not captured they keep whatever they held, and the 18 block reads
                ' EX17 as it stands.
                .Item("11").Total = 0.0
                .Item("EX10").Total = 0.0
                'Calculo de las horas extras dobles 2 por cada hora, las triples 3 por cada hora
                Dim OPERANDO As Integer
                Dim EXENTO_HEX As Double
                ' The ceiling multiplier depends only on concept 10's Cap1: below 9 gives 1, and 9
                ' or more gives 2. The same multiplier is then used for 17 and 18. Example: Cap1 =
                ' 8 gives 1; Cap1 = 12 gives 2.
                OPERANDO = IIf(.Item("10").Cap1 < 9, 1, 2)

                'BLOQUE DOBLES _________________________________________________________________ 2
                ' c10
                If .Item("10").Capturado = True Then
                    ' Cap1 is an hour count and Cap2 a fixed amount, and exactly one of them must
                    ' be nonzero. If both are zero or both are nonzero, neither branch runs and
                    ' Total stays at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Example: SueldoDiario 400 gives an hourly rate of 50, doubled to 100, so
                        ' Cap1 = 4 hours yields a Total of 400.
                        .Item("10").Total = ((TRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' Ceiling for the whole overtime block: the daily base (UMA_Diario when
                    ' Exento_UMA is set, else SalarioMinimoDf) × 5 × OPERANDO. Example: base 100
                    ' with OPERANDO 1 gives 500. It is recomputed from each concept's own
                    ' Exento_UMA before 17 and 18, so the three concepts may use different bases.
                    EXENTO_HEX = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * OPERANDO

                    'EX10 - Horas extras dobles exentos
                    'PGR1 - Percepción gravada
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' A worker earning at or below SalarioMinimoDf has the whole amount
                        ' exempt, whatever the ceiling, and nothing from this concept goes to
                        ' PGR1.
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' Otherwise half the amount is exempt, up to the ceiling. Continuing the
                        ' example: Total 400 has a half of 200, which is within 500, so EX10 =
                        ' 200, PGR1 grows by 200, Exento = 200 and Gravado = 200.
                        If (.Item("10").Total / 2) <= EXENTO_HEX Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half the amount exceeds the ceiling, exactly the ceiling is
                            ' exempt and all the rest is taxable. Example: Total 1,400 with a
                            ' ceiling of 500 gives Exento 500 and adds 900 to PGR1, which is more
                            ' than half of the amount.
                            .Item("EX10").Total = EXENTO_HEX
                            .Item("PGR1").Total += (.Item("10").Total - EXENTO_HEX)
                            .Item("10").Exento = EXENTO_HEX
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If


                    End If
                End If

                'c11
                If .Item("11").Capturado = True Then
                    ' Triple hours always use Cap1 as hours (Cap2 is not consulted) and are fully
                    ' taxable, taking no share of the ceiling. Example: SueldoDiario 400 and Cap1
                    ' = 2 give 50 × 3 × 2 = 300, all added to PGR1.
                    .Item("11").Total = ((TRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1

                    ' PGR1 - Percepción gravada
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'BLOQUE DOBLES _________________________________________________________________ 2
                ' c17
                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, the doubling applies to the full daily wage, so Cap1
                        ' counts days. Example: SueldoDiario 400 with Cap1 = 1 gives 800.
                        .Item("17").Total = (TRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    'EXENTO
                    EXENTO_HEX = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * OPERANDO

                    'EX17 - Horas extras dobles exentos
                    'PGR1 - Percepción gravada
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The ceiling is shared: whatever EX10 already took is counted against it
                        ' before 17 can use it. Example: ceiling 500, EX10 200 and a Total of 800
                        ' give a half of 400; 400 plus 200 is 600, which exceeds 500, so the else
                        ' branch applies.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= EXENTO_HEX Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Continuing the example: EX17 = 500 − 200 = 300, PGR1 grows by 800 −
                            ' 300 = 500, Exento = 300 and Gravado = 500. PGR1 is reduced by EX17
                            ' rather than by the ceiling, because what 17 may use is the ceiling
                            ' net of EX10.
                            .Item("EX17").Total = EXENTO_HEX - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = EXENTO_HEX - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                ''BLOQUE DOBLES _________________________________________________________________ 2
                ' c18
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (TRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    'EXENTO
                    EXENTO_HEX = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * OPERANDO

                    'EX18 - Horas extras dobles exentos
                    'PGR1 - Percepción gravada
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 gets only what remains after both EX10 and EX17, so this
                        ' block must stay after the 10 and 17 blocks. Example: ceiling 500, EX10
                        ' 200 and EX17 250 leave 50, so an 18 Total of 600 gets Exento 50 and adds
                        ' 550 to PGR1.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= EXENTO_HEX Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = EXENTO_HEX - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = EXENTO_HEX - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region " PRIMA DOMINICAL "


    ''' <summary>
    ''' Computes the Sunday premium, concept 19, as days × SueldoDiario × gPARAMS02.PrimaDominical.
    ''' It is exempt up to one daily base per day, and the excess goes to PGR1. Cap2 and Cap1 are
    ''' both day counts, and Cap2 wins when both are set. An entry flagged Capturado with both
    ''' counts zero produces nothing.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR

                ' Define las variables de trabajo
                Dim v_Exento As Double = 0.0

                ' Prima dominical ----------------------------------------------------------
                ' Formula
                If (.Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0) Or (.Item("19").Capturado = True) Then

                    ' Days given in Cap2 bypass the worker type, department, position and rest-day
                    ' exclusions that guard the Cap1 path below.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ' Exento
                        v_Exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Example: Cap2 = 2, SueldoDiario 400 and PrimaDominical 0.25 give a Total
                        ' of 200. With a base of 80 the exempt limit is 160, so EX19 = 160 and 40
                        ' goes to PGR1. With a base of 100 the limit is 200; Total is not greater
                        ' than that, so all 200 is exempt and PGR1 is untouched.
                        If (.Item("19").Total > (v_Exento * .Item("19").Cap2)) Then
                            .Item("EX19").Total = v_Exento * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (v_Exento * .Item("19").Cap2)
                            .Item("19").Exento = v_Exento * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' InStr returns the position of the trimmed worker type inside
                        ' NoPagaPrimaDominicalTT, so any occurrence, including one inside a longer
                        ' entry, excludes the worker. Exit Function then leaves Total, EX19 and
                        ' PGR1 exactly as they were and only clears Capturado.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Workers whose first or second rest day is "DOMINGO" after trimming get
                        ' no premium, and the method ends the same way as for the parameter
                        ' exclusions.
                        If (TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same formula and exemption split as the Cap2 branch, with Cap1 as the
                        ' day count.
                        .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ' Exento
                        v_Exento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If (.Item("19").Total > (v_Exento * .Item("19").Cap1)) Then
                            .Item("EX19").Total = v_Exento * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (v_Exento * .Item("19").Cap1)
                            .Item("19").Exento = v_Exento * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

#End Region

#Region " VACACIONES "

    ''' <summary>
    ''' Computes vacation pay owed at termination, concept 20A, in one of three ways: from captured
    ''' days or amount; for settlement keys other than F09, from days accrued since the last
    ''' anniversary; or for F09, from a day count looked up by whole years of service. It then
    ''' records the day count in DVAC and can hand those days to concept 21 for the vacation
    ''' premium. Every branch leaves 20A fully taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim TRABAJADOR As CLS_TRABAJADORc
        TRABAJADOR = mTRABAJADOR
        With mCONCEPTOS
            Try
                ' Captured Cap1 counts days at SueldoDiario; when Cap1 is zero, Cap2 is taken as
                ' the amount. Only this branch and the non-F09 branch add to PGR1; the F09 branch
                ' does not.
                If .Item("20A").Capturado = True Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    'CALCULAR LO PROPORCIONAL
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' Clearing 21's Cap1 and Capturado lets the step at the end of the method
                        ' copy 20A's computed days into 21 whenever 21's Cap3 is zero. Any earlier
                        ' capture of 21's Cap1 is discarded.
                        mCONCEPTOS("21").Cap1 = 0
                        mCONCEPTOS("21").Capturado = False

                        ' ahora las Vacaciones proporcionales desde el ultimo aniversario
                        Dim vMontoVac As Double = 0
                        Dim vMontoInc As Double = 0
                        Dim vValorVac As Double = 0
                        Dim vFechaAniversario As Date
                        ' The accrual window starts at the date fnUltimoAniversario returns for
                        ' the hire date. If the termination date falls before that date, the
                        ' window starts one year earlier.
                        vFechaAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < vFechaAniversario Then
                            vFechaAniversario = DateAdd(DateInterval.Year, -1, vFechaAniversario)
                        End If
                        ' The +1 counts both end days. Example: an anniversary 72 days before the
                        ' termination date gives 73 days.
                        Dim vDiasAltaProporcional As Integer = DateDiff(DateInterval.Day, vFechaAniversario, mFINIQUITO.FechaBaja) + 1
                        ' Accrual is PrestacionVacaciones / 365 per day. Example: 12 days a year
                        ' over 73 days is 2.4 days, and at SueldoDiario 400 that is 960.
                        Dim vVacacionesImss As Double = TRABAJADOR.PrestacionVacaciones / 365
                        vMontoVac += (vVacacionesImss * vDiasAltaProporcional)
                        vValorVac = vMontoVac * TRABAJADOR.SueldoDiario
                        vMontoInc += ((TRABAJADOR.PrestacionPrimaVacacional / 100) * .Item("20A").Total)

                        ' Cap1 holds days, not money. Those 2.4 days are what DVAC receives, and
                        ' what concept 21 receives when it is seeded at the end.
                        .Item("20A").Cap1 = vMontoVac
                        .Item("20A").Total = vValorVac
                        .Item("PGR1").Total += vValorVac

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        'Vacaciones de la liquidacion con los dias diferentes por año
                        'segun los factores del finiquito


                        mCONCEPTOS("21").Cap1 = 0
                        mCONCEPTOS("21").Capturado = False
                        ' Whole years of service are counted from an inclusive day count.
                        ' Assigning the quotient to an Integer rounds it to the nearest whole
                        ' number, so 548 days become 2 years and 182 days become 0, which the next
                        ' lines raise to 1.
                        Dim vAños As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        vAños /= 365
                        vAños = Decimal.Truncate(vAños)
                        vAños = IIf(vAños <= 0, 1, vAños)

                        Dim vVacaciones_DiferentesxAnio As Double = 0
                        ' The factor row is chosen by company and by the computed years. Only its
                        ' VACACIONES_DIF field is used, and a null field counts as zero.
                        Dim vFinDiferentes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", vAños)
                        Dim vFila As DataRow
                        ' Only the first row is read. An empty table leaves the days at zero.
                        If Not vFinDiferentes Is Nothing AndAlso vFinDiferentes.Rows.Count > 0 Then
                            vFila = vFinDiferentes.Rows(0)
                            vVacaciones_DiferentesxAnio = IIf(Not IsDBNull(vFila("VACACIONES_DIF")), vFila("VACACIONES_DIF"), 0)

                        End If

                        ' In the F09 case the amount is days × SueldoDiario, but it is not added
                        ' to PGR1, unlike the other two branches.
                        .Item("20A").Cap1 = vVacaciones_DiferentesxAnio
                        .Item("20A").Total = vVacaciones_DiferentesxAnio * TRABAJADOR.SueldoDiario

                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If
                End If

                'IMPORTANTE
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' Concept 21 receives 20A's days only when 21 has no Cap3, is not captured and has
                ' no Cap1. It is then marked captured, so p_21_PRIMA_VACACIONAL_FIN_ takes its
                ' captured path with these days. In the two automatic branches 21 was cleared
                ' above, so the copy happens whenever Cap3 is zero. When 20A itself was captured,
                ' an earlier capture of 21 is kept.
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
    ''' After the branches, the method always writes the three Integer locals back into Cap1 to
    ''' Cap3. In the captured case this sets Cap2 and Cap3 to zero and rounds Cap1 to whole days.
    ''' With no balance row, or PagaVac other than "SI", Cap1 to Cap3 and Total all become zero. The
    ''' whole amount is taxable, and nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        'Liquida las vacaciones no gozadas: si el finiquito indica que paga vacaciones
        'toma el saldo de vacaciones del trabajador y lo multiplica por su sueldo diario.

        Try
            With mCONCEPTOS
                Dim rs As DataRow()
                Dim vDiasSaldo As Integer = 0
                Dim vPrestacion As Integer = 0
                Dim vDuracion As Integer = 0
                If .Item("20B").Capturado = True Then
                    vDiasSaldo = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then
                        ' Only the first row in the global gdtVACACIONESSALDOS whose key matches
                        ' the worker is used. SALDO, PRESTACION and DURACION are rounded to whole
                        ' numbers as they go into the Integer locals.
                        rs = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        If rs.Length > 0 Then
                            vDiasSaldo = rs(0).Item("SALDO")
                            vPrestacion = rs(0).Item("PRESTACION")
                            vDuracion = rs(0).Item("DURACION")
                            .Item("20B").Cap1 = vDiasSaldo
                            .Item("20B").Cap2 = vPrestacion
                            .Item("20B").Cap3 = vDuracion
                        End If
                    End If
                End If
                'AHORA CALCULAR PARA ESTE CASO EL SALDO DE VACACIONES
                .Item("20B").Cap1 = vDiasSaldo
                .Item("20B").Cap2 = vPrestacion
                .Item("20B").Cap3 = vDuracion

                ' Example: a balance of 6 days at SueldoDiario 400 gives 2,400, all of it Gravado.
                .Item("20B").Total = vDiasSaldo * mTRABAJADOR.SueldoDiario

                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

#End Region

#Region " PRIMA VACACIONAL_21 "

    ''' <summary>
    ''' Chooses between the captured and the proportional vacation-premium calculations by concept
    ''' 21's Capturado flag. p_20A_VacacionesProporcion can set that flag and 21's Cap1, so this
    ''' call must stay after it in the sequence.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim PERIODO As CLS_PERIODO
                Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO
                CONCEPTOSANUALES = mCONCEPTOSANUALES

                ' After p_20A has seeded 21, Capturado is True even though no one entered a value
                ' by hand, so the captured routine receives the proportional vacation days.
                If .Item("21").Capturado = True Then
                    ' P R I M A    V A C A C I O N A L    C A P T U R A D A
                    ' -------------------------------
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, mCONCEPTOS, CONCEPTOSANUALES)
                    ' -------------------------------
                Else
                    ' P R I M A    V A C A C I O N A L   P R O P O R C I O N A L
                    ' --------------------------------------------------
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, mCONCEPTOS, CONCEPTOSANUALES)
                    ' --------------------------------------------------
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

#End Region

#Region " AGUINALDO "

    ''' <summary>
    ''' Computes the year-end bonus, concept 30, and splits it against a 30-day exemption reduced by
    ''' what was already exempted this year. Automatic values are days × SueldoDiario. For keys
    ''' other than F09, the days are those accrued from January 1 (or a later hire date) to
    ''' termination, net of certain absences. For F09, the day count is looked up by years of
    ''' service. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADOR
        With mCONCEPTOS
            Try
                TRABAJADOR = mTRABAJADOR
                ' Captured Cap1 and Cap2 are both amounts, tried in that order. Cap1 is not
                ' multiplied by the wage as it is in several other concepts.
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        'Proporcional de Aguinaldo: dias trabajados desde el 1ero de enero (o el ingreso)
                        'hasta la baja, menos ausentismos, por la prestacion de aguinaldo entre 365
                        'y por el sueldo diario

                        Dim vFechaAniversario As Date
                        ' Uses January 1 of the year of FechaBaja. "01/01"
                        ' reads the same under either day-month order.
                        vFechaAniversario = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)   ' el 1ero de enero
                        ' A hire date on or after January 1 of the termination year moves the
                        ' start to the hire date, so only days actually employed that year are
                        ' counted.
                        If mFINIQUITO.FechaIngreso >= vFechaAniversario Then
                            ' la fecha de ingreso es mayor a 1ero de enero
                            vFechaAniversario = mFINIQUITO.FechaIngreso
                        End If
                        '*************

                        Dim vRegistros As Integer = 0
                        Dim vSelectAusentismo As String

                        Dim vAusentismos As DataTable
                        vAusentismos = TRABAJADOR.GetAusentismos

                        ' Absence rows of types F, P, X and S between the start and termination
                        ' dates, both included, each reduce the worked days by one. Dates are
                        ' written month first inside # delimiters, the literal form that DataTable
                        ' filter expressions read.
                        If Not vAusentismos Is Nothing Then
                            vSelectAusentismo = "(fecha_ausentismo>=#" & Format(vFechaAniversario, "MM/dd/yyyy") & "#)" _
                            & " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" _
                            & " AND (tipo_ausentismo IN ('F','P','X','S'))"
                            vRegistros = vAusentismos.Select(vSelectAusentismo).Length
                        End If
                        Dim vDiasTrabajados As Integer
                        ' Example: from January 1 to the 90th day of a non-leap year is 89 + 1 =
                        ' 90 days, and 5 matching absences leave 85. With PrestacionAguinaldo 15,
                        ' that is 15 / 365 × 85 ≈ 3.49 days, or about 1,397 at SueldoDiario 400.
                        ' Cap1 keeps the day figure.
                        vDiasTrabajados = (DateDiff(DateInterval.Day, vFechaAniversario, mFINIQUITO.FechaBaja) + 1) - vRegistros
                        Dim vAguinaldoImss As Double = TRABAJADOR.PrestacionAguinaldo / 365
                        Dim vValorAguinaldo As Double
                        vValorAguinaldo = vAguinaldoImss * vDiasTrabajados * TRABAJADOR.SueldoDiario

                        .Item("30").Cap1 = vAguinaldoImss * vDiasTrabajados
                        .Item("30").Total = vValorAguinaldo
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        'Liquidacion con dias diferentes de aguinaldo: busca en los factores del finiquito
                        '(Campo AGUINALDO_DIF) y lo multiplica por el sueldo diario del trabajador
                        Dim vAños As Integer = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        ' Same whole-year rounding as in p_20A_VacacionesProporcion: the Integer
                        ' assignment rounds to the nearest whole number, and zero becomes 1.
                        vAños /= 365
                        vAños = Decimal.Truncate(vAños)
                        vAños = IIf(vAños <= 0, 1, vAños)

                        Dim vVacaciones_DiferentesxAnio As Integer = 0
                        Dim vFinDiferentes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", vAños)
                        Dim vFila As DataRow
                        If Not vFinDiferentes Is Nothing AndAlso vFinDiferentes.Rows.Count > 0 Then
                            vFila = vFinDiferentes.Rows(0)
                            ' AGUINALDO_DIF goes into an Integer local, so a fractional day count
                            ' from the table is rounded before it is multiplied by SueldoDiario.
                            vVacaciones_DiferentesxAnio = IIf(Not IsDBNull(vFila("AGUINALDO_DIF")), vFila("AGUINALDO_DIF"), 0)

                        End If

                        .Item("30").Cap1 = vVacaciones_DiferentesxAnio
                        .Item("30").Total = vVacaciones_DiferentesxAnio * TRABAJADOR.SueldoDiario
                    End If
                End If
                'generales del 30
                Dim EXENTO_AGUINALDO1 As Double
                ' The exemption is 30 daily bases, less the EX30 already accumulated this year
                ' from mANUALES, and it is never allowed below zero. Example: a base of 100 gives
                ' 3,000; with 1,000 already accumulated, 2,000 remains.
                EXENTO_AGUINALDO1 = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                'se revisa si lo utilizo en la nomina normal
                EXENTO_AGUINALDO1 = EXENTO_AGUINALDO1 - mANUALES.Item("EX30").AcumuladoAnual
                'Se revisa si el valor del exento no es menor a cero cuando se hizo negativo tuvo problemas en la liquidacion
                EXENTO_AGUINALDO1 = IIf(EXENTO_AGUINALDO1 < 0, 0, EXENTO_AGUINALDO1)
                'revision de los exentos
                'EX30 es el exento del aguinaldo
                If (.Item("30").Total > EXENTO_AGUINALDO1) And EXENTO_AGUINALDO1 > 0 Then
                    ' Continuing the example: a Total of 2,500 exceeds 2,000, so EX30 and Exento
                    ' are 2,000 and Gravado is 500. A Total of 1,500 falls into the next branch
                    ' and is wholly exempt. With no exemption left, the whole amount is Gravado.
                    .Item("EX30").Total = EXENTO_AGUINALDO1
                    .Item("30").Exento = EXENTO_AGUINALDO1
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf (.Item("30").Total <= EXENTO_AGUINALDO1) And EXENTO_AGUINALDO1 > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf EXENTO_AGUINALDO1 = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            End Try
        End With
    End Function

#End Region

#Region " INDEMNIZACION "

    ''' <summary>
    ''' Computes the separation indemnity, concept 32, as days × a daily rate or as a fixed amount,
    ''' and does not split it into exempt and taxable parts here. Key F05 ignores captured values
    ''' and uses Cap3 as the daily rate instead of SueldoDiario. In the automatic branches, when
    ''' none of the four settlement fields is nonzero, Total keeps its previous value.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("32")
                ' Captured values are tried in order: Cap1 as days at SueldoDiario, then Cap2,
                ' then Cap3 as amounts. If all three are zero, Total is 0.
                If .Capturado = True And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then

                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    ' The settlement fields are tried in a fixed order. AntiguedadMonto is taken
                    ' as the amount, with Cap1 set to the days it represents. Then come
                    ' IndemnizacionMeses as 30-day months, then IndeminizacionDias, then
                    ' AntiguedadDias. Example: 3 months at SueldoDiario 400 give Cap1 90 and Total
                    ' 36,000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario

                    End If

                ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then

                    ' Same order as above, with Cap3 as the daily rate. Example: Cap3 500 and
                    ' IndeminizacionDias 20 give a Total of 10,000; AntiguedadMonto 9,000 gives
                    ' Cap1 18.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3

                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias * .Cap3)

                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = (mFINIQUITO.AntiguedadDias * .Cap3)

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the 20-days-per-year indemnity, concept 32A, as fully taxable. Years come from Cap1
    ''' when the concept is captured, otherwise from AntiguedadDias / 365. The amount is set only
    ''' for key F03 or for workers whose Antiguedad is 15 or more. Those two rules apply even to a
    ''' captured concept, replacing its Cap1 and the captured Cap2 amount.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim YEARs As Double = 0
        Try
            With mCONCEPTOS
                Dim EXENTO_ANUAL As Double = IIf(CStr(.Item("32A").AplicaUma) = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("32A").Capturado = True Then
                    ' deacuerdo a claves para pago de 20 dias x año
                    YEARs = .Item("32A").Cap1
                    .Item("32A").Total = .Item("32A").Cap2
                Else
                    YEARs = mFINIQUITO.AntiguedadDias
                    YEARs = YEARs / 365
                    ' A fractional part of 0.49 or more rounds up to the next whole year; below
                    ' that the fraction is kept rather than truncated. Example: 1,642 days are
                    ' 4.499 years and become 5; 1,600 days stay at 4.38.
                    If (YEARs - Decimal.Truncate(YEARs)) >= 0.49 Then
                        YEARs = Decimal.Truncate(YEARs) + 1
                    Else
                        YEARs = mFINIQUITO.AntiguedadDias / 365
                    End If

                End If

                ' F03 es la clave del tipo de finiquito para terminacion de contrato
                If YEARs > 0 Then
                    ' Cap1 becomes YEARs × (mTRABAJADOR.Antiguedad × 365), and Total is that
                    ' figure × SueldoDiario. When both conditions hold, the second block
                    ' recomputes the same values. If neither holds, a captured amount or any
                    ' earlier Total stays.
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        .Item("32A").Cap1 = YEARs * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                    End If
                    ' aqui tomar en cuenta a los de 15 años de antiguedad o mas es la formula del sindicato
                    If mTRABAJADOR.Antiguedad >= 15 Then
                        .Item("32A").Cap1 = YEARs * (mTRABAJADOR.Antiguedad * 365)
                        .Item("32A").Total = mTRABAJADOR.SueldoDiario * .Item("32A").Cap1
                    End If
                End If

                ' Exento is always zero here, and nothing is added to PGR1.
                .Item("32A").Exento = 0
                .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The retirement gratuity, concept 32B, comes only from captured Cap1 as an amount; otherwise
    ''' Total is left unchanged. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the seniority premium, concept 33, as days × a daily wage capped at twice the daily
    ''' base (UMA_Diario when AplicaUma is "SI", else SalarioMinimoDf). The automatic amount applies
    ''' only to key F03 or to workers whose Antiguedad is 15 or more; otherwise an uncaptured Total
    ''' stays as it was. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            Dim EXENTO_ANUAL As Double = IIf(CStr(mCONCEPTOS.Item("33").AplicaUma) = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then

                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Captured Cap1 counts days at the capped wage. Example: a base of 100 caps
                    ' the wage at 200, so SueldoDiario 400 with Cap1 = 12 gives 2,400, while
                    ' SueldoDiario 150 with Cap1 = 12 gives 1,800.
                    If mTRABAJADOR.SueldoDiario > EXENTO_ANUAL * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (EXENTO_ANUAL * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mTRABAJADOR.SueldoDiario)
                    End If

                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0

                End If

            Else
                'Caso normal
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ' The settlement's years of service round up at a fraction of 0.49 or more and
                    ' are otherwise truncated, unlike p_32A, which keeps the fraction. Example:
                    ' 4.6 becomes 5 and 4.3 becomes 4.
                    Dim vAntiguedad As Double = mFINIQUITO.Antiguedad
                    If ((vAntiguedad - Decimal.Truncate(vAntiguedad)) >= 0.49) Then
                        vAntiguedad = Decimal.Truncate(vAntiguedad) + 1
                    Else
                        vAntiguedad = Decimal.Truncate(vAntiguedad)
                    End If

                    ' Cap1 stores the per-year factor PrimaAntiguedad, and Total multiplies it by
                    ' the capped wage and the rounded years. Example: base 100, SueldoDiario 400,
                    ' PrimaAntiguedad 12 and 5 years give 200 × 12 × 5 = 12,000.
                    If mTRABAJADOR.SueldoDiario > EXENTO_ANUAL * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (EXENTO_ANUAL * 2) * mFINIQUITO.PrimaAntiguedad * vAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * vAntiguedad
                    End If

                End If

                ' aqui tomar en cuenta a los de 15 años de antiguedad o mas es la formula del sindicato
                If mTRABAJADOR.Antiguedad >= 15 Then
                    ' Same rounding and formula as the F03 block. The condition tests the worker's
                    ' Antiguedad while the years come from the settlement's Antiguedad, and when
                    ' both conditions hold the result is identical.
                    Dim vAntiguedad As Double = mFINIQUITO.Antiguedad

                    If (vAntiguedad - Decimal.Truncate(vAntiguedad)) >= 0.49 Then
                        vAntiguedad = Decimal.Truncate(vAntiguedad) + 1
                    Else
                        vAntiguedad = Decimal.Truncate(vAntiguedad)
                    End If

                    If mTRABAJADOR.SueldoDiario > EXENTO_ANUAL * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (EXENTO_ANUAL * 2) * mFINIQUITO.PrimaAntiguedad * vAntiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * vAntiguedad

                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Punctuality premium for the settlement, concept 40B. A captured Cap1 replaces Total, and
    ''' whatever Total holds afterwards is added to PGR1 and marked fully taxable. Because this runs
    ''' before p_41C_PREMIO_ASISTENCIA_CC_FIN_, which later overwrites 40B's Total, PGR1 receives
    ''' the value 40B has at this point.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance premium, concept 41A: the captured Cap2 amount, else the Cap1 amount, and the
    ''' captured total is mirrored into 53E. As with 40B, the current Total goes to PGR1 and is
    ''' fully taxable whether or not it was captured.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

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
    ''' Attendance premium with quota, concept 41C: captured Cap1 days × SueldoDiario. The captured
    ''' amount also overwrites concept 40B's Total and split, but PGR1 receives it only once,
    ''' through 41C.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        TRABAJADOR = mTRABAJADOR

        Try

            With mCONCEPTOS

                If .Item("41C").Capturado = True Then

                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " ----- FAHORRO AL 16 MARZO 09 ---- "

    '44 LIQ_AHORRO
    ' esta aun por definir el comportamiento de la cuenta por cobrar
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' Liquidates the employee's savings fund, concept 44, always as fully exempt. The
            ' captured path takes the first nonzero of Cap1, Cap2 and Cap3. The automatic path
            ' takes balance 54 from mSALDOS, when present, plus concept 42's current Total, so 42
            ' must be computed before this runs. EX44 is assigned here, not added to, so this must
            ' run before p_44A_LiquidacionFondoAhorroEmpresa, which adds the employer part.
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
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' With no balance 54, Total and Exento keep their previous values, and concept
                    ' 42 is added on top of them.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    'agrega la aportacion restante 
                    'es por fin de año la cuenta por cobrar
                    'SE SUMA AL EXENTO POR QUE SI SE LIQUIDA
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    'end LIQ_AHORRO

    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' Same as p_44 for the employer side, using balance 54A, and like p_44 it adds concept
            ' 42's Total. Here EX44 is increased rather than assigned. Example: an exempt part of
            ' 5,300 from p_44 followed by 5,300 here leaves EX44 at 10,600.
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
                    'agrega la aportacion restante 
                    'es por fin de año la cuenta por cobrar
                    'SE SUMA AL EXENTO POR QUE SI SE LIQUIDA
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function


#End Region

#Region "--- /////// 45 Vales de Despensa /////// ---"

    ''' <summary>
    ''' Computes grocery vouchers, concept 45, and copies the amount into concept 49. The exempt and
    ''' taxable split is stored in 49 and EX49, not in 45. The exemption allows one daily base per
    ''' counted day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Objetos de Tipo de dato Definido
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        'Variables relacionadas con el Calculo del Vale de Despensa
        Dim DIAS_TOTAL As Integer
        Dim FACTOR As Double
        Dim VALOR_EXENTO As Double
        Dim VALOR As Double

        Try
            'Paso de datos de los objetos pasados por la Interface
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                'Calcula los dias vigentes del mes anterior y del mes actual
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)

                'el monto del vale se pagara de acuerdo 
                'A LA VIGENCIA (DVIG) o
                'al kardex DNOM Para los demas
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    ' DNOM wins whenever it is nonzero, and DVIG is used only when DNOM is zero.
                    ' If both are zero, DIAS_TOTAL stays at its default of 0. DIAS_TOTAL is an
                    ' Integer, so a fractional day total is rounded when assigned.
                    DIAS_TOTAL = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DIAS_TOTAL = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DIAS_TOTAL = .Item("DNOM").Total
                End If

                'Suma el septimo dia y los dias pendientes
                DIAS_TOTAL = (DIAS_TOTAL + .Item("SEPD").Total + .Item("DPEND").Total)

                'Calculo del Factor
                ' Exento por día
                VALOR_EXENTO = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' FACTOR works out to the daily base (multiplied by 30 and then divided by 30
                ' again), and the exemption is that base × the days. Example: base 100 and 15 days
                ' give 1,500.
                FACTOR = VALOR_EXENTO / 30
                VALOR_EXENTO = FACTOR * DIAS_TOTAL

                VALOR = 0.0
                .Item("45").Total = VALOR
                '45 PRIMERO con porcentaje abre un IF
                If .Item("45").Capturado = True Then
                    ' A captured Cap1 is the amount and is exempt in full, with no comparison
                    ' against the day-based limit.
                    VALOR = .Item("45").Cap1
                    .Item("45").Total = VALOR
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = VALOR
                    .Item("49").Exento = VALOR
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    'Calculo del porcentaje
                    Dim PORCENTAJE As Double
                    ' A worker type beginning with "S" takes ValesDespensaSp; any other type takes
                    ' ValesDespensaCp.
                    If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        'Si es Sindicalizado
                        PORCENTAJE = gPARAMS02.ValesDespensaSp
                    Else
                        'Si es Confianza
                        PORCENTAJE = gPARAMS02.ValesDespensaCp
                    End If

                    'Calculo del Vale de Despensa
                    VALOR = TRABAJADOR.SueldoDiario * DIAS_TOTAL * PORCENTAJE

                    ' Vales de Despensa ------------------------------------------------------------------
                    .Item("45").Total = VALOR
                    ' The exempt part is the lesser of the amount and the limit. Example:
                    ' SueldoDiario 400, 15 days and a 10% rate give 600, which is under 1,500, so
                    ' all 600 is exempt. A 30% rate gives 1,800, of which 1,500 is exempt and 300
                    ' is taxable.
                    Dim Exento As Double = IIf(.Item("45").Total <= VALOR_EXENTO, .Item("45").Total, VALOR_EXENTO)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = Exento
                    .Item("49").Exento = Exento
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Voucher complement for the settlement, concept 45A. It is always reset to zero, computed
    ''' only when captured, and then added to PGR1 as fully taxable. The day count is DVIG + DVAC +
    ''' SEPD + DPEND − DAUS + DIASO, so it includes the vacation days that
    ''' p_20A_VacacionesProporcion stores in DVAC.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS
                ANUALES = mANUALES
                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO

                ' P A R A   F I N I Q U I T O
                .Item("45A").Total = 0.0
                TRABAJADOR.LoadKardexBasico()
                Dim DiasMensuales As Double = CDbl(Date.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(PERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(PERIODO.FechaInicial)))

                'Dias Trabajados
                Dim DIAS_TOTAL As Double
                DIAS_TOTAL = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DIAS_TOTAL -= .Item("DAUS").Total
                DIAS_TOTAL += (.Item("DIASO").Total)    ' suma los dias de permiso solidario 

                Dim DIAS_TOTAL_Acumulado As Double
                DIAS_TOTAL_Acumulado = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
                DIAS_TOTAL_Acumulado -= ANUALES.Item("DAUS").AcumuladoMensual
                DIAS_TOTAL_Acumulado += (ANUALES.Item("DIASO").AcumuladoMensual)    ' suma los dias de permiso solidario 

                Dim VALOR_EXENTO As Double
                ' The cap is 30 daily bases rounded to whole units. Example: a base of 108.57
                ' gives 3,257.1, which is rounded to 3,257.
                VALOR_EXENTO = IIf(CStr(.Item("45A").AplicaUma) = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                'APROXIMACION VALE DESPENSA
                VALOR_EXENTO = Math.Round(VALOR_EXENTO, 0)

                ' CAPTURADA --------------------------------------------------------------------------
                If .Item("45A").Capturado = True Then

                    ' Cap2 is a direct amount and is not capped. Otherwise Cap1 is a monthly
                    ' amount, prorated over 30 days by DIAS_TOTAL and then capped. Example: Cap1
                    ' 3,000 and 15 days give 1,500, under a 3,000 cap; 40 days would give 4,000,
                    ' cut to 3,000.
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DIAS_TOTAL
                        If .Item("45A").Total > VALOR_EXENTO Then
                            .Item("45A").Total = VALOR_EXENTO
                        End If
                    End If

                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

#End Region

#Region "--- /////// 49Y Liquidacion Caja Ahorro /////// ---"
    ''' <summary>
    ''' Savings-bank liquidation, concept 49Y: the first nonzero of captured Cap1 to Cap3, else
    ''' balance 64 from mSALDOS when present. With no balance, the previous Total stays. Exento,
    ''' Gravado and PGR1 are not touched here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Y")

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
                    If Not mSALDOS.Item("64") Is Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try

    End Function
#End Region

#Region "--- /////// 49Z Liquidacion Intereses Caja Ahorro /////// ---"
    ''' <summary>
    ''' Savings-bank interest, concept 49Z, is set only from captured values, taking the first
    ''' nonzero of Cap1 to Cap3; otherwise Total is left unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS.Item("49Z")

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
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function
#End Region

#Region " I S P T "

    ''' <summary>
    ''' Overridable wrapper around CalculaISRFiniquitoIncisoC, so a subclass can replace the
    ''' settlement tax calculation while ProcesarCalculoFiniquito keeps calling this name.
    ''' AplicaPagoSubs is passed through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try

            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function

#End Region

#Region " V A L E S   D E   D E S P E N S A   -   B O T B "

    ''' <summary>
    ''' Voucher deduction, concept 53: captured Cap1, otherwise a copy of concept 45's Total with
    ''' negatives raised to zero, so this must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' P A R A   B O T B
        Try
            With mCONCEPTOS
                'Vale de Despensa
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

#End Region

#Region "------------- FONDO DE AHORRO AL 16 DE MAS 2009 ------------------"

    ''' <summary>
    ''' Employee savings-fund refund, concept 54B. The automatic path takes balance 54 plus twice
    ''' concept 42's Total, minus the annual accumulated 54B, and then adds balance 54A when
    ''' present. Balance 54A is considered only when balance 54 exists; with no balance 54, Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            'Fondo por mes y por la proyeccion/devolucion a final de año o antes si aplicara
            Dim vProyectadoAnual As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                Dim cols As CLS_COLLECTION_CONCEPTOS
                cols = mCONCEPTOS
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
                        ' Example: balance 54 of 5,000, concept 42 of 300, 1,000 accumulated and
                        ' balance 54A of 5,000 give 5,000 + 600 − 1,000 + 5,000 = 9,600.
                        .Total = mSALDOS.Item("54").Saldo + (cols.Item("42").Total * 2) - vProyectadoAnual
                        If Not mSALDOS.Item("54A") Is Nothing Then
                            .Total += mSALDOS.Item("54A").Saldo
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

#End Region

#Region " cuota sindical"


    ' Cuota Sindical -----------------------------------------------------------------------
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Union dues, concept 58, reset to zero first. The value is captured Cap1, or otherwise is
        ' computed only when DVIG is nonzero, by company and branch keys. The flat
        ' gPARAMS02.CuotaSindicalMonto branch is tried first, and company-specific formulas for
        ' category S follow.
        Try

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS
                TRABAJADOR = mTRABAJADOR
                ANUALES = mANUALES

                Dim EXENTO As Double
                EXENTO = IIf(CStr(.Item("58").AplicaUma) = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                'Inicializa los conceptos relacionados
                .Item("58").Total = 0


                ' CAPTURADA --------------------------------------------------------------------------
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then

                    'Cuota segun la compañia y la sucursal
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009") Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        ' VB's And binds tighter than Or. So the flat amount applies when the
                        ' worker is category S, the amount is nonzero and the company is outside
                        ' the listed set. It also applies, regardless of category and amount, when
                        ' the company is 005 and the branch is not 005.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Companies 003 and 009 are in the excluded set above, so they can reach
                        ' these formulas. Example for 003: SueldoDiario 400 × 3% is 12 per day,
                        ' and 15 DNOM days give 180.
                        If TRABAJADOR.ClaveCompania.Trim = "003" Then
                            .Item("58").Total = (TRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                        End If
                        If TRABAJADOR.ClaveCompania.Trim = "009" And .Item("DNOM").Total > 0 Then
                            ' For company 009 the dues are twice the flat amount less the monthly
                            ' accumulated 58A from the annual collection. Example: a flat amount
                            ' of 100 with 69 accumulated gives 131.
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto * 2 - ANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try


    End Function

    'Seguro de Vida CROC
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        ' Concept 58A applies only to companies 009 and 012, category S, with at least one DNOM
        ' day; outside those conditions Total is not touched. The automatic amount tops the
        ' monthly accumulated 58A up to 69, so 40 accumulated gives 29. Once 69 or more is
        ' accumulated, Total is left unchanged rather than set to zero.
        Try

            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS
                ANUALES = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR

                If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") AndAlso TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                    If .Item("58A").Capturado = True Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        If ANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try


    End Function

    'Otros Descuentos 
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        'Otros Descuentos CROC
        Try

            ' Same rules as concept 58A above, applied to concept 58B with a monthly target of 5.
            ' Example: 2 accumulated gives 3.
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS
                ANUALES = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR

                If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") AndAlso TRABAJADOR.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                    If .Item("58B").Capturado = True Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        If ANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try


    End Function


#End Region

#Region " INSTITUTO DEL FONDO "
    ''' <summary>
    ''' Housing insurance, concept 66, applies only when concept 56 has a nonzero Total in this run;
    ''' otherwise it is zero. The captured path takes the first nonzero of Cap1 to Cap3, or zero
    ''' when none is set. The automatic amount completes gPARAMS02.PolizaSeguroInfonavit for the
    ''' bimester.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS
                ANUALES = mANUALES
                'Seguro de Vivienda
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        'Completa la poliza del bimestre con lo que falta por descontar
                        If ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            ' Example: a policy of 15 with 10 already accumulated in the bimester
                            ' gives 5; 15 or more accumulated gives 0.
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region " O T R O S   D E S C U E N T O S  - SOBREGIRO "


    ' Sobregiro ---------------------------------------------------------------------
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The overdraft deduction, concept 99, comes only from captured Cap1; otherwise
                ' Total is left unchanged.
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try


    End Function

#End Region

#Region "DIAS DE INCAPACIDAD EG"

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                'pregunto si es el inicio de quincena o de mes
                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO

                Dim FechaInicio As Date
                Dim FechaFin As Date
                Dim rsDiasAusenTotal As DataTable
                Dim vSelectAusentismo As String
                Dim vRegistros As Integer = 0

                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else

                    ' TipoCorteIncapacidades "A" selects the period's cut-off dates; any other
                    ' value selects its calendar dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicio = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        FechaInicio = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    ' A last-movement date inside the window becomes its start, so absences before
                    ' that movement are not counted. Example: a movement on day 8 of a day 1 to
                    ' day 15 window counts days 8 through 15.
                    If TRABAJADOR.FechaUltimoMov >= FechaInicio And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        FechaInicio = TRABAJADOR.FechaUltimoMov
                    End If

                    rsDiasAusenTotal = TRABAJADOR.GetAusentismos

                    If Not rsDiasAusenTotal Is Nothing Then
                        vSelectAusentismo = "(fecha_ausentismo>=#" & Format(FechaInicio, "MM/dd/yyyy") & "#)" _
                        & " AND (fecha_ausentismo<=#" & Format(FechaFin, "MM/dd/yyyy") & "#)" _
                        & " AND (tipo_ausentismo IN ('I'))"
                        ' Each matching row counts once. If GetAusentismos returns Nothing, the
                        ' count stays at 0.
                        vRegistros = rsDiasAusenTotal.Select(vSelectAusentismo).Length
                    End If
                    .Item("DINCAP").Total = vRegistros
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try

    End Function
#End Region

#Region " DIAS POR FALTAS INJUSTIFICADAS"

    ''' <summary>
    ''' Counts unjustified absence days, concept DIASF. Captured Cap1 wins. Otherwise the count is
    ''' taken only when PagoVigencia is "NO", and in every other case DIASF is left unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                'pregunto si es el inicio de quincena o de mes
                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO
                Dim vTotal_Faltas_ As Integer = 0

                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    'SI NO TIENE VIGENCIA SE TOMAN LOS DIAS DE FALTA DIRECTAS DEL EMPLEADO

                    Dim FechaInicio As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        FechaInicio = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= FechaInicio And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        FechaInicio = TRABAJADOR.FechaUltimoMov
                    End If

                    Dim arrF As String
                    ' Counts every row of the global gdtFALTAS whose cve146 column matches the
                    ' worker key; the rows are not filtered by date.
                    arrF = "(cve146='" & TRABAJADOR.Clave.Trim() & "')"
                    vTotal_Faltas_ = gdtFALTAS.Select(arrF).Length
                    ' Payroll type "1" caps the count at 6, so 8 matching rows give 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And vTotal_Faltas_ > 6 Then
                        vTotal_Faltas_ = 6
                    End If

                    .Item("DIASF").Cap1 = vTotal_Faltas_
                    .Item("DIASF").Total = vTotal_Faltas_

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

#End Region

#Region " DIAS TRABAJADOS (INICIO DE QUINCENA) _qna1 "

    ''' <summary>
    ''' Computes valid worked days, concept DVIG, as TRABAJADOR.DiasTrabajados less the vacation
    ''' days in DVAC, so DVAC must already hold this run's days. A nonzero Cap1 or a capture
    ''' replaces the calculation. The result is never left below zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            With mCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1

                Else
                    If gPARAMS02.PagoConfianza = True Then
                        'NO LE SUMA DESCANSOS A LOS DE CONFIANZA

                        'FORMA AUTOMATICA PARA VIGENCIAS
                        'SE TOMAN LOS DIAS DEL KARDEX
                        'Si no es tipo SA y es fin de mes se limita a 15 dias
                        If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin = True Then
                            ' With PagoConfianza on, a non-SA worker in a month-end period of at
                            ' least 15 days with more than 15 worked days is limited to 15.
                            ' Example: 16 worked days and DVAC 3 give 12; 14 worked days and DVAC
                            ' 3 give 11.
                            If (PERIODO.Dias >= 15) And TRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = (15 - .Item("DVAC").Total) ' 360
                            Else
                                .Item("DVIG").Total = (TRABAJADOR.DiasTrabajados - .Item("DVAC").Total) ' 360
                            End If
                        Else
                            .Item("DVIG").Total = (TRABAJADOR.DiasTrabajados - .Item("DVAC").Total) ' 360
                        End If
                    Else
                        .Item("DVIG").Total = (TRABAJADOR.DiasTrabajados - .Item("DVAC").Total) ' 360

                    End If
                End If

                'Valida el Resultado
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region " D I A S    A U S E N T I S M O   -   A F E C T A    A   L O S   D I A S   V I G E N T E S "


    ''' <summary>
    ''' Counts absence days, concept DAUS, as rows of types F, I, O, P, R, S and PE between the
    ''' period's FechaCorteInicial and FechaCorteFinal, and subtracts that count from DVIG.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                With mTRABAJADOR

                    Dim vMesInicioCorte As Integer = CInt(mPERIODO.FechaCorteFinal.Month.ToString) - 1
                    Dim vAnioCorte As Integer = mPERIODO.FechaCorteFinal.Year.ToString
                    If vMesInicioCorte <= 0 Then vMesInicioCorte = 12 : vAnioCorte -= 1

                    Dim DIAS_ As Integer
                    Dim FechaInicio As Date
                    Dim FechaFin As Date

                    FechaInicio = CDate("23" & "/" & vMesInicioCorte & "/" & vAnioCorte)
                    FechaFin = CDate("22" & "/" & mPERIODO.FechaCorteFinal.Month.ToString & "/" & mPERIODO.FechaCorteFinal.Year.ToString)

                    Dim rsDiasAusenTotal As DataTable
                    Dim vSelectAusentismo As String
                    Dim vRegistros As Integer = 0
                    rsDiasAusenTotal = .GetAusentismos

                    If Not rsDiasAusenTotal Is Nothing Then
                        vSelectAusentismo = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#)" _
                        & " AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" _
                        & " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                        ' Each row counts as one day. If GetAusentismos returns Nothing, DAUS
                        ' becomes 0 and DVIG is unchanged.
                        vRegistros = rsDiasAusenTotal.Select(vSelectAusentismo).Length
                    End If
                    DIAS_ = vRegistros                           ' Dias Totales Ausentismos
                    mCONCEPTOS.Item("DAUS").Total = 0.0
                    mCONCEPTOS.Item("DAUS").Total = DIAS_

                    'Número de Días Vigentes menos Ausentismos
                    'Se calcula en base a los ausentismos
                    mCONCEPTOS.Item("DVIG").Total -= mCONCEPTOS.Item("DAUS").Total
                    ' DVIG is reduced in place, so this must run once per calculation and after
                    ' DVIG is set; a second call would subtract the same absences again. Example:
                    ' DVIG 15 with 4 absences becomes 11, and 20 absences would give −5, which is
                    ' raised to 0.
                    If mCONCEPTOS.Item("DVIG").Total < 0 Then
                        mCONCEPTOS.Item("DVIG").Total = 0
                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try

    End Function

#End Region

#Region " T O T A   D E   N O M I N A   E N   E F E C T I V O "

    ''' <summary>
    ''' Computes net cash pay, concept TOTA, as PERC − DEDU rounded to whole units. The cents
    ''' removed go to REDO and are added to DEDU, so that afterwards PERC − DEDU equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TOTA As Double = 0
        Dim REDONDEO As Double = 0
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)
                ' Math.Round with no mode argument rounds halves to the even number. Example: PERC
                ' 10,000.40 and DEDU 1,200.00 give 8,800.40, so TOTA is 8,800, REDO 0.40 and DEDU
                ' 1,200.40. A net of 8,800.60 gives 8,801 and a REDO of −0.40, which lowers DEDU.
                TOTA = Math.Round(.Item("TOTA").Total, 0)
                REDONDEO = .Item("TOTA").Total - TOTA
                REDONDEO = Math.Round(REDONDEO, 2)
                .Item("REDO").Total = REDONDEO
                .Item("TOTA").Total = TOTA
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try

    End Function

#End Region

#Region "-----------------EXENTO LIQUIDACION UMA -----------------"

    'EXENTO DE LOS CONCEPTOS DE UMA
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Wrapper over EXENTOS_INDEMNIZACION_G_. The settlement sequence runs it after concepts
        ' 32, 32A, 32B and 33 have their totals.
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try


    End Function

#End Region


    ''' <summary>
    ''' Runs a full settlement calculation for one worker over the shared concept collection in a
    ''' fixed order. It computes day counts first, then earnings, settlement items and their
    ''' exemption, and the PERC, EXEN and PGR1 subtotals. Balance applications, tax, deductions,
    ''' provisions and the final totals follow. The order matters because steps read what earlier
    ''' ones wrote: DVAC and concept 21 from p_20A are needed before p_21 and p_45A, and concept 45
    ''' is needed before d_53.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        ' Each called step catches and shows its own exception. A failing step leaves its concepts
        ' as they were and the sequence continues; this handler only sees what escapes them, or
        ' what a step passes on (p_01_Sueldo), and passes it on to CLS_FINIQUITO, which then saves
        ' nothing of the run.
        Try
            'Incluye Solo las Partes del Proceso de Calculo de Finiquitos

            ' T R A B A J A D O R   --------------------------------------------------------
            '=====================================================
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'NO AFECTAN EL CALCULO 
            '=====================================================
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '-----------------------------------------------------
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Checa los Dias Historicos por día
            '=====================================================
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Dias Totales por Tabla
            '=====================================================
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=====================================================
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                'SEPD    *Septimo Dia Trabajado
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '-----------------------------------------------------
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' **********  SEPTIMO DIA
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
            '=====================================================
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '=====================================================
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' **********  DIAS PENDIENTES
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            '=====================================================
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'COMPENSACION RET
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'COMPENSACION EXT
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '=====================================================
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'EXTRAS >>>
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            ' -------- 10C --------------------------------------------------------------------------------
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            'COMPENSACION SALARIO
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=====================================================================================
            'COMPENSACION EJECUTIVA Y COMPENSACION EJECUTIVA ESPECIAL --------------------------------------------------------------------------------
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '=====================================================================================
            'COMPENSACION RENTA --------------------------------------------------------------------------------
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=====================================================================================
            'TURNOS DOBLES --------------------------------------------------------------------------------
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' -------- 16 DEVOLUCION FONACOT --------------------------------------------------------------------------------
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================================================
            'COMPENSACION GRATIFICACION --------------------------------------------------------------------------------
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'COMPENSACION TEMPORAL --------------------------------------------------------------------------------
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '--------------------------------------------------------------------------------
            ' -------- 17B FESTIVO SINDICAL
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Tema de Finiquitos ==============================================================

            ' **********  PRIMA DOMINICAL (POR TABLA)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' **********  VACACIONES FINIQUITOS
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '20A Vacaciones Proporcionales de los Finiquitos
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            '20B Liquidacion del Saldo de las Vacaciones de los Finiquitos
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            '********* PRIMA VACACIONAL   
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            ' P_21A - P_VACACIONES_EJERCICIO_ANTERIOR
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' -------- 22 Premio por Productividad
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' -------- 23 POR PAGO DEL 10 DE MAYO A SINDICALIZADOS
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' P-24 Descuento por Pagos en Exceso
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '-----------------------------------------------------
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '-----------------------------------------------------

            ' **********  AYUDA_RENTA
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' **********  AYUDA_GASOLINA
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '=====================================================
            ' *****   AYUDA DE TRANSPORTE
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' *****   AYUDA PARA UTILES
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Ayuda Defunción
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' BONO
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Bono Por Productividad
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' -------- OTRAS PERCEPCIONES
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'AGUINALDO Tema de Finiquitos ==============================================================
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'P_32 Separacion SOLO PARA FINIQUITOS
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'PRIMA ANTIGUEDAD SOLO APLICA PARA FINIQUITOS
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'EXENTO DE LA LIQUIDACION---------------------------------------------------
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' ********* PREMIO PUNTUALIDAD
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' -------- 40B PREMIO DE PUNTUALIDAD A FINIQUITOS
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' *********  PREMIO ASISTENCIA
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' ------------41A  AGREGA LA CLAVE PARA FINIQUITOS
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' -------- 41B PREMIO DE ASISTENCIA
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' ------------41C PREMIO DE ASISTENCIA CON CUOTA 
            '-----------------------
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' ------------41D PREMIO DE PRODUCTIVIDAD
            '-----------------------
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' ------------41E PRODUCTIVIDAD_VENTAS_
            '-----------------------
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'Fondo de Ahorro
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' **********  VALES DE GASOLINA
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' *********  VALES DE DESPENSA
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Must follow p_45_ValesDespensa_FIN and p_20A_VacacionesProporcion, because its day
            ' count includes the DVAC that p_20A set.
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Percepciones Gravadas para Finiquitos
            ' -------- 46 SUBSIDIO POR INCAPACIDADES
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' -------- 49Z Interes de Caja Ahorro
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            ' -------- 49Y Caja Ahorro
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            ' **********  AJUSTE A SUELDOS
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' -------- 56B Rembolso Credito INFONAVIT
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' *** Aplica lo Contabilizado pero dias no devengados
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The percepciones, exempt and taxable subtotals are computed here, after all earnings
            ' and before the balance, tax and deduction steps. c_PERC_PERCEPCIONES_ runs again
            ' near the end, just before c_DEDU_DEDUCCIONES_.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '- SALDO FAVOR  - Aplica lo Contabilizado pero dias no devengados
            'Despues de todos los conceptos y antes de descuentos de ley

            ' SALDO DE PERCEPCIONES ----------------------------------------------------------------
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' SALDO DE PERCEPCIONES ----------------------------------------------------------------


            'Calcular el I S P T
            '=====================================================
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            ' T O T A L   P R E V I O   D E   I S R
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Considerando Disminucion de ISR
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            'Vale de Despensa 
            '=====================================================
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '54 Fondo de Ahorro
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' K A R D E X -------------------------------------------------------------
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                ' Concept 56 is computed only when DVIG is positive. d_66_SEGURO_VIVIENDA_FIN_
                ' below requires both a positive DVIG and a nonzero 56.
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If

            'IMPORTANTE
            '================================================
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' d_58 runs before d_58A. For company 009 it reads the annual collection's accumulated
            ' 58A, not the 58A that this run sets next.
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            ' -------- 59 COMEDOR EMPLEADOS
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' -------- 61 P R E S T A M O S   --- ANTICIPO DE SUELDO
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Fomento Vivienda
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'P R O V I S I O N E S ---------------------------------------------------------------------------------------
            '=====================================================
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Provisión Complemento INFONAVIT
            '=====================================================
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' P E R C E P C I O N E S   Y   D E D U C C I O N E S   T O T A L E S -------------------------------------------------------
            ' **********  NUEVO CALCULO DE PERCEPCIONES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' **********  NUEVO CALCULO DE DEDUCCIONES
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '-----------------------------------------------------
            'CHEQUE DE NOMINA ELECTRONICO
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '=====================================================

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try

    End Sub

End Class
End Namespace
