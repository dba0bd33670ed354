' Computes the concept amounts of one worker's leave settlement by reading and writing items of a
' shared CLS_COLLECTION_CONCEPTOS keyed by concept code. ProcesarCalculoFiniquito runs the fixed
' sequence: day counts, perceptions, the PERC/EXEN/PGR1 totals, balances and deductions,
' provisions, then the final totals and net cash. Most calculations follow one pattern: a
' Capturado item takes its amount from Cap1, Cap2 or Cap3, and otherwise the amount is derived
' from the worker, the period, annual accumulations (mANUALES), balances (mSALDOS) or settlement
' data (mFINIQUITO). Capped concepts put the exempt part in a companion EX item and in Exento, and
' add the remainder to PGR1 or PGR2. Because later steps read Totals written by earlier ones, call
' order matters, and each method here catches its own exceptions with a MessageBox, so a failure
' does not stop the sequence.
Imports MINETRA.DATASERVER.v5.SQLFACIL.DATA.COMANDOS.SELECT
Imports MINETRA.DATASERVER.v5.SQLFACIL.DATA.COMANDOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Declares no fields of its own: every value it works on arrives through the collections and
''' objects passed to each method, so results exist only in those collections after a call.
''' </summary>
Public Class CLS_WELNOMEX_fin
    Inherits CLS_WELNOMEX

#Region "Constructors"



#End Region


