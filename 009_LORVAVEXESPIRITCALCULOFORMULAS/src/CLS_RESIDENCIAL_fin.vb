' Computes one worker's settlement run. Each method reads the worker, the period and, where
' passed, annual, balance or settlement data. It writes Cap1, Total, Exento and Gravado into
' concept entries looked up by code in the shared mCONCEPTOS collection, and writes or adds taxed
' and exempt amounts into running entries such as PGR1, PGR2, PGR3, EX44 and EXEN.
' ProcesarCalculoFiniquito calls the steps in a fixed order (day counters, earnings with their
' exempt splits, fund and voucher liquidations, sums, tax and deductions, provisions and closing
' totals), and later steps read what earlier ones left behind. The Function members never return a
' value and act only through these side effects. Apart from the driver, every method catches its
' own exceptions and only shows a message box, so a failure leaves that concept half-written while
' the run goes on.
Partial Public Class CLS_RESIDENCIAL_fin
    Inherits CLS_RESIDENCIAL

#Region " COMUNES "

    Dim OPERACION As String

#End Region

#Region "  01 - SUELDO  "
#End Region

#Region "  02 - v SEPTIMO DIA  "
#End Region

#Region "  10 - HORAS EXTRAS  "

    ''' <summary>
    ''' Prices concepts 10 and 11 from captured hours, and 17 and 18 from captured days or amounts.
    ''' It then splits 10, 17 and 18 into exempt and taxed parts against a cap of the same form,
    ''' which they use up in that order: 17 may use only what EX10 left, and 18 only what EX10 and
    ''' EX17 left. Taxed parts are added to PGR1. The order of the blocks matters, because moving 17
    ''' or 18 ahead of 10 would let them claim the cap first.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' 0. INICIALIZA VARIALES
                .Item("10").Total = 0
                ' Only 10, 11 and EX10 are zeroed here; 17, 18, EX17 and EX18 keep whatever they
                ' held on entry until a branch below assigns them.
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                Dim Doble As Integer
                ' Doble is 1 when Cap1 of concept 10 is below 9 and 2 otherwise, and the same
                ' value scales the exempt cap of 10, 17 and 18; with a base of 100, Cap1 = 10
                ' gives a cap of 100 × 5 × 2 = 1000, while Cap1 = 4 gives 500.
                Doble = IIf(.Item("10").Cap1 < 9, 1, 2) ' es doble si son menos de 9 hrs.

                ' 1. calcula HORAS EXTRAS DOBLES ......................................................................
                If (.Item("10").Capturado) Then

                    ' Cap1 is a count of hours at twice the hourly rate SueldoDiario / 8:
                    ' SueldoDiario 400 and Cap1 3 give 400 / 8 × 2 × 3 = 300. When Cap1 and Cap2
                    ' are both set or both zero, neither branch runs and Total stays at the zero
                    ' assigned above.
                    If (.Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0) Then
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    If (.Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0) Then
                        ' A Cap2 amount is taken as the total unchanged, but only when no hours
                        ' were captured.
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    Dim UMA As Double
                    ' The exempt base is either the daily UMA parameter or SalarioMinimoDf, chosen
                    ' by this concept's Exento_UMA flag; the wage comparison below uses the same
                    ' base.
                    UMA = IIf(.Item("10").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    Dim ExentoHrsExtras As Double
                    ExentoHrsExtras = UMA * 5 * Doble

                    ' 3b. exenta parte ....................................................................................
                    If mTRABAJADOR.SueldoDiario <= UMA Then
                        ' At or below the base the whole total is exempt, Gravado becomes 0 and
                        ' PGR1 is not increased.
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else

                        ' 3b.a Cincuenta por ciento de las percepciones ordinarias................................
                        If (.Item("10").Total / 2) <= ExentoHrsExtras Then
                            ' Half the total is exempt while that half fits under the cap: with
                            ' Total 300 and cap 1000, Exento and EX10 are 150 and PGR1 grows by
                            ' 150.
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' 3b.b El resto queda gravado .........................................................
                            .Item("EX10").Total = ExentoHrsExtras
                            ' Past the cap only the cap is exempt: with Total 3000 and cap 1000
                            ' the half (1500) is too large, so Exento is 1000 and PGR1 grows by
                            ' 2000.
                            .Item("PGR1").Total += (.Item("10").Total - ExentoHrsExtras)
                            .Item("10").Exento = ExentoHrsExtras
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                ' 2. calcula HORAS EXTRAS TRIPLES .....................................................................
                If (.Item("11").Capturado) Then

                    ' Triple hours use only Cap1, at three times SueldoDiario / 8: SueldoDiario
                    ' 400 and Cap1 2 give 300, which goes to PGR1 with no exempt share.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total

                    ' 3a. Todas las horas extras son gravadas
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 pays twice SueldoDiario per Cap1 day (SueldoDiario 400 and Cap1 1
                ' give 800) or takes a Cap2 amount, then draws from the cap left after concept 10;
                ' it uses its own Exento_UMA flag but the Doble factor derived from concept 10.
                If (.Item("17").Capturado) Then
                    ' 1.0 Vacaciones doble si trabajo ============================================================
                    If (.Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0) Then
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If

                    If (.Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim UMA As Double
                    UMA = IIf(.Item("17").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    Dim ExentoHrsExtras As Double
                    ExentoHrsExtras = UMA * 5 * Doble

                    ' 3. exenta parte ....................................................................................
                    If mTRABAJADOR.SueldoDiario <= UMA Then
                        ' In the wage-at-or-below-base branch EX10 is not consulted, so the whole
                        ' of 17 is exempt even when EX10 already holds a value.
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else

                        ' 3a. Cincuenta por ciento de las percepciones ordinarias....................................
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= ExentoHrsExtras Then
                            ' The test adds half of 17 to what EX10 already used. With cap 1000,
                            ' EX10 600 and Total 1000, the sum 500 + 600 exceeds 1000, so the else
                            ' branch gives EX17 400 and PGR1 grows by 600.
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' 3a. El resto queda gravado ...........................................................

                            .Item("EX17").Total = ExentoHrsExtras - .Item("EX10").Total
                            ' PGR1 takes what is left of 17 after its share of the cap, which here
                            ' is Total minus EX17 rather than half the total.
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = ExentoHrsExtras - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                ' Concept 18 repeats the steps of 17, with the cap reduced by both EX10 and EX17.
                If (.Item("18").Capturado) Then
                    ' 1.0 Vacaciones doble si trabajo ============================================================
                    If (.Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0) Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If

                    If (.Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim UMA As Double
                    UMA = IIf(.Item("18").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    Dim ExentoHrsExtras As Double
                    ExentoHrsExtras = UMA * 5 * Doble

                    ' 3. exenta parte ....................................................................................
                    If mTRABAJADOR.SueldoDiario <= UMA Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else

                        ' 3a. Cincuenta por ciento de las percepciones ordinarias...................................
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= ExentoHrsExtras Then
                            ' When half of 18 plus EX10 and EX17 fits under the cap, half of 18 is
                            ' exempt: with cap 1000, EX10 300, EX17 200 and Total 600, the sum 300
                            ' + 500 = 800 fits, so EX18 is 300.
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' 3a. El resto queda gravado ...........................................................

                            .Item("EX18").Total = ExentoHrsExtras - .Item("EX10").Total - .Item("EX17").Total
                            ' Otherwise 18 gets whatever cap remains after EX10 and EX17, and the
                            ' rest of its total goes to PGR1; with EX10 600 and EX17 400 that
                            ' remainder is 0.
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = ExentoHrsExtras - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' An EX18 total at or below zero, as with a fully used cap, is raised to
                        ' 0.01; this runs only in the wage-above-base branch and does not touch
                        ' the Exento field of 18.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If

                    End If
                End If

            End With
        Catch ex As Exception
            ' The error is only shown: totals written so far stay in mCONCEPTOS and the driver
            ' carries on with the next concept.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "  20A - VACACIONES PROPORCIONALES (LIQUIDACIÓN) "

    ''' <summary>
    ''' Fills concept 20A with proportional vacation pay, either from capture (Cap1 days at
    ''' SueldoDiario, or a Cap2 amount) or from the day balance plus the days accrued since the
    ''' cut-off. All of it is added to PGR1 as taxed, and the day count then seeds concept 21. It
    ''' must run before p_21_PRIMA_VACACIONAL_FIN_, which branches on the Capturado flag set here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The inner With over mCONCEPTOS shadows this one, so every leading-dot member below
            ' refers to the concepts collection; the worker is reached through mTRABAJADOR
            ' explicitly.
            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("20A").Capturado) Then
                        ' 1.0 VACACIONES CAPTURADAS ===========================================================================
                        If (.Item("20A").Cap1 <> 0) Then
                            ' In the captured branch Cap1 counts days, not money: Cap1 5 with
                            ' SueldoDiario 400 gives 2000. A zero Cap1 falls through to Cap2, and
                            ' both zero give 0.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf (.Item("20A").Cap2 <> 0) Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If

                        ' The captured total goes to PGR1 whole, since 20A is never given an
                        ' exempt part.
                        .Item("PGR1").Total += .Item("20A").Total

                        ' 2. TODO EL BONO DE VACACIONES ES GRAVADO =============================================================
                        .Item("20A").Exento = 0

                        ' 3. CONCEPTO GRAVADO CALCULADO SALARIO - EXENTO =======================================================
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    Else

                        ' VACACIONES NO FUERON CAPTURADAS, CALCULO NORMAL .......................................................
                        ' 1. CORTE PARA CALCULOS ONERIOSOS DIAS Y PRIMA VACACIONAL ==============================================
                        Dim tmp_saldo_vacaciones As Double
                        ' The starting balance comes from GetSaldoDiasVacaciones for the trimmed
                        ' worker key and is added to the accrued fraction below.
                        tmp_saldo_vacaciones = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)

                        ' The cut-off starts at the date fnUltimoAniversario returns for the hire
                        ' date. When the leave date falls before it, the cut-off steps back one
                        ' year so the accrual span does not start after the leave date.
                        Dim tmp_fecha_corte As Date = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                        If (mTRABAJADOR.FechaBaja < tmp_fecha_corte) Then
                            tmp_fecha_corte = DateAdd(DateInterval.Year, -1, tmp_fecha_corte)
                        End If

                        ' ================================================================
                        Dim tmpDiasTotales As Integer = (DateDiff(DateInterval.Day, _
                                                                  tmp_fecha_corte, _
                                                                  mTRABAJADOR.FechaBaja) + 1)

                        Dim tmp_dias_prestacion_anuales As Double
                        tmp_dias_prestacion_anuales = mTRABAJADOR.PrestacionVacaciones

                        Dim PrestacionVacaciones As Double
                        ' Annual vacation days are spread over 365 calendar days; 12 annual days
                        ' accrue about 0.0329 days per day.
                        PrestacionVacaciones = tmp_dias_prestacion_anuales / 365

                        Dim tmp_dias_vacaciones As Double
                        Dim tmp_prima_vacacional As Double
                        tmp_dias_vacaciones = 0
                        tmp_dias_vacaciones += tmp_saldo_vacaciones
                        ' The span counts both ends (DateDiff plus one). With 100 days in the
                        ' span, 12 annual days and a balance of 2, the days are 2 + 12 / 365 × 100
                        ' ≈ 5.29, and SueldoDiario 400 makes the total ≈ 2115.07.
                        tmp_dias_vacaciones += (PrestacionVacaciones * tmpDiasTotales)
                        tmp_prima_vacacional = tmp_dias_vacaciones * mTRABAJADOR.SueldoDiario

                        ' Cap1 keeps the day count, not the amount, because the step at the end
                        ' copies it to concept 21.
                        .Item("20A").Cap1 = tmp_dias_vacaciones
                        .Item("20A").Total = tmp_prima_vacacional
                        .Item("PGR1").Total += tmp_prima_vacacional

                        ' 2. TODO EL BONO DE VACACIONES ES GRAVADO =============================================================
                        .Item("20A").Exento = 0

                        ' 3. CONCEPTO GRAVADO CALCULADO SALARIO - EXENTO =======================================================
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If

                    ' Concept 21 is seeded only when it has neither a Cap1 value nor the capture
                    ' flag, and setting Capturado sends p_21_PRIMA_VACACIONAL_FIN_ down its
                    ' captured branch. After a 20A captured as a Cap2 amount, its Cap1 is 0, so
                    ' concept 21 is seeded with 0 days.
                    If (mCONCEPTOS.Item("21").Cap1 = 0) And Not (mCONCEPTOS.Item("21").Capturado) Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

#End Region

#Region "  21 -v PRIMA VACACIONAL  "
    ''' <summary>
    ''' Chooses between the two routines for concept 21. When it is marked captured, including when
    ''' p_20A_VacacionesProporcion marked it, Cap2 is first overwritten with the worker's f_pvaca
    ''' and the captured routine runs; otherwise the proportional routine runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("21").Capturado) Then
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "  30 - v AGUINALDO PROPORCIONAL  "
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured aguinaldo takes Cap1 or Cap2 as a money amount; unlike 20A, Cap1 is
                ' not multiplied by a wage. The exempt split after this If applies to captured and
                ' computed totals alike.
                If (.Item("30").Capturado) Then

                    ' 1.0 AGUINALDO CAPTURADO ===========================================================================
                    If (.Item("30").Cap1 <> 0) Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf (.Item("30").Cap2 <> 0) Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' DETERMINA FECHA DE CORTE PARA LA PRESTACION DE AGUINALDO ========================================
                    Dim tmp_fecha_corte As Date = CDate("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString)

                    ' The cut-off year comes from FechaBaja, and "01/01" reads the same in
                    ' day-first and month-first order. Workers hired that year start counting at
                    ' their hire date.
                    If CDate(mTRABAJADOR.FechaIngreso) >= tmp_fecha_corte Then
                        tmp_fecha_corte = mTRABAJADOR.FechaIngreso
                    End If

                    ' ================================================================
                    Dim r As DataTable
                    Dim ausentismos_totales As Integer = 0
                    Dim select_r As String = String.Empty
                    ' When GetAusentismos returns Nothing the absence count stays 0 and every day
                    ' in the span counts.
                    r = mTRABAJADOR.GetAusentismos
                    If (r IsNot Nothing) Then
                        ' DataTable.Select expects date literals between # signs in month/day/year
                        ' order, hence the explicit MM/dd/yyyy format whatever the current
                        ' culture. Both ends are inclusive, and only the listed tipo_ausentismo
                        ' codes are counted.
                        select_r = "(fecha_ausentismo>=#" & Format(tmp_fecha_corte, "MM/dd/yyyy") & "#)" & _
                                  " AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                  " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        ' The count is of matching rows, so two rows on the same date reduce the
                        ' days by two.
                        ausentismos_totales = r.Select(select_r).Length
                    End If

                    ' 2. DIAS DE PRESTACION DE AGUINALDO ANUALES =====================================================
                    Dim tmp_dias_pres_anuales As Double
                    tmp_dias_pres_anuales = mTRABAJADOR.PrestacionAguinaldo

                    Dim PrestacionVacaciones As Double
                    Dim DiasAguinaldo As Integer

                    Dim Prop_Aguinaldo As Double = 0.0
                    Dim Prop_AguinaldoM As Double = 0.0

                    ' PrestacionVacaciones here holds the daily accrual of aguinaldo days,
                    ' PrestacionAguinaldo / 365.
                    PrestacionVacaciones = tmp_dias_pres_anuales / 365


                    ' Days run from the cut-off to the leave date, less the counted absences, plus
                    ' one for the inclusive end; a leave date before the cut-off gives 0. With 99
                    ' days between the dates and 4 absences, DiasAguinaldo is 99 − 4 + 1 = 96.
                    DiasAguinaldo = DateDiff(DateInterval.Day, tmp_fecha_corte, mTRABAJADOR.FechaBaja) - ausentismos_totales
                    If (mTRABAJADOR.FechaBaja >= tmp_fecha_corte) Then
                        DiasAguinaldo += 1
                    Else
                        DiasAguinaldo = 0
                    End If

                    ' Continuing with 15 annual days and SueldoDiario 400: 15 / 365 × 96 ≈ 3.945
                    ' days, so the amount is ≈ 1578.08.
                    Prop_Aguinaldo = (PrestacionVacaciones) * (DiasAguinaldo)
                    Prop_AguinaldoM = Prop_Aguinaldo * mTRABAJADOR.SueldoDiario

                    ' In the computed case Cap1 holds days and Total holds money.
                    .Item("30").Cap1 = Prop_Aguinaldo
                    .Item("30").Total = Prop_AguinaldoM

                End If

                ' 2. DEDUCCION DE EXCENTO AL AGUINALDO (ART 87 LFT) 30 VECES EL SM vigente ======================
                Dim ExentoAguinaldo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                ' DATO DE TOTAL ANUAL EXENTO 30 veces el salario minimo 
                ExentoAguinaldo = ExentoAguinaldo - mANUALES.Item("EX30").AcumuladoAnual
                ' The yearly exemption is 30 times the GetSalarioMinimo_ value, less what EX30 has
                ' already accumulated this year, floored at 0. With a wage of 100 and 2500
                ' accumulated, 500 remains, so an aguinaldo of 1578.08 gives EX30 500 and adds
                ' 1078.08 to PGR2.
                ExentoAguinaldo = IIf(ExentoAguinaldo < 0, 0, ExentoAguinaldo)

                ' 2. CALCULO DE EXCENTO AGUINALDO Y GRAVADO EXCEDENTE =========================================================
                If (.Item("30").Total > ExentoAguinaldo) Then
                    ' Above the remaining exemption only the exemption itself is exempt, and the
                    ' excess goes to PGR2.
                    .Item("EX30").Total = ExentoAguinaldo
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = ExentoAguinaldo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the remaining exemption the whole total is exempt and PGR2 grows by
                    ' 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
#End Region

#Region "  31 - v PTU   "
#End Region

#Region "  32 - v INDEMNIZACION  "
    ''' <summary>
    ''' Fills concept 32 by one of three paths. Captured and ClaveFiniquito not F05: Cap1 days at
    ''' SueldoDiario, else a Cap2 or Cap3 amount. Not captured and not F05: from the settlement
    ''' record, trying AntiguedadMonto, IndemnizacionMeses (30 days per month), IndeminizacionDias
    ''' and AntiguedadDias in that order. F05: the same order with Cap3 of 32 as the daily rate, and
    ''' the capture flag is not consulted. Exento, Gravado and the PGR sums are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")

                If (.Capturado And Not mFINIQUITO.ClaveFiniquito = "F05") Then
                    If (.Cap1 <> 0) Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf (.Cap2 <> 0) Then
                        .Total = (.Cap2)
                    ElseIf (.Cap3 <> 0) Then
                        .Total = (.Cap3)
                    Else
                        .Total = 0
                    End If

                ElseIf Not (mFINIQUITO.ClaveFiniquito = "F05") Then
                    ' When all four settlement fields are 0 no branch runs, and Cap1 and Total
                    ' keep their entry values.
                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        ' Cap1 expresses the amount in days: AntiguedadMonto 12000 with
                        ' SueldoDiario 400 gives Cap1 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        ' Months convert at 30 days each: 3 months are 90 days, and with
                        ' SueldoDiario 400 the total is 36000.
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If

                Else

                    If (mFINIQUITO.AntiguedadMonto <> 0) Then
                        ' For F05, Cap3 of concept 32 serves as the daily rate in every branch, so
                        ' it needs a nonzero rate before this runs; AntiguedadMonto 12000 with
                        ' Cap3 400 gives Cap1 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf (mFINIQUITO.IndemnizacionMeses <> 0) Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf (mFINIQUITO.IndeminizacionDias <> 0) Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                    ElseIf (mFINIQUITO.AntiguedadDias <> 0) Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * .Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

#Region "  32A - v GRATIF. POR RETIRO DE 20 DIAS POR AÑO  "

    ''' <summary>
    ''' Fills concept 32A either from a captured Cap1 or Cap2 amount or from the settlement's
    ''' AntiguedadDias and the worker's Antiguedad. All of it is treated as taxed and added to PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim SMD As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                If (mCONCEPTOS.Item("32A").Capturado) Then

                    If (mCONCEPTOS.Item("32A").Cap1 <> 0) Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf (mCONCEPTOS.Item("32A").Cap2 <> 0) Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else

                    ' CÁLCULO .............................................................
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    ' The two factors of 365 cancel, so the day count equals AntiguedadDias ×
                    ' Antiguedad: 20 days and an Antiguedad of 5 give Cap1 100 and, with
                    ' SueldoDiario 400, a total of 40000.
                    mCONCEPTOS.Item("32A").Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))

                End If
                ' PGR3 receives the total in both the captured and the computed case.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 32B is set only when captured, from Cap1; otherwise its Total is left as it was, and
    ''' no exempt or taxed split is made here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (mCONCEPTOS.Item("32B").Capturado) Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "  33 - v PRIMA ANTIGÜEDAD "

    ''' <summary>
    ''' Fills concept 33 with the daily rate limited to twice the GetSalarioMinimo_ value. Captured:
    ''' Cap1 days at the limited rate, or a Cap2 amount. Computed: Cap1 is PrimaAntiguedad, and the
    ''' total is the limited rate × PrimaAntiguedad × Antiguedad. The exempt split is left to
    ''' c_EXENTOS_INDEMNIZACION_, which the driver calls right after.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try
            Dim tmpSalarioMinimoDf As Double
            tmpSalarioMinimoDf = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            If (mCONCEPTOS.Item("33").Capturado) Then

                ' SI FUE CAPTURADO LOS DIAS SE DEJAN TEXTUAL
                If (mCONCEPTOS.Item("33").Cap1 <> 0) Then

                    ' The limit applies only when SueldoDiario is strictly above twice the
                    ' minimum; at exactly twice, both branches give the same rate.
                    If (mTRABAJADOR.SueldoDiario > (tmpSalarioMinimoDf * 2)) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (tmpSalarioMinimoDf * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf (mCONCEPTOS.Item("33").Cap2 <> 0) Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If (mTRABAJADOR.SueldoDiario > (tmpSalarioMinimoDf * 2)) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' With a minimum of 100, SueldoDiario 400 is above 200, so the rate is 200;
                    ' PrimaAntiguedad 12 and Antiguedad 5 give 200 × 12 × 5 = 12000.
                    mCONCEPTOS.Item("33").Total = (tmpSalarioMinimoDf * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "  44/44A - LIQUIDACIÓN FONDO AHORRO TRABJADOR/EMPRESA (CTA_ACREEDORA) "
    ''' <summary>
    ''' Pays out concept 44, wholly exempt. Captured: the first nonzero of Cap1, Cap2 and Cap3.
    ''' Computed: balance 54 plus this run's concept 42 total. EX44 is assigned here and only added
    ''' to by p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first, and
    ''' p_42_FondoAhorro must already have set 42.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' 1. CALCULA PARA EL TRABAJADOR, =======================================================================
            With mCONCEPTOS.Item("44")
                If (.Capturado) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a 54 balance, Total and Exento keep their entry values and the 42
                    ' amount is added on top of them.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    ' With a 54 balance of 5000 and concept 42 at 250, Total, Exento and EX44 all
                    ' come to 5250.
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
    ''' Counterpart of concept 44 for 44A: balance 54A plus the same concept 42 amount, all exempt,
    ''' with EX44 increased rather than replaced.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' 1. CALCULA PARA la EMPRESA, =======================================================================
            With mCONCEPTOS.Item("44A")
                If (.Capturado) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    ' Continuing the example, 54A 5000 plus 42 at 250 gives 5250, and EX44 becomes
                    ' 5250 + 5250 = 10500.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#Region "  46 VALES DESPENSA  "
    ''' <summary>
    ''' Computes concept 45 from a captured Cap1 amount or from a share of SueldoDiario over the
    ''' days returned for the previous and the current month. The amount is capped at 30 times the
    ''' GetSalarioMinimo_ value and rounded to a whole amount; the exempt part goes to EX49 and
    ''' EXEN, and any excess to PGR1. d_53_VALES_DESPENSA_FIN later copies the total of 45 into
    ''' concept 53.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' ====================================================================
            Dim mes_post_periodo As CLS_PERIODO = mPERIODO
            Dim trb As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim tope_vales_despensa As Double
            Dim tmpDias_Totales As Double

            ' The day count sums what GetTrabajadorVigenteMesAnterior and
            ' GetTrabajadorVigenteMesActual return for the trimmed worker key, the Ejercicio and
            ' the MesAcumula month.
            tmpDias_Totales = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(trb.Clave.Trim, mes_post_periodo.Ejercicio, mes_post_periodo.MesAcumula)

            tmpDias_Totales += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(trb.Clave.Trim, mes_post_periodo.Ejercicio, mes_post_periodo.MesAcumula)
            Dim tmpDiasVales As Integer
            ' CInt rounds halves to the even integer, so 14.5 days become 14. The rounded value
            ' prices the voucher, while the unrounded sum decides whether one is computed at all.
            tmpDiasVales = CInt(tmpDias_Totales)

            Dim SMD As Double
            SMD = GetSalarioMinimo_(trb, mes_post_periodo)


            Dim FactorCtoExento As Double
            ' El tope esta contemplado para 30 dias
            ' El comite que emiten las tablas no cambia el tope cuando hay quincenas
            tope_vales_despensa = SMD * 30
            ' With a minimum of 100 the cap is 3000; Math.Round sends a .5 to the even whole
            ' number, so 3000.5 would become 3000.
            tope_vales_despensa = Math.Round(tope_vales_despensa, 0)

            ' PROCESA CONCEPTO COMPLETO POR CAPTURA.........................................................................
            Dim VALE_DESPENSA As Double
            VALE_DESPENSA = 0

            ' Total is reset before the branches, so a run that pays nothing leaves 45 at 0.
            mCONC.Item("45").Total = 0

            ' A captured Cap1 is used whatever the day count, and it still passes through the cap
            ' and rounding below.
            If (mCONC.Item("45").Capturado) Then
                VALE_DESPENSA = mCONC.Item("45").Cap1

            ElseIf ((tmpDias_Totales <> 0)) Then
                ' A TipoTrabajador starting with S takes the ValesDespensaSp factor, and any other
                ' the ValesDespensaCp factor; with SueldoDiario 400, 30 days and a factor of 0.1
                ' the amount is 1200.
                If ((Mid(trb.TipoTrabajador.Trim, 1, 1) = "S")) Then
                    FactorCtoExento = MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                    VALE_DESPENSA = (trb.SueldoDiario * tmpDiasVales * FactorCtoExento)

                Else

                    FactorCtoExento = MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                    VALE_DESPENSA = (trb.SueldoDiario * tmpDiasVales * FactorCtoExento)

                End If

            End If

            ' A zero amount skips the cap, the rounding and every exempt and taxed update, so
            ' EX49, EXEN and PGR1 are untouched.
            If Not (VALE_DESPENSA = 0) Then

                ' Si pagan mas de un tope del SMD a la quincena se trunca
                If (VALE_DESPENSA > tope_vales_despensa) Then
                    ' A computed 3600 against a cap of 3000 becomes 3000.
                    VALE_DESPENSA = tope_vales_despensa
                End If

                ' Redondeo de totales al entero
                If ((VALE_DESPENSA - Decimal.Truncate(VALE_DESPENSA) > 0.5)) Then
                    ' Only a fraction above one half rounds up: 1200.7 becomes 1201, while 1200.5
                    ' and 1200.3 become 1200. Decimal.Truncate receives the Double through an
                    ' implicit conversion.
                    VALE_DESPENSA = (Decimal.Truncate(VALE_DESPENSA) + Decimal.One)
                Else
                    VALE_DESPENSA = Decimal.Truncate(VALE_DESPENSA)
                End If

                mCONC.Item("45").Total = VALE_DESPENSA

                Dim valeTope As Double
                ' The cap is a whole number, and the amount was capped before being rounded, so
                ' Total never exceeds it here; valeTope equals Total and PGR1 grows by 0.
                valeTope = IIf(mCONC.Item("45").Total <= tope_vales_despensa, mCONC.Item("45").Total, tope_vales_despensa)
                mCONC.Item("EX49").Total = valeTope

                mCONC.Item("EXEN").Total += mCONC.Item("EX49").Total
                mCONC.Item("PGR1").Total += mCONC.Item("45").Total - mCONC.Item("EX49").Total

                mCONC.Item("49").Exento = valeTope
                mCONC.Item("49").Gravado = mCONC.Item("49").Total - mCONC.Item("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "  48 - AJUSTE AL NETO  "
#End Region

#Region "  49 INTERESES FONDO AHORRO POR CAJA DE AHORRO  "

    ''' <summary>
    ''' Concept 49Y takes the first nonzero captured Cap1, Cap2 or Cap3, or else the Saldo of
    ''' balance 64; with neither, Total keeps its entry value. No exempt split is made here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If (.Capturado) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mSALDOS.Item("64") IsNot Nothing Then
                    .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 49Z changes only when captured, taking the first nonzero Cap value or 0. It and 49Y
    ''' each touch only their own concept, so their order in the driver does not matter.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Z")
                If (.Capturado) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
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

#Region "  51 - ISPT + ISPTX - CALCULO DE IMPUESTO  "

    ''' <summary>
    ''' Monthly projected withholding for a settlement run. Taxable PGR1 is projected over the
    ''' periods left in the month plus what this month already accumulated, and the tax tables are
    ''' looked up by that amount. Tax and credit for the month are computed, less what IMP1 and CRED
    ''' already accumulated, and then split evenly over the remaining periods. A positive difference
    ''' becomes concept 51, and captured 51 or 51A values override the result. The driver uses this
    ''' method when ISPTProyectaPeriodo is 3.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRB As CLS_TRABAJADORc
            Dim mPERD As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS
            Dim mCONC_ANUAL As CLS_COLLECTION_CONCEPTOS

            mTRB = mTRABAJADOR
            mCONC = mCONCEPTOS
            mCONC_ANUAL = mANUALES

            ' ARTICULOS 113 Y 114 ********************************************************************************
            ' =================TAMBIEN APLICA PARA DETERMINA SUBSIDIO PARA EL EMPLEO============================
            ' ****************************************************************************************************

            ' 0a. INICIALIZA VARIABLES GENERALES PRESTACION CAJA (MATRIZ SIN BONO) ............................................
            ' ====================================================================================================
            Dim LimInf As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim ExcedenteSueldo As Double
            Dim SubsEmpleo As Double

            ' ====================================================================================================
            Dim PeriodosRestantes As Integer
            ' SecuenciasMes 2 with SecuenciaActual 1 leaves 2 periods, and the last period leaves
            ' 1; any result at or below 0 is forced to 1, which keeps the divisions below from
            ' dividing by zero.
            PeriodosRestantes = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
            PeriodosRestantes = IIf(PeriodosRestantes <= 0, 1, PeriodosRestantes)

            Dim sueldo_proyectado As Double = 0

            If ((mCONC.Item("PGR1").Capturado)) Then
                mCONC.Item("PGR1").Total = mCONC.Item("PGR1").Cap1
                sueldo_proyectado = mCONC.Item("PGR1").Total
            Else
                ' A captured PGR1 Cap1 is taken as the projected figure itself and also replaces
                ' the PGR1 total. Otherwise PGR1 5000 with 2 periods left and 1000 accumulated
                ' this month projects to 11000.
                sueldo_proyectado = (mCONC.Item("PGR1").Total * PeriodosRestantes) + mCONC_ANUAL.Item("PGR1").AcumuladoMensual
            End If

            ' ====================================================================================================
            ' INICIALIZA TABLAS DE IMPUESTOS
            Dim tbl_imp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(sueldo_proyectado)
            Dim tbl_subs As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(sueldo_proyectado)
            Dim tbl_cred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(sueldo_proyectado)


            ' CONCEPTO CAPTURADO ....................................................
            If (mCONC.Item("IMP1").Capturado) Then
                mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Cap1
            Else
                LimInf = tbl_imp.LimiteInferior
                CuotaFija = tbl_imp.CuotaFija
                Excedente = tbl_imp.Excedente / 100
                ' Tax comes from the bracket row: with projected 11000, LimiteInferior 8000,
                ' Excedente 20 (a percentage) and CuotaFija 500, the tax is 3000 × 0.20 + 500 =
                ' 1100, and an IMP1 monthly accumulation of 300 leaves 800.
                ExcedenteSueldo = (((sueldo_proyectado - LimInf)) * Excedente) + CuotaFija
                mCONC.Item("IMP1").Total = ExcedenteSueldo - mANUALES.Item("IMP1").AcumuladoMensual
            End If

            ' CONCEPTO CAPTURADO ....................................................
            If (mCONC.Item("CRED").Capturado) Then
                mCONC.Item("CRED").Total = mCONC.Item("CRED").Cap1
            Else
                CuotaFija = tbl_cred.CuotaFija
                ' The credit is the CuotaFija of the table row less the CRED amount already
                ' accumulated this month.
                mCONC.Item("CRED").Total = CuotaFija - mANUALES.Item("CRED").AcumuladoMensual
            End If

            ' DIVIDE EL CALCULO ENTRE LOS PERIODOS RESTANTES
            SubsEmpleo = (mCONC.Item("IMP1").Total - mCONC.Item("CRED").Total) / PeriodosRestantes

            ' IMP1 and CRED are divided after the difference is taken: with IMP1 800, CRED 200 and
            ' 2 periods, the difference is 300 per period, IMP1 becomes 400 and CRED 100.
            mCONC.Item("IMP1").Total = mCONC.Item("IMP1").Total / PeriodosRestantes
            mCONC.Item("CRED").Total = mCONC.Item("CRED").Total / PeriodosRestantes


            ' DETERMINACION DE SALDO POR CONTRATAR 
            If (SubsEmpleo > 0) Then
                ' A positive difference goes to 51 and zeroes 51A; a zero or negative one zeroes
                ' 51 and places the difference in 51A.
                mCONC.Item("51").Total = SubsEmpleo
                mCONC.Item("51A").Total = 0
            Else
                mCONC.Item("51").Total = 0
                mCONC.Item("51A").Total = SubsEmpleo
            End If

            ' Any nonzero 51A from the step above is cleared together with 51, so a negative
            ' difference ends with both at 0; only the capture below can leave 51A nonzero.
            If mCONC.Item("51A").Total <> 0 Then
                mCONC.Item("51").Total = 0
                mCONC.Item("51A").Total = 0
            End If

            ' SI ES CAPTURADO SE DEJA TEXTUAL
            ' =============================================================
            If (mCONC.Item("51").Capturado) Then
                mCONC.Item("51").Total = mCONC.Item("51").Cap1
                mCONC.Item("51A").Total = 0
            End If

            ' The 51A capture is checked last, so when both are captured 51A takes its Cap1 and 51
            ' ends at 0.
            If (mCONC.Item("51A").Capturado) Then
                mCONC.Item("51A").Total = mCONC.Item("51A").Cap1
                mCONC.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region " 55 - PENSION ALIMENTICIA "

#End Region

#Region "  53 - v VALES DESPENSA  "
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Determina el vale de la quincena (secuencia a pagar)
                If (.Item("53").Capturado) Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    ' Without a capture, concept 53 copies the total p_45_ValesDespensa_FIN left
                    ' in concept 45, which the driver computes earlier in the run.
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "  54B - DEV FONDO AHORRO TRABAJADOR  "
    ''' <summary>
    ''' Fills concept 54B with a captured Cap value, or else with balance 54 plus balance 54A plus
    ''' twice this run's concept 42, less what 54B has already accumulated this year. Without a 54
    ''' balance the computed branch leaves Total at its entry value.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' estandar
            Dim tot As Double

            ' CONCEPTO DEVOLUCION ACUMULADO FONDO DE AHORRO ES SOLO 1
            ' LO DEVUELVE POR LIQUIDACION TOTAL
            tot = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                ' 1. CALCULA PARA el TRABAJADOR, =======================================================================

                ' PARA EL CONCEPTO 54b  (PRIMERA INSTANCIA) BONO.
                If (.Capturado) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' A missing 54A balance counts as 0. With both balances at 5000, concept
                        ' 42 at 250 and nothing accumulated, the total is 10500, matching the EX44
                        ' built by the two liquidation steps.
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - tot
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region

#Region "  99 Sobre giros FIN "
    ''' <summary>
    ''' Concept 99 changes only when captured, taking Cap1; otherwise Total keeps its entry value.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("99").Capturado) Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " DVIG - DIAS DE NÓMINA "

    ''' <summary>
    ''' Sets DVIG from a captured or nonzero Cap1, or else from the worker's DiasTrabajados less
    ''' DVAC, so DVAC must already be filled. Under gPARAMS02.PagoConfianza, for workers not of type
    ''' SA in a month-end period, the days are limited to 15 less DVAC when the period has at least
    ''' 15 days and more than 15 were worked. The result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim trb As CLS_TRABAJADORc
            trb = mTRABAJADOR
            With mCONCEPTOS
                ' A nonzero Cap1 counts as a capture even when Capturado is False, so a Cap1 of 0
                ' is used only when the flag is set.
                If (.Item("DVIG").Cap1 <> 0) Or (.Item("DVIG").Capturado) Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1

                Else
                    ' ESTABLECE NOMINAS DE QUINCENA DE 14 DIAS (EXCEPTO SALARIO ACORDADO)
                    If (gPARAMS02.PagoConfianza) Then
                        If ((trb.TipoTrabajador.Trim <> "SA") And (mPERIODO.IsMesFin)) Then
                            ' NOMINA CON PERIODO CONTABLE QUINCENAL Y 15 VO. 30 DIAS
                            If (mPERIODO.Dias >= 15 And trb.DiasTrabajados > 15) Then
                                ' With DiasTrabajados 16, DVAC 2 and a 15-day period the result is
                                ' 15 − 2 = 13; with DiasTrabajados 14 it is 14 − 2 = 12.
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = (trb.DiasTrabajados - .Item("DVAC").Total)
                            End If
                        Else
                            .Item("DVIG").Total = (trb.DiasTrabajados - .Item("DVAC").Total)
                        End If
                    Else
                        ' SUMA TODOS LOS DIAS DISPONIBLES DE PAGO 
                        .Item("DVIG").Total = (trb.DiasTrabajados - .Item("DVAC").Total)
                    End If
                End If

                ' Negative results, such as DVAC larger than the days worked, are clamped to 0.
                If (.Item("DVIG").Total < 0) Then
                    .Item("DVIG").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


#End Region

#Region " DAUS - DIAS POR AUSENTISMOS "
    ''' <summary>
    ''' Counts the absence rows of the listed types between the period's FechaCorteInicial and
    ''' FechaCorteFinal, stores the count in DAUS and subtracts it from DVIG, so DVIG must already
    ''' be set; the result is floored at 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim trb As CLS_TRABAJADORc
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO

            trb = mTRABAJADOR


            ' DEFINE FECHA DE CORTE DEL PERIODO DE ACUMULACION DE AUSENTISMOS (DIAS PAGADOS SIN NOMINA).
            Dim mes As Integer = PER.FechaCorteFinal.Month.ToString
            Dim ano As Integer = PER.FechaCorteFinal.Year.ToString
            Dim f_final As Date
            Dim f_inicial As Date

            mes -= 1
            If (mes <= 0) Then
                mes = 12
                ano -= 1
            End If

            f_inicial = "23/" & mes & "/" & ano
            f_final = "22/" & PER.FechaCorteFinal.Month.ToString & "/" & PER.FechaCorteFinal.Year.ToString
            Dim r As DataTable
            Dim ausentismos_totales As Integer = 0
            Dim select_r As String = String.Empty
            ' With no absence table the count is 0 and DVIG is left as it was.
            r = trb.GetAusentismos
            If (r IsNot Nothing) Then
                ' Both cut dates are inclusive and written in the #MM/dd/yyyy# form that
                ' DataTable.Select needs; this list of tipo_ausentismo codes differs from the one
                ' used for the aguinaldo.
                select_r = "(fecha_ausentismo>=#" & Format(PER.FechaCorteInicial, "MM/dd/yyyy") & "#)" & _
                          " AND (fecha_ausentismo<=#" & Format(PER.FechaCorteFinal, "MM/dd/yyyy") & "#)" & _
                          " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                ausentismos_totales = r.Select(select_r).Length
            End If

            ' ======================================================================================
            With mCONCEPTOS
                ' ======================================================================================
                ' 1.2 DIAS TRABAJADOS NORMAL
                ' ==============================================================================================
                .Item("DAUS").Total = 0
                ' DAUS is overwritten on each call, so it does not accumulate, but DVIG is reduced
                ' again every time this method runs.
                .Item("DAUS").Total = ausentismos_totales

                ' ============================================================================================
                ' DESCUENTO DE AUSENTISMOS
                .Item("DVIG").Total -= .Item("DAUS").Total

                ' With DVIG 13 and 15 absences the result is clamped to 0.
                If (.Item("DVIG").Total < 0) Then
                    .Item("DVIG").Total = 0
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
#End Region

#Region "  9999 - TOTALES DE NÓMINA EN EFECTIVO"
    ''' <summary>
    ''' Sets TOTA to the net PERC − DEDU rounded to a whole amount, and moves the rounding
    ''' difference into REDO. REDO is also added to DEDU, so PERC − DEDU equals the new TOTA. PERC
    ''' and DEDU must hold their final sums before this runs.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' convierte el neto a pagar para su deposito 
                ' =====================================================
                .Item("TOTA").Total = (.Item("PERC").Total - .Item("DEDU").Total)

                ' junta el flotante para su retencion posterior
                ' ==============================================
                Dim truncado As Double = 0
                ' Despite its name, truncado is rounded, with halves going to the even whole
                ' number, so 10234.67 becomes 10235 and 10234.40 becomes 10234.
                truncado = Math.Round(.Item("TOTA").Total, 0)

                Dim rempo As Double = 0
                ' The difference is negative when the net was rounded up: −0.33 for 10234.67, and
                ' 0.40 for 10234.40.
                rempo = .Item("TOTA").Total - truncado

                rempo = Math.Round(rempo, 2)

                .Item("REDO").Total = rempo

                .Item("TOTA").Total = truncado
                ' DEDU falls by 0.33 in the first example, lifting PERC − DEDU to 10235, and rises
                ' by 0.40 in the second, lowering it to 10234.
                .Item("DEDU").Total += .Item("REDO").Total

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
#End Region

#Region "  EXENTOS PARA CALCULO DE INDEMNIZACION POR LIQUIDACION  "

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to EXENTOS_INDEMNIZACION_G_ with the same three arguments, adding only the
            ' message-box handler around the call.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "  ProcesarCalculoFiniquito  "
    ''' <summary>
    ''' Runs the settlement for one worker, calling the steps in an order the data depends on: 20A
    ''' before 21, concept 42 before 44 and 44A, 44 before 44A, 45 before 53, concepts 32 to 33
    ''' before their exempt step, and the PERC, EXEN and PGR1 sums before tax. PERC is summed twice,
    ''' before tax and again for the receipt totals. LiqPrestamos is passed only to
    ''' fnAplicaSaldoSyDeducciones. Unlike the steps, this method rethrows after showing its
    ''' message, so the caller sees the failure.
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
            ' estandar
            Call c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERCEPCIONES AL PROCESO NORMAL
            ' estandar
            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' PERCEPCIONES POR AUTORIZACION

            ' MODULO HE
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            Call p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must stay ahead of the call to p_21_PRIMA_VACACIONAL_FIN_, which reads the capture
            ' flag this step may set on concept 21.
            Call Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The aguinaldo step reads the EX30 accumulated to date from mANUALES to reduce its
            ' yearly exemption.
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Placed after 32, 32A, 32B and 33 have set their totals, since it handles the exempt
            ' split that 32 and 33 leave undone.
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' CONCEPTOS DE PERCEPCION 
            ' ===========================================================================
            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' FONDO DE AHORRO
            ' 42=SE GENERA EL DESCUENTO PARA EL TRABAJADOR Y SE ACUMULA LA APORTACION PARA EL FONDO DE AHORRO
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            ' FONDO DE AHORRO
            ' 44 LIQUIDACION FONDO DE AHORRO
            Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Must follow the worker step: p_44 assigns EX44 and this step adds to it, so swapping
            ' them would let the worker step overwrite the employer part.
            Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' VALES DESPENSA
            ' 45 VALES DESPENSA UNIQUIFICACION
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' SUBSIDIO POR INCAPACIDAD
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' percepcion gravada del mes que se suman al ISR
            ' ======
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The total, exempt and taxed sums are built once all earnings are in and before the
            ' withholding step, which projects from PGR1.
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' DESCUENTOS POR FALTAS y EMBARGOS/APIS Y AFAVOR/ELIMINA APORTACIONES QUE SE SUMAN A SU REPECTIVO SALDO
            ' ======
            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' CALCULO DE RETENCIONES
            ' ======
            Select Case MOD_GLOBAL.gPARAMS02.ISPTProyectaPeriodo ' 51 ISTP
                ' Cases 1 and 2 call the other withholding routines, 3 selects
                ' d_51_ISPT_ProyectaSUBSMen_FIN, and any other ISPTProyectaPeriodo value calls
                ' none of the three.
                Case 1
                    Call d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    Call d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select
            ' ISR DE REGLAMENTO ART 86
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Runs after p_45_ValesDespensa_FIN, so an uncaptured 53 copies the final total of
            ' concept 45.
            Call d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' DEPOSITO FONDO DE AHORRO
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            ' GENERACION DE PROVISIONES
            '------------------------------------------------------------
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' SUBTOTAL DE PERCEPCIONES PARA PIE DEL RECIBO
            '------------------------------------------------------------
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' SUBTOTAL DE DEDUCCIONES PARA PIE DEL RECIBO
            '------------------------------------------------------------
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' TOTALES DE NOMINA
            '------------------------------------------------------------
            Call c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw with no argument keeps the original stack trace for the caller.
            Throw
        End Try
    End Sub
#End Region

End Class