#Region "Public Methods : FINIQUITOS"


    ''' <summary>
    ''' Splits concepts 10, 17 and 18 into Exento and Gravado against one shared cap of base * 5 *
    ''' iTurno, where each later concept only gets what the earlier EX items left; concept 11 is
    ''' always wholly Gravado. Taxable parts are added to PGR1, which is never reset here.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN( _
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                Dim iTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                Dim iHRS_EX_10_T1 As Double
                Dim iExenPago_10 As Double
                Dim iExenPago_17 As Double

                ' Only 10, 11 and EX10 start from zero; 17, 18, EX17 and EX18 keep any Total they
                ' already carried, so a non-Capturado 17 still contributes its existing EX17 to
                ' the test for 18.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' iTurno is taken from concept 10's Cap1 even when 10 is not Capturado, and it is
                ' reused by 17 and 18: Cap1 of 8 gives 1, Cap1 of 9 or more gives 2, doubling the
                ' cap.
                Dim iTurno As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Cap1 is used as a count and paid at twice the hourly share of the daily
                        ' wage: SueldoDiario 400, Cap1 4 gives 400 / 8 * 2 * 4 = 400. When Cap1
                        ' and Cap2 are both non-zero neither branch runs and Total stays at the 0
                        ' set above.
                        .Item("10").Total = iTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The base is the UMA when the item's Exento_UMA flag is set, otherwise the
                    ' minimum wage; with a base of 100 and iTurno 1 the cap is 100 * 5 * 1 = 500.
                    iExenPago_10 = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    iHRS_EX_10_T1 = iExenPago_10 * 5 * iTurno
                    ' A worker earning no more than the base has the whole amount exempt, so
                    ' nothing is added to PGR1 on this path.
                    If iTRABAJADOR.SueldoDiario <= iExenPago_10 Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' Half the amount is exempt while that half fits the cap: Total 400 gives 200
                    ' exempt and 200 added to PGR1 when the cap is 500.
                    ElseIf .Item("10").Total / 2 <= iHRS_EX_10_T1 Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Above the cap the exempt part is the cap itself: Total 1200 with cap 500
                        ' gives EX10 500 and 700 added to PGR1.
                        .Item("EX10").Total = iHRS_EX_10_T1
                        .Item("PGR1").Total += .Item("10").Total - iHRS_EX_10_T1
                        .Item("10").Exento = iHRS_EX_10_T1
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Concept 11 is paid at three times the hourly share: SueldoDiario 400, Cap1 2
                    ' gives 400 / 8 * 3 * 2 = 300, all of it Gravado and added to PGR1.
                    .Item("11").Total = iTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Here Cap1 multiplies the full daily wage rather than an eighth of it:
                        ' SueldoDiario 400, Cap1 1 gives 800.
                        .Item("17").Total = iTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    iExenPago_17 = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    iHRS_EX_10_T1 = iExenPago_17 * 5 * iTurno
                    If iTRABAJADOR.SueldoDiario <= iExenPago_17 Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' The cap is shared with concept 10: with cap 500 and EX10 already 200, a
                    ' Total of 800 has half (400) plus 200 = 600 over 500, so the else branch
                    ' runs.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= iHRS_EX_10_T1 Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Concept 17 receives only what concept 10 left of the cap: 500 - 200 =
                        ' 300 exempt, and 800 - 300 = 500 goes to PGR1.
                        .Item("EX17").Total = iHRS_EX_10_T1 - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = iHRS_EX_10_T1 - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = iTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    ' The cap is recomputed from concept 18's own Exento_UMA flag, but it is still
                    ' reduced by EX10 and EX17, which may have been capped against a different
                    ' base.
                    iExenPago_17 = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    iHRS_EX_10_T1 = iExenPago_17 * 5 * iTurno
                    If iTRABAJADOR.SueldoDiario <= iExenPago_17 Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The third concept must fit half its amount plus both earlier exempt
                        ' parts under the same cap.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= iHRS_EX_10_T1 Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' The remainder can be zero or negative when 10 and 17 used up the
                            ' cap, for example cap 500 with EX10 300 and EX17 200 leaves 0.
                            .Item("EX18").Total = iHRS_EX_10_T1 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = iHRS_EX_10_T1 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' Only EX18 is raised to 0.01; 18.Exento and 18.Gravado keep the values
                        ' computed above, so with a remainder of 0 the concept stays wholly
                        ' Gravado.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01
                    End If

                End If

            End With
        Catch ex As Exception
            ' Any exception leaves the concepts with whatever was written before it and is only
            ' shown, not rethrown.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    'p_20A_PROPORCION_VACACIONES
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        '--------------------------------------------------------------------------
        'Vacaciones = Sueldo diario * Dias correspondientes
        'Dias correspondientes = PrestacionVacaciones / 365 * Dias desde el ultimo aniversario
        '--------------------------------------------------------------------------
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    ' A Capturado 20A uses Cap1 as a day count times SueldoDiario, else Cap2 as
                    ' the amount, else 0; in every case the whole amount is Gravado and added to
                    ' PGR1.
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        ' The period runs from the latest anniversary of FechaIngreso; if
                        ' FechaBaja falls before it, the anniversary one year earlier is used so
                        ' the period ends at FechaBaja.
                        Dim AniversarioInicial As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < AniversarioInicial Then
                            'CONSIDERAR AÑO ANTERIOR
                            AniversarioInicial = DateAdd(DateInterval.Year, -1, AniversarioInicial)
                        End If
                        ' The count includes both ends: anniversary 1 March and FechaBaja 31 March
                        ' give DateDiff 30 + 1 = 31 days.
                        Dim iDiasAusentismos As Integer = DateDiff(DateInterval.Day, AniversarioInicial, mFINIQUITO.FechaBaja) + 1
                        ' Days are prorated over 365: PrestacionVacaciones 12 and 31 days give 12
                        ' / 365 * 31 ≈ 1.019 days, and with SueldoDiario 400 the amount is about
                        ' 407.67.
                        Dim iDiasTrabajados365 As Double = mTRABAJADOR.PrestacionVacaciones / 365 * iDiasAusentismos
                        Dim iImporteVacaciones As Double = iDiasTrabajados365 * mTRABAJADOR.SueldoDiario

                        Dim iTotalVacacionales As Double = .Item("20A").Total
                        Dim iPorcentajePrima As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100

                        ' Cap1 is overwritten with the computed fractional days, so the item
                        ' carries both the day count and the amount it produced.
                        .Item("20A").Cap1 = iDiasTrabajados365
                        .Item("20A").Total = iImporteVacaciones
                        ' Proportional vacation amounts are wholly Gravado, so the full amount is
                        ' added to PGR1.
                        .Item("PGR1").Total += iImporteVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
        Return Nothing
    End Function

    ''' <summary>
    ''' Chooses between the captured and proportional calculations by the Capturado flag of concept
    ''' 21 and passes the same arguments through.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '*** Aplica para toda la empresa
        '*************************************************************************
        ' Capturada: se fija el porcentaje en 25, si no se calcula proporcional
        '*************************************************************************
        Try
            With mCONCEPTOS
                With .Item("21")
                    If .Capturado Then
                        ' Cap2 is written before the call, so any Cap2 value that was captured is
                        ' replaced by 25 before the captured calculation reads the item.
                        .Cap2 = 25
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    Else
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Year-end bonus proportional to days in the leave's calendar year, less absences. The exempt
    ''' part is capped at 30 minimum wages, less what was already exempted this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mFINIQUITO As CLS_FINIQUITO)
        '--------------------------------------------------------------------------------------
        'Aguinaldo x dia = Prestacion aguinaldo / 365
        'Dias aguinaldo = Aguinaldo por dia * Dias trabajados
        'Aguinaldo = Dias Aguinaldo * Salario diario
        '--------------------------------------------------------------------------------------
        'Cap1 -> Dias aguinaldo
        'Cap2 -> Aguinaldo
        'Total -> Aguinaldo
        '--------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                Dim iTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
                ' In the captured case Cap1, when non-zero, is taken as the amount itself, not
                ' multiplied by SueldoDiario; Cap2 is the fallback and 0 the default.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    Dim iFechaInicialAguinaldo As Date
                    ' The year is FechaBaja's. Day and month are both 01, so culture date order
                    ' does not matter.
                    iFechaInicialAguinaldo = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString

                    ' The count starts on 1 January of FechaBaja's year, or on FechaIngreso when
                    ' the worker joined that day or later.
                    If mFINIQUITO.FechaIngreso >= iFechaInicialAguinaldo Then
                        iFechaInicialAguinaldo = mFINIQUITO.FechaIngreso
                    End If

                    Dim dtAus As DataTable = iTRABAJADOR.GetAusentismos
                    Dim strCriterioAus As String
                    Dim iDiasAusFaltas As Integer
                    If dtAus IsNot Nothing Then
                        ' DataTable.Select expects dates inside #...# in month/day/year form, so
                        ' both bounds are formatted as MM/dd/yyyy whatever the machine's culture;
                        ' only absence types F, P, X and S reduce the days.
                        strCriterioAus = "(fecha_ausentismo>=#" & Format(iFechaInicialAguinaldo, "MM/dd/yyyy") & "#) AND " & _
                          "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                          "(tipo_ausentismo IN ('F','P','X','S'))"
                        ' Each matching row counts as one day; when GetAusentismos returns Nothing
                        ' the count stays 0.
                        iDiasAusFaltas = dtAus.Select(strCriterioAus).Length
                    End If
                    ' Days between the start and FechaBaja, less the absences, plus one to include
                    ' both ends.
                    Dim iDiasAusentismos As Integer = DateDiff(DateInterval.Day, iFechaInicialAguinaldo, mFINIQUITO.FechaBaja)
                    iDiasAusentismos = iDiasAusentismos - iDiasAusFaltas
                    ' When FechaBaja is before the start date, for example a FechaIngreso later
                    ' than FechaBaja, no days are counted at all.
                    If mFINIQUITO.FechaBaja >= iFechaInicialAguinaldo Then
                        iDiasAusentismos = iDiasAusentismos + 1
                    Else
                        iDiasAusentismos = 0
                    End If

                    ' Example: PrestacionAguinaldo 15 gives 15 / 365 per day; 86 days give about
                    ' 3.534 days, and with SueldoDiario 400 about 1413.70.
                    Dim iAguinaldoDia As Double = iTRABAJADOR.PrestacionAguinaldo / 365
                    Dim iDiasTrabajados As Integer = iDiasAusentismos
                    Dim iAguinaldo As Double = iAguinaldoDia * iDiasTrabajados * iTRABAJADOR.SueldoDiario

                    ' Cap1 keeps the fractional day count, while Total keeps the amount.
                    .Item("30").Cap1 = iAguinaldoDia * iDiasTrabajados
                    .Item("30").Total = iAguinaldo
                End If

                'tope exento
                Dim iTopeExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                ' The cap of 30 times GetSalarioMinimo_ is reduced by the EX30 already accumulated
                ' this year and floored at 0, so a year whose exemption is used up exempts nothing
                ' more.
                iTopeExento = iTopeExento - mANUALES.Item("EX30").AcumuladoAnual
                iTopeExento = IIf(iTopeExento < 0, 0, iTopeExento)

                ' Both captured and computed Totals go through the cap: minimum 100 gives a cap of
                ' 3000; with 2000 already accumulated, 1000 remains, so a Total of 1413.70 gives
                ' EX30 1000 and 413.70 added to PGR2.
                If .Item("30").Total > iTopeExento Then
                    .Item("EX30").Total = iTopeExento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = iTopeExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    ' Under the cap the whole amount is exempt, so the PGR2 addition is 0.
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets only Cap1 and Total of concept 32; it writes no Exento, Gravado or PGR amounts.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado Then
                    ' Captured values are tried in order: Cap1 as days times SueldoDiario, then
                    ' Cap2, then Cap3 as amounts, else 0.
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
                    ' The settlement fields are tried in a fixed priority: amount, months, days,
                    ' then seniority days; when all are 0 neither Cap1 nor Total is changed.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' With a given amount, Cap1 is set to its equivalent in days: 12000 at
                        ' SueldoDiario 400 gives 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each: 3 months give Cap1 90 and Total 90 * 400 =
                        ' 36000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays at the lower of SueldoDiario and twice GetSalarioMinimo_; only Cap1 and Total of
    ''' concept 33 are written.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mFINIQUITO As CLS_FINIQUITO)
        '**********************************************************************
        ' Tope: dos salarios minimos diarios
        '**********************************************************************
        Try
            Dim iSalarioMin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            With mCONCEPTOS.Item("33")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A captured Cap1 is a day count paid at the capped daily rate: minimum
                        ' 100 and SueldoDiario 400 give 200 per day, while a salary equal to twice
                        ' the minimum uses the salary, which is the same value.
                        If mTRABAJADOR.SueldoDiario > iSalarioMin * 2 Then
                            .Total = .Cap1 * (iSalarioMin * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 receives PrimaAntiguedad, and Total multiplies the daily rate by
                    ' PrimaAntiguedad and Antiguedad: 200 * 12 * 5 = 12000.
                    If mTRABAJADOR.SueldoDiario > iSalarioMin * 2 Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = iSalarioMin * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Works only when DVIG has days or 45 is Capturado; otherwise concepts 45, 49, EX49, EXEN and
    ''' PGR1 are left untouched. Vouchers are computed only on the last payroll of the month or when
    ''' captured, then capped, rounded and recorded as exempt.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim iTrabajador As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                Dim mPeriodo_ As CLS_PERIODO = mPERIODO
                iTrabajador = mTRABAJADOR

                If .Item("DVIG").Total > 0 Or .Item("45").Capturado Then
                    ' Paid days are this payroll's DVIG plus DVAC; both are Totals converted to
                    ' Integer, so fractional days are rounded.
                    Dim iDiasPagados As Integer = .Item("DVIG").Total + .Item("DVAC").Total

                    Dim iTot_Dias_Pagados_Anticipados As Integer = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                    Dim iPorcentajeVale As Double
                    Dim iBaseVale As Double
                    Dim iTotPerc_dias_pagados As Double = mANUALES.Item("01").AcumuladoMensual + mANUALES.Item("05").AcumuladoMensual + mANUALES.Item("20").AcumuladoMensual

                    ' A worker who joined within this period has no earlier days or earnings this
                    ' month, so the monthly accumulations are ignored.
                    If iTrabajador.FechaIngreso >= mPeriodo_.FechaInicial And iTrabajador.FechaIngreso <= mPeriodo_.FechaFinal Then
                        iTot_Dias_Pagados_Anticipados = 0
                        iTotPerc_dias_pagados = 0
                    End If

                    Dim iFactor As Double = GetSalarioMinimo_(iTrabajador, mPeriodo_)
                    Dim iTopeVales As Double = iFactor * 15.2
                    iTopeVales = Math.Round(iTopeVales, 0)       '*****************************************************************************************************
                    ' The cap is a fixed 1558; the minimum-wage figure computed above does not
                    ' reach the cap, but iFactor is still used for the "S" workers below.
                    iTopeVales = 1558     '********* Constante = 1558         *****************************************************************************************************
                    '################################

                    Dim iVales As Double = 0
                    'calcular vales cuando se hace la ultima nomina del mes
                    If mPeriodo_.IsMesFin Or .Item("45").Capturado Then
                        If .Item("45").Capturado Then

                            ' A captured Cap1 is the voucher amount; a captured 45 with Cap1 0
                            ' yields 0.
                            If .Item("45").Cap1 <> 0 Then
                                iVales = .Item("45").Cap1
                            Else

                                iVales = 0
                            End If
                        ElseIf Mid(iTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                            iPorcentajeVale = gPARAMS02.ValesDespensaSp
                            iVales = iFactor * 8 / 30 * (iDiasPagados + iTot_Dias_Pagados_Anticipados)
                            '########################################################################
                        Else
                            iPorcentajeVale = gPARAMS02.ValesDespensaCp
                            'base = anticipados(1 5 20) + pagados(1 5 20)
                            iBaseVale = .Item("01").Total + .Item("05").Total + .Item("20").Total + iTotPerc_dias_pagados
                            ' Other workers get a percentage of concepts 01, 05 and 20 from this
                            ' payroll plus their monthly accumulations.
                            iVales = iBaseVale * iPorcentajeVale
                        End If
                    End If

                    'bug 24
                    'checar si Vales > tope y registrarlo como exento si es el caso
                    If iVales > iTopeVales Then
                        iVales = iTopeVales
                    End If

                    ' Rounds to whole units with only fractions above one half going up: 800.6
                    ' becomes 801, while 800.5 becomes 800.
                    If iVales - Fix(iVales) > 0.5 Then
                        iVales = Fix(iVales) + 1
                    Else
                        iVales = Fix(iVales)
                    End If
                    .Item("45").Total = iVales
                    ' Since iVales was already capped, the exempt part always equals Total here,
                    ' so the PGR1 addition below is 0.
                    Dim iExentoVale As Double = IIf(.Item("45").Total <= iTopeVales, .Item("45").Total, iTopeVales)

                    ' EX49 also increases EXEN, which this method accumulates rather than resets.
                    .Item("EX49").Total = iExentoVale
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                    .Item("49").Exento = iExentoVale
                    ' Gravado of concept 49 uses 49's own Total, not the Total just written to 45.
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & iTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Must run after p_45_ValesDespensa_FIN because the uncaptured case copies 45's Total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("53").Capturado Then
                    ' A captured Cap1 sets both 53 and 45 to that amount; a captured 53 with Cap1
                    ' 0 changes neither.
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Relies on p_42_FondoAhorro having already set concept 42's Total for this payroll.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '*** Aplica para toda la empresa
        '***************************************************************************
        ' Dev Fondo Ahorro = Saldo 54 + Saldo 54A + Fondo de ahorro (42) * 2
        '                  - Devoluciones ya pagadas en el año
        '***************************************************************************

        Try

            ' The annual accumulation of 54B is what was already returned this year and is
            ' subtracted from the refund.
            Dim iDEV_PEND As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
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
                ElseIf mSALDOS.Item("54") IsNot Nothing Then

                    ' Example: balance 54 of 5000, balance 54A of 1000 and concept 42 of 500 with
                    ' 2000 already returned give 5000 + 1000 + 1000 - 2000 = 5000.
                    .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOS.Item("42").Total * 2 - iDEV_PEND
                    ' The same amount is recorded in EX44.
                    mCONCEPTOS.Item("EX44").Total = .Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets DVIG as worked days net of DVAC, which must already be computed; the result is never
    ''' below 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'calculo general para todas las empresas
        Dim iTrabajador As CLS_TRABAJADORc
        Try
            iTrabajador = mTRABAJADOR
            Dim mPeriodo_ As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' A non-zero Cap1 or a Capturado flag makes Cap1 the day count.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1

                ElseIf gPARAMS02.PagoConfianza Then
                    'SA
                    If iTrabajador.TipoTrabajador.Trim <> "SA" And mPeriodo_.IsMesFin Then
                        ' With PagoConfianza, non-"SA" workers at month end are limited to 15 days
                        ' when both the period and their worked days exceed that: 16 worked and 3
                        ' vacation days give 15 - 3 = 12.
                        If mPeriodo_.Dias >= 15 And iTrabajador.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = 15 - .Item("DVAC").Total
                        Else
                            .Item("DVIG").Total = iTrabajador.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = iTrabajador.DiasTrabajados - .Item("DVAC").Total
                    End If
                Else
                    .Item("DVIG").Total = iTrabajador.DiasTrabajados - .Item("DVAC").Total
                End If

                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & iTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
        Return Nothing
    End Function

    'DAUS_DiasAusentismos()
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates
        ' into DAUS and subtracts them from DVIG, so DVIG must already hold worked days; DVIG
        ' never goes below 0.
        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO


                        Dim iMesSigAdmonNom As Integer = .FechaCorteFinal.Month.ToString - 1
                        Dim iAnioSigAdmonNom As Integer = .FechaCorteFinal.Year.ToString
                        If iMesSigAdmonNom <= 0 Then
                            iMesSigAdmonNom = 12
                            iAnioSigAdmonNom = iAnioSigAdmonNom - 1
                        End If
                        Dim iFechaInicial As Date = "23/" & iMesSigAdmonNom & "/" & iAnioSigAdmonNom

                        'fin para el siguiente periodo
                        Dim iFechaFinal As Date = "22/" & .FechaCorteFinal.Month.ToString & "/" & .FechaCorteFinal.Year.ToString

                        'En lugar de hacer un select y obtener el total de días restarle los faltantes y 
                        'usar una sola variable de días de ausentismo,
                        'poniémdolo en días naturales, rojos y vació,

                        Dim dtAus As DataTable = mTRABAJADOR.GetAusentismos
                        Dim strCriterioAus As String
                        Dim iDiasAusentismos As Integer

                        If dtAus IsNot Nothing Then
                            ' Dates go into the DataTable filter as #MM/dd/yyyy#, the form Select
                            ' parses regardless of culture.
                            strCriterioAus = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                              "(fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                              "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                            ' One row counts as one day; when GetAusentismos returns Nothing, DAUS
                            ' becomes 0 and DVIG is unchanged.
                            iDiasAusentismos = dtAus.Select(strCriterioAus).Length
                        End If

                        ' Incapacidades, se calculan aparte
                        mCONCEPTOS.Item("DAUS").Total = 0
                        '.Total -> Dias ausentismos(faltan descuentan dias, Incap suptan días)
                        '.Cap1 ->  Incapacidad en días
                        '.Cap2 -> Importe df dia de incap

                        mCONCEPTOS.Item("DAUS").Total = iDiasAusentismos

                        ' Example: DVIG 15 with 2 matching absences becomes 13.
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
        Return Nothing
    End Function

    ''' <summary>
    ''' Computes net pay as PERC - DEDU, rounds it to whole units and books the difference in REDO
    ''' as an extra deduction, so PERC - DEDU equals TOTA afterward.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*** Aplica para toda la empresa
        Try

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                'calculo cheque y redondeo
                Dim Ent As Double = Math.Round(.Item("TOTA").Total, 0)
                ' Math.Round uses banker's rounding by default: 8500.60 gives 8501 and REDO -0.40,
                ' 8500.40 gives 8500 and REDO 0.40, and 8500.50 gives 8500.
                Dim Deci As Double = .Item("TOTA").Total - Ent
                Deci = Math.Round(Deci, 2)
                .Item("REDO").Total = Deci
                .Item("TOTA").Total = Ent
                ' Adding REDO keeps the totals consistent: with PERC 10000.60 and DEDU 1500, DEDU
                ' becomes 1499.60 and 10000.60 - 1499.60 = 8501.
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs EXENTOS_INDEMNIZACION_G_ with the same arguments and only adds a MessageBox for any
    ''' exception.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "ProcesarCalculoFiniquito"



    ''' <summary>
    ''' Runs the whole settlement for one worker in a fixed order; LiqPrestamos and the "F" code are
    ''' passed only to fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, _
                                     ByVal LiqPrestamos As Boolean)

        Try

            ' Day counts come first because later steps read them, for example
            ' p_45_ValesDespensa_FIN reads DVIG and DVAC.
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Dias de vacaciones   DIAS
            c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Dias de ausentismos  DIAS
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Dias trabajados  DIAS
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Dias de descanso    DIAS
            'FIN DIAS#########################################################################

            '*********************************************************************************************************
            '**************************************INCAPACIDAD********(DINCAP)****************************************
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Extras
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Extras
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Extras
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Extras
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Extras
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)  'Extras
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)   'Extras
            ' The taxable parts of 10, 11, 17 and 18 land in PGR1 here, before
            ' c_PGR1_PERCEPCION_GRAVADA_ runs.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)  'Tiempo extras
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'Anticipo sueldo
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Gratificaciones en nómina
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'extras 16/Nov/2011 bug 21
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'extras 16/Nov/2011 bug 21
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Both vacation calculations run; p_20 writes concept 20, while p_20A writes concept
            ' 20A.
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)                         'PARA NOMINA NORMAL (NO FINIQUITOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)   'FINIQUITOS
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)     'Vacaciones
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'extras
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Extras
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS) '29/Nov/2011 b-24, alimentos extras
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)     'Aguinaldo
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)   'Indemnizaciones
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'Extras
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)  'Prima de antigüedad
            ' Called right after concepts 32 and 33 have their Totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)     'extras
            ' p_42_FondoAhorro must precede d_54B_DevFondoAhorroTrabajador, which reads concept
            ' 42's Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)          'extras
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)    'extras
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'extras
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'extras

            ' Perception, exempt and taxable totals are computed before deductions, which may read
            ' them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  ' Descuento de article 86 reglamento
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)  'Ajuste calculo isr
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Runs after p_45_ValesDespensa_FIN so concept 53 can mirror or override concept 45's
            ' Total.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54B_DevFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'PROVISIONES
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC and DEDU are computed again after all deductions so the net cash step uses
            ' final totals.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Net and REDO are set only after DEDU is final, because REDO is itself added to DEDU.
            c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception : MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)

        End Try
    End Sub
#End Region

End Class
