' Computes payroll concept totals in a shared CLS_COLLECTION_CONCEPTOS keyed by concept codes such
' as "50", "51", "51A", "51B", "IMP1" and "CRED". Each method reads other items' Total, Cap1–Cap3
' and Capturado fields and writes its results back into the same collection, so a later method
' sees what an earlier one wrote. The tax methods look up bracket rows (lower limit, fixed fee,
' excess percentage) through CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS. They combine those rows with
' the month's accumulated values taken from a second collection of annual items. Captured values
' override computed totals at several points, so the order of steps inside a method decides which
' value ends up in Total. Every method catches its own exceptions and shows them in a message box,
' and any totals already written before the failure stay in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_FLAMENCO
        Implements I_FORMULARIO

        ''' <summary>
        ''' Total takes the first nonzero of Cap1, Cap2 and Cap3, and is left untouched when all
        ''' three are zero. For example, Cap1 = 0 and Cap2 = 1500 gives Total = 1500. Exento is then
        ''' forced to 0, so Gravado always equals the final Total.
        ''' </summary>
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Total = .Item("50").Cap1
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    End If
                    .Item("50").Exento = 0
                    .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' When 890Z is flagged as captured, Total becomes Cap1 even if Cap1 is zero. When it is
        ''' not captured, Total keeps whatever was written before, for instance by
        ''' d_51D_AjusteAnualIspt.
        ''' </summary>
        Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("890Z").Capturado = True Then
                        .Item("890Z").Total = .Item("890Z").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same rule as for 890Z: a captured 590Z takes Cap1 as its Total, including zero, and an
        ''' uncaptured one keeps its prior Total.
        ''' </summary>
        Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("590Z").Capturado = True Then
                        .Item("590Z").Total = .Item("590Z").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes tax on one-off amounts by the marginal method and writes it to 51B. The method
        ''' first taxes a normal monthly salary. It then taxes that salary plus the amount spread
        ''' over 30.4 days of a year, and charges the full amount at the resulting tax-per-peso
        ''' rate. For example, IF1 = 3650 gives SD1 = 3650 / 365 * 30.4 = 304. If the tax rises by
        ''' 60.8, SG2_ISPT = 0.2 and the amount's tax is 3650 * 0.2 = 730. Only items whose
        ''' Reglamento is 86 contribute.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim IMP1 As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim IMP2 As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim AUX As CLS_IMPUESTOS = New CLS_IMPUESTOS

            Try

                With mCONCEPTOS

                    Dim IF1, SD1, SD2, SG1, SG2_ISPT As Double
                    ' Uses the calendar length of the period's starting month, so the baseline
                    ' shifts by month. With a daily salary of 500 and a 28-day month, SDM = 14000.
                    Dim DIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim SDM As Double = mTRABAJADOR.SueldoDiario * DIAS_MES
                    Dim ISPT31 As Double = 0
                    Dim ISPT31C As Double = 0
                    Dim ISPT03 As Double = 0
                    Dim ISPT04A As Double = 0

                    'CARGAR IMPUESTOS LIMITES DEL SUELDO MENSUAL NORMAL
                    IMP1.CalculoReglamento113SinSubsEmp_(SDM)

                    ' For item 31 only the part above its exempt counterpart EX31 is taxed. Items
                    ' 31B, 31C, 03 and 04A use their full Total.
                    If .Item("31").Reglamento = 86 Then 'PTU
                        IF1 = .Item("31").Total - .Item("EX31").Total
                        SD1 = IF1 / 365 * 30.4
                        SD2 = SDM + SD1
                        'CALCULA IMPUESTOS CON EL NUEVO SUELDO DIARIO
                        IMP2.CalculoReglamento113SinSubsEmp_(SD2)
                        ' IMP1 holds the baseline tax computed once for SDM. IMP2 is recalculated
                        ' for each item, so each difference is measured against the same baseline.
                        SG1 = IMP2.ISPT - IMP1.ISPT
                        ' SD1 is zero only when IF1 is zero, so skipping the division adds no tax
                        ' in that case.
                        If SD1 <> 0 Then
                            SG2_ISPT = SG1 / SD1 'ISPT POR DIA
                            ' Items 31 and 31B both add into ISPT31. Items 31C, 03 and 04A each
                            ' assign their own variable.
                            ISPT31 += IF1 * SG2_ISPT 'IMPUESTOS DEL PTU
                        Else : ISPT31 += 0 : End If
                    Else : ISPT31 += 0 : End If

                    'PTU 86MM
                    If .Item("31B").Reglamento = 86 Then 'PTU
                        IF1 = .Item("31B").Total
                        SD1 = IF1 / 365 * 30.4
                        SD2 = SDM + SD1
                        'CALCULA IMPUESTOS CON EL NUEVO SUELDO DIARIO
                        IMP2.CalculoReglamento113SinSubsEmp_(SD2)
                        SG1 = IMP2.ISPT - IMP1.ISPT
                        If SD1 <> 0 Then
                            SG2_ISPT = SG1 / SD1 'ISPT POR DIA
                            ISPT31 += IF1 * SG2_ISPT 'IMPUESTOS DEL PTU
                        Else : ISPT31 += 0 : End If
                    Else : ISPT31 += 0 : End If

                    'PTU 86MM
                    If .Item("31C").Reglamento = 86 Then 'PTU
                        IF1 = .Item("31C").Total
                        SD1 = IF1 / 365 * 30.4
                        SD2 = SDM + SD1
                        'CALCULA IMPUESTOS CON EL NUEVO SUELDO DIARIO
                        IMP2.CalculoReglamento113SinSubsEmp_(SD2)
                        SG1 = IMP2.ISPT - IMP1.ISPT
                        If SD1 <> 0 Then
                            SG2_ISPT = SG1 / SD1 'ISPT POR DIA
                            ISPT31C = IF1 * SG2_ISPT 'IMPUESTOS DEL PTU
                        Else : ISPT31C = 0 : End If
                    Else : ISPT31C = 0 : End If

                    If .Item("03").Reglamento = 86 Then 'PTU
                        IF1 = .Item("03").Total
                        SD1 = IF1 / 365 * 30.4
                        SD2 = SDM + SD1
                        'CALCULA IMPUESTOS CON EL NUEVO SUELDO DIARIO
                        IMP2.CalculoReglamento113SinSubsEmp_(SD2)
                        SG1 = IMP2.ISPT - IMP1.ISPT
                        If SD1 <> 0 Then
                            SG2_ISPT = SG1 / SD1 'ISPT POR DIA
                            ISPT03 = IF1 * SG2_ISPT 'IMPUESTOS DEL PTU
                        Else : ISPT03 = 0 : End If
                    Else : ISPT03 = 0 : End If

                    If .Item("04A").Reglamento = 86 Then 'PTU
                        IF1 = .Item("04A").Total
                        SD1 = IF1 / 365 * 30.4
                        SD2 = SDM + SD1
                        'CALCULA IMPUESTOS CON EL NUEVO SUELDO DIARIO
                        IMP2.CalculoReglamento113SinSubsEmp_(SD2)
                        SG1 = IMP2.ISPT - IMP1.ISPT
                        If SD1 <> 0 Then
                            SG2_ISPT = SG1 / SD1 'ISPT POR DIA
                            ISPT04A = IF1 * SG2_ISPT 'IMPUESTOS DEL PTU
                        Else : ISPT04A = 0 : End If
                    Else : ISPT04A = 0 : End If

                    ' Overwrites 51B.Total with the sum of the four parts. Any earlier value,
                    ' including a captured one, is replaced here.
                    .Item("51B").Total = ISPT31 + ISPT03 + ISPT31C + ISPT04A

                End With

            Catch ex As Exception
                MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Delegates the whole calculation to CalculaISRNominaSegunTabla. Any exception from it
        ''' ends as a message box instead of propagating.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes the period's income tax into IMP1, the subsidy credit into CRED, and the net
        ''' result into 51 (payable) or 51A (negative balance). At the start of the month it
        ''' extrapolates the period's taxable income to a 30.4166-day month and prorates the monthly
        ''' tax back by the period's days. In later periods it adds the month's accumulated income
        ''' and subtracts what was already withheld, so the month settles on its true total.
        ''' Captured values, and a month-end refund rule, then adjust the results.
        ''' </summary>
        Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim TRABAJADOR As CLS_TRABAJADORc
            Try
                TRABAJADOR = mTRABAJADOR
                With mCONCEPTOS
                    Dim mANUALE As CLS_COLLECTION_CONCEPTOS
                    mANUALE = mANUALES
                    Dim PMES As CLS_PERIODO
                    PMES = mPERIODO
                    Dim DIAS_MES As Double = 30.4166
                    Dim D As Double
                    Dim PGR1 As Double
                    Dim CUMT As Double
                    Dim CUMP As Double
                    Dim CUMA As Double
                    Dim CUMAD As Double
                    Dim SUMAIMP As Double


                    ' D is the period's day count, taken as the sum of four day items. It is the
                    ' divisor used for the monthly extrapolation.
                    D = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total + .Item("DPXP").Total
                    CUMT = mANUALE.Item("DVIG").AcumuladoMensual
                    CUMA = mANUALE.Item("DPEND").AcumuladoMensual
                    CUMP = mANUALE.Item("DIAS").AcumuladoMensual
                    CUMAD = mANUALE.Item("DPXP").AcumuladoMensual

                    If PMES.IsMesInicio Then
                        If D > 0 Then
                            ' Example: PGR1 = 5000, PSGR = 0 and D = 15 give a monthly base of
                            ' 5000 / 15 * 30.4166 ≈ 10138.87. When D is zero the base is zero.
                            PGR1 = (.Item("PGR1").Total + .Item("PSGR").Total) / D * DIAS_MES
                        Else : PGR1 = 0 : End If
                    Else
                        ' After the first period, the base is the real month-to-date income:
                        ' current plus accumulated PGR1 and PSGR.
                        PGR1 = .Item("PGR1").Total + mANUALE.Item("PGR1").AcumuladoMensual + .Item("PSGR").Total + mANUALE.Item("PSGR").AcumuladoMensual
                    End If

                    ' A captured PGR1 replaces its own Total and rebuilds the base by per-day
                    ' extrapolation in every period. In this path PSGR is not added.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PGR1 = .Item("PGR1").Total / D * DIAS_MES
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        PGR1 = .Item("PGR1").Total / D * DIAS_MES
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        PGR1 = .Item("PGR1").Total / D * DIAS_MES
                    End If

                    'CARGAR IMPUESTOS LIMITES DEL SUELDO MENSUAL NORMAL
                    Dim IMP_SUELDO_MENSUAL_NORMAL As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                    Dim IMP_SUELDO_MENSUAL_NORMAL_RETIRO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                    ' Only the fixed-fee column of the 115 table is read, and it becomes the
                    ' month's subsidy credit below.
                    Dim IMP_SUELDO_MENSUAL_NORMAL_SUBSIDIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)
                    Dim LimiteInferior As Double = IMP_SUELDO_MENSUAL_NORMAL.LimiteInferior
                    Dim CuotaFija As Double = IMP_SUELDO_MENSUAL_NORMAL.CuotaFija
                    ' The table stores the excess rate as a percentage, so 20 becomes 0.20.
                    Dim Excedente As Double = IMP_SUELDO_MENSUAL_NORMAL.Excedente / 100

                    ' Bracket formula. Example: base 10000, lower limit 8000, fixed fee 500 and
                    ' 20% excess give (10000 - 8000) * 0.20 + 500 = 900 for the month.
                    Dim ordinario As Double = (PGR1 - LimiteInferior) * Excedente + CuotaFija

                    If PMES.IsMesInicio Then
                        ' Prorates the monthly tax to the period's days. With 900 monthly and D =
                        ' 15, the result is 900 / 30.4166 * 15 ≈ 443.83.
                        .Item("IMP1").Total = ordinario / DIAS_MES * D '(NO DISPONIBLE PARA EL INICIO DE MES) 
                    Else
                        ' Withholds only what the month still owes: the monthly tax minus IMP1
                        ' already accumulated in earlier periods.
                        .Item("IMP1").Total = ordinario - mANUALE.Item("IMP1").AcumuladoMensual '(SI ES FIN DE MES SE HACE EL RESTO)
                    End If

                    '------------------------29072014--------------------------29072014---------------
                    If .Item("IMP1").Capturado Then
                        ' A captured IMP1 takes the first nonzero of Cap1, Cap2 and Cap3.
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If
                    '------------------------29072014--------------------------29072014---------------

                    .Item("SUBS").Total = 0
                    .Item("SUBN").Total = 0
                    ' The subsidy follows the same start-of-month proration and month-remainder
                    ' rule as IMP1.
                    Dim Subsidio As Double = IMP_SUELDO_MENSUAL_NORMAL_SUBSIDIO.CuotaFija

                    If PMES.IsMesInicio Then
                        .Item("CRED").Total = Subsidio / DIAS_MES * D  '(NO DISPONIBLE PARA EL INICIO DE MES) 
                    Else
                        .Item("CRED").Total = Subsidio - mANUALE.Item("CRED").AcumuladoMensual '(SI ES FIN DE MES SE HACE EL RESTO)
                    End If

                    '------------------------29072014--------------------------29072014---------------
                    If .Item("IMP1").Capturado Then
                        ' When IMP1 is captured, this later assignment decides its Total: Cap1
                        ' replaces whatever the Cap1–Cap3 block above chose.
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                    '------------------------29072014--------------------------29072014---------------
                    SUMAIMP = 0
                    ' Net tax is IMP1 less the credit. For example, IMP1 = 443.83 and CRED = 500
                    ' give -56.17.
                    SUMAIMP = .Item("IMP1").Total - .Item("CRED").Total
                    ' A positive net goes to 51. A zero or negative net goes to 51A with its sign
                    ' kept, so the example above gives 51 = 0 and 51A = -56.17.
                    If SUMAIMP > 0 Then
                        .Item("51").Total = SUMAIMP
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = SUMAIMP
                    End If

                    ' Month-end rules apply only in the last period of the month and only when the
                    ' period has positive perceptions.
                    If PMES.IsMesFin And .Item("PERC").Total > 0 Then
                        Dim PMES_DIAS As Integer = DateTime.DaysInMonth(Year(PMES.FechaInicial), Month(PMES.FechaInicial))
                        Dim DIAS_SUBSIDIO As Double = 0
                        ' Subsidy days are the worked and paid day items minus absences and
                        ' incapacity, for both the current period and the month's accumulated
                        ' values.
                        DIAS_SUBSIDIO += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIAS").Total
                        ' The IIf takes DINCAP as an absolute value, so incapacity always reduces
                        ' the day count whichever sign it was stored with.
                        DIAS_SUBSIDIO = DIAS_SUBSIDIO - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                        DIAS_SUBSIDIO += mANUALE.Item("DVIG").AcumuladoMensual + mANUALE.Item("SEPD").AcumuladoMensual + mANUALE.Item("DPEND").AcumuladoMensual + mANUALE.Item("DIAS").AcumuladoMensual
                        DIAS_SUBSIDIO = DIAS_SUBSIDIO - (mANUALE.Item("DAUS").AcumuladoMensual + IIf(mANUALE.Item("DINCAP").AcumuladoMensual < 0, mANUALE.Item("DINCAP").AcumuladoMensual * -1, mANUALE.Item("DINCAP").AcumuladoMensual))
                        ' With refunds enabled and a negative IMP1, the negative tax is moved to
                        ' 800 as a positive refund and 51 is cleared. 51A becomes the credit
                        ' prorated by subsidy days over calendar days, as a negative amount.
                        ' Example: CRED = 300, a 30-day month and 20 subsidy days give 51A = -200.
                        If TRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = (.Item("CRED").Total / PMES_DIAS) * DIAS_SUBSIDIO * -1
                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf Not TRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                    End If

                    '------------------------29072014--------------------------29072014---------------
                    If .Item("51").Capturado Then
                        ' A captured 51 takes the first nonzero capture. 51A is not adjusted here.
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    '------------------------29072014--------------------------29072014---------------


                    '--------------------SI SE CAPTURA EN BASE PTUAC (DIRECTAMENTE PARA EL ISR) 06072017---------------
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If

                End With

            Catch ex As Exception
                ' The worker's key is included so the message identifies whose calculation failed.
                MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Projects the month's tax from the current period. The period's income is multiplied by
        ''' the number of periods left in the month, including this one, and added to the month's
        ''' accumulated income. Tax and credit on that projected monthly base, minus what was
        ''' already accumulated, are then split evenly over the remaining periods. Captured values
        ''' can replace the base, the tax, the credit, 51 or 51A.
        ''' </summary>
        Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

            Dim TRABAJADOR As CLS_TRABAJADORc

            Try

                TRABAJADOR = mTRABAJADOR
                With mCONCEPTOS
                    Dim mANUALE As CLS_COLLECTION_CONCEPTOS
                    mANUALE = mANUALES
                    Dim PMES As CLS_PERIODO
                    PMES = mPERIODO
                    Dim DIAS_PROYECCION As Integer
                    Dim PGR1 As Double
                    Dim SUMAIMP As Double

                    ' Example: 4 periods in the month with the current one second gives 4 - 2 + 1
                    ' = 3 remaining periods.
                    DIAS_PROYECCION = PMES.SecuenciasMes - PMES.SecuenciaActual + 1
                    ' The floor of 1 keeps the per-period division below from dividing by zero or
                    ' a negative count.
                    If DIAS_PROYECCION <= 0 Then
                        DIAS_PROYECCION = 1
                    End If

                    'PERCEPCION PROYECTADA
                    If .Item("PGR1").Capturado Then
                        ' A captured PGR1 is taken as the full monthly base, with no projection
                        ' and no accumulated income added.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PGR1 = .Item("PGR1").Total
                    Else
                        ' Example: a period income of 3000 with 3 remaining periods and 2500
                        ' accumulated gives a projected base of 3000 * 3 + 2500 = 11500.
                        PGR1 = .Item("PGR1").Total * DIAS_PROYECCION + mANUALE.Item("PGR1").AcumuladoMensual
                    End If

                    '---------------16102019-----------------
                    If .Item("PGR1").Total > 0 Then
                        'CARGAR IMPUESTOS LIMITES DEL SUELDO MENSUAL NORMAL
                        Dim IMP_SUELDO_MENSUAL_NORMAL As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                        Dim IMP_SUELDO_MENSUAL_NORMAL_RETIRO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                        Dim IMP_SUELDO_MENSUAL_NORMAL_SUBSIDIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                        'IMPUESTO PROYECTADO
                        If .Item("IMP1").Capturado Then
                            ' A captured IMP1 replaces the monthly remainder but is still divided
                            ' by the remaining periods below.
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            Dim LimiteInferior As Double = IMP_SUELDO_MENSUAL_NORMAL.LimiteInferior
                            Dim CuotaFija As Double = IMP_SUELDO_MENSUAL_NORMAL.CuotaFija
                            Dim Excedente As Double = IMP_SUELDO_MENSUAL_NORMAL.Excedente / 100
                            Dim ordinario As Double = (PGR1 - LimiteInferior) * Excedente + CuotaFija
                            .Item("IMP1").Total = ordinario - (mANUALE.Item("IMP1").AcumuladoMensual)
                        End If

                        'CREDITO PROYECTADO
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            Dim Subsidio As Double = IMP_SUELDO_MENSUAL_NORMAL_SUBSIDIO.CuotaFija
                            ' The credit still owed is the table's fixed fee minus CRED already
                            ' accumulated this month.
                            .Item("CRED").Total = Subsidio - (mANUALE.Item("CRED").AcumuladoMensual)
                        End If

                        ' Spreads the remainder evenly. Example: monthly tax 900, 300 accumulated
                        ' and 3 periods left give (900 - 300) / 3 = 200 for this period.
                        .Item("IMP1").Total = (.Item("IMP1").Total / DIAS_PROYECCION)
                        .Item("CRED").Total = (.Item("CRED").Total / DIAS_PROYECCION)

                    Else
                        ' With no positive income this period, no tax or credit is charged and
                        ' SUBS is cleared.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If
                    '---------------16102019-----------------


                    SUMAIMP = 0
                    SUMAIMP = .Item("IMP1").Total
                    SUMAIMP = SUMAIMP - .Item("CRED").Total
                    ' A net of exactly zero leaves 51 and 51A with the values they already held.
                    If SUMAIMP > 0 Then
                        .Item("51").Total = SUMAIMP
                        .Item("51A").Total = 0
                    ElseIf SUMAIMP < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = SUMAIMP
                    Else
                        'CARGA VALORES YA EXISTENTES
                    End If


                    ' Captures make 51 and 51A exclusive. Because 51A is checked last, it wins
                    ' when both are captured, and 51 is then zero.
                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
            Try
                Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes the tax on the month's cumulative income only: current plus accumulated PGR1,
        ''' with no day extrapolation, projection, captured overrides or month-end refund logic. Tax
        ''' and credit are each reduced by their accumulated amounts, and the net goes to 51 or 51A
        ''' as in d_51_ISPT_.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

            Dim TRABAJADOR As CLS_TRABAJADORc

            Try
                TRABAJADOR = mTRABAJADOR
                With mCONCEPTOS
                    Dim mANUALE As CLS_COLLECTION_CONCEPTOS
                    mANUALE = mANUALES
                    Dim PGI As Double
                    Dim SUMAIMP As Double

                    PGI = .Item("PGR1").Total + mANUALE.Item("PGR1").AcumuladoMensual

                    'CARGAR IMPUESTOS LIMITES DEL SUELDO MENSUAL NORMAL
                    Dim IMP_SUELDO_MENSUAL_NORMAL As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGI)
                    Dim IMP_SUELDO_MENSUAL_NORMAL_RETIRO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGI)
                    Dim IMP_SUELDO_MENSUAL_NORMAL_SUBSIDIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGI)
                    Dim LimiteInferior As Double = IMP_SUELDO_MENSUAL_NORMAL.LimiteInferior
                    Dim CuotaFija As Double = IMP_SUELDO_MENSUAL_NORMAL.CuotaFija
                    Dim Excedente As Double = IMP_SUELDO_MENSUAL_NORMAL.Excedente / 100
                    Dim ordinario As Double = (PGI - LimiteInferior) * Excedente + CuotaFija

                    ' The month's tax minus the IMP1 already withheld leaves only this period's
                    ' share.
                    .Item("IMP1").Total = ordinario - (mANUALE.Item("IMP1").AcumuladoMensual)

                    .Item("SUBS").Total = 0
                    .Item("SUBN").Total = 0

                    Dim Subsidio As Double = IMP_SUELDO_MENSUAL_NORMAL_SUBSIDIO.CuotaFija
                    .Item("CRED").Total = Subsidio - (mANUALE.Item("CRED").AcumuladoMensual)

                    SUMAIMP = 0
                    SUMAIMP = .Item("IMP1").Total - .Item("CRED").Total
                    If SUMAIMP > 0 Then
                        .Item("51").Total = SUMAIMP
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = SUMAIMP
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ESPECIAL_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Applies the same marginal method as the PTU variant to items 30, 21, 03 and 04A, but
        ''' against a fixed 30-day month. The result is written to 51B. In special periods that are
        ''' not special2, 51B then stays as the only tax and the regular tax items are cleared.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim IMP1 As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim IMP2 As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim AUX As CLS_IMPUESTOS = New CLS_IMPUESTOS

            Try

                With mCONCEPTOS

                    Dim IF1, SD1, SD2, SG1, SG2_ISPT As Double
                    Dim DIAS_MES As Integer = 30
                    ' Example: a daily salary of 500 gives SDM = 500 * 30 = 15000 regardless of
                    ' the actual month length.
                    Dim SDM As Double = mTRABAJADOR.SueldoDiario * DIAS_MES
                    Dim ISPT30 As Double = 0
                    Dim ISPT21 As Double = 0
                    Dim ISPT03 As Double = 0
                    Dim ISPT04A As Double = 0

                    'CARGAR IMPUESTOS LIMITES DEL SUELDO MENSUAL NORMAL
                    IMP1.CalculoReglamento113SinSubsEmp_(SDM)

                    'SOLO PARA EL PTU, CUANDO ES FINIQUITO RETROACTIVO
                    If .Item("30").Reglamento = 86 Then 'PTU
                        ' A captured 51B supplies item 30's tax directly from Cap1, and the
                        ' marginal calculation is skipped.
                        If .Item("51B").Capturado Then
                            ISPT30 = .Item("51B").Cap1
                        Else
                            IF1 = .Item("30").Total - .Item("EX30").Total
                            SD1 = IF1 / 365 * DIAS_MES
                            SD2 = SDM + SD1
                            'CALCULA IMPUESTOS CON EL NUEVO SUELDO DIARIO
                            IMP2.CalculoReglamento113SinSubsEmp_(SD2)
                            SG1 = IMP2.ISPT - IMP1.ISPT
                            If SD1 <> 0 Then
                                SG2_ISPT = SG1 / SD1 'ISPT POR DIA
                                ISPT30 = IF1 * SG2_ISPT 'IMPUESTOS DEL PTU
                            Else : ISPT30 = 0 : End If

                            'BASE DE ISPT PTU
                            If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                                ISPT30 = 0
                            End If
                        End If
                    Else : ISPT30 = 0 : End If

                    If .Item("21").Reglamento = 86 Then      'Entre 15
                        'Se agrega condicion si tiene captura anterior, entonces no se vuelve a calcular 06072017
                        If .Item("51B").Cap1 <> 0 Then
                            ' A nonzero 51B.Cap1 skips the calculation for item 21, which leaves
                            ' ISPT21 at zero for the sum below.
                            .Item("51B").Total = .Item("51B").Cap1
                        Else
                            IF1 = .Item("21").Total - .Item("EX21").Total
                            SD1 = IF1 / 365 * DIAS_MES
                            SD2 = SDM + SD1
                            'CALCULA IMPUESTOS CON EL NUEVO SUELDO DIARIO
                            AUX.CalculoReglamento113SinSubsEmp_(SD2)
                            SG1 = AUX.ISPT - IMP1.ISPT
                            If SD1 <> 0 Then
                                SG2_ISPT = SG1 / SD1 'ISPT POR DIA
                                ISPT21 = IF1 * SG2_ISPT 'IMPUESTOS DEL PTU
                            Else : ISPT21 = 0 : End If
                        End If
                    Else : ISPT21 = 0 : End If

                    If .Item("03").Reglamento = 86 Then      'GRATIFICACIONES EXTRAORDINARIAS
                        'Se agrega condicion si tiene captura anterior, entonces no se vuelve a calcular 06072017
                        If .Item("51B").Cap1 <> 0 Then
                            ' Same rule for item 03: a nonzero 51B.Cap1 skips its calculation, and
                            ' ISPT03 stays zero.
                            .Item("51B").Total = .Item("51B").Cap1
                        Else
                            IF1 = .Item("03").Total
                            SD1 = IF1 / 365 * DIAS_MES
                            SD2 = SDM + SD1
                            'CALCULA IMPUESTOS CON EL NUEVO SUELDO DIARIO
                            AUX.CalculoReglamento113SinSubsEmp_(SD2)
                            SG1 = AUX.ISPT - IMP1.ISPT
                            If SD1 <> 0 Then
                                SG2_ISPT = SG1 / SD1 'ISPT POR DIA
                                ISPT03 = IF1 * SG2_ISPT 'IMPUESTOS DEL PTU
                            Else : ISPT03 = 0 : End If
                        End If
                    Else : ISPT03 = 0 : End If

                    If .Item("04A").Reglamento = 86 Then 'PTU
                        IF1 = .Item("04A").Total
                        ' Unlike the items above, 04A is spread over 30.4 days, while SDM still
                        ' uses 30.
                        SD1 = IF1 / 365 * 30.4
                        SD2 = SDM + SD1
                        'CALCULA IMPUESTOS CON EL NUEVO SUELDO DIARIO
                        AUX.CalculoReglamento113SinSubsEmp_(SD2)
                        SG1 = AUX.ISPT - IMP1.ISPT
                        If SD1 <> 0 Then
                            SG2_ISPT = SG1 / SD1 'ISPT POR DIA
                            ISPT04A = IF1 * SG2_ISPT 'IMPUESTOS DEL PTU
                        Else : ISPT04A = 0 : End If
                    Else : ISPT04A = 0 : End If

                    ' 51B.Total is rebuilt from the four parts, replacing any value written
                    ' earlier in this method.
                    .Item("51B").Total = ISPT30 + ISPT21 + ISPT03 + ISPT04A
                    ' In a special period that is not special2, 51, 51A, IMP1 and CRED are zeroed,
                    ' so only 51B carries tax for the period.
                    If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                        .Item("51A").Total = 0
                        .Item("51").Total = 0
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                    End If

                End With


            Catch ex As Exception
                MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Computes 51C as PGR3 times the effective tax rate of a normal monthly salary, unless a
        ''' nonzero 51C.Cap1 is given. Example: monthly salary 15000 with a tax of 1500 gives a 10%
        ''' rate, so PGR3 = 4000 yields 51C = 400. This method uses CalculoReglamento113_ rather
        ''' than the SinSubsEmp variant used elsewhere.
        ''' </summary>
        Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim IMP1 As CLS_IMPUESTOS = New CLS_IMPUESTOS

            Try

                With mCONCEPTOS

                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    Else
                        Dim DIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim SDM As Double = mTRABAJADOR.SueldoDiario * DIAS_MES
                        Dim ISPT03 As Double = 0
                        Dim porcentaje As Double = 0

                        'CARGAR IMPUESTOS LIMITES DEL SUELDO MENSUAL NORMAL
                        IMP1.CalculoReglamento113_(SDM)

                        ' When the salary's tax is not positive, 51C keeps its previous Total.
                        If IMP1.ISPT > 0 Then
                            porcentaje = IMP1.ISPT / SDM
                            ISPT03 = .Item("PGR3").Total * porcentaje
                            .Item("51C").Total = ISPT03
                        End If

                    End If

                End With


            Catch ex As Exception
                MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
            End Try

        End Function

        'AJUSTE ISR ANUAL
        Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                ' Converts a captured annual adjustment in 51D into 890Z or 590Z by sign. A
                ' negative Cap1 becomes a positive 890Z Total, and a positive Cap1 goes to 590Z
                ' unchanged. For example, Cap1 = -250 gives 890Z = 250.
                With mCONCEPTOS.Item("51D")
                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            If .Cap1 < 0 Then
                                mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                            ElseIf .Cap1 > 0 Then
                                mCONCEPTOS.Item("590Z").Total = .Cap1
                            End If
                        End If

                        ' Clearing every field and the Capturado flag consumes the capture, so
                        ' running the method again on the same collection changes nothing.
                        mCONCEPTOS.Item("51D").Cap1 = 0
                        mCONCEPTOS.Item("51D").Cap2 = 0
                        mCONCEPTOS.Item("51D").Cap3 = 0
                        mCONCEPTOS.Item("51D").Total = 0
                        mCONCEPTOS.Item("51D").Exento = 0
                        mCONCEPTOS.Item("51D").Capturado = False

                    End If


                End With

            Catch ex As Exception
                MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' A captured 51B overrides with the first nonzero of Cap1, Cap2 and Cap3. Both
        ''' reglamento-86 methods overwrite 51B.Total, so a value set here before they run is
        ''' replaced.
        ''' </summary>
        Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("51B").Cap1 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap1
                    ElseIf .Item("51B").Cap2 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap2
                    ElseIf .Item("51B").Cap3 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap3
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured 51E uses Cap1, or 0 when Cap1 is zero. Otherwise each balance row with key
        ''' 51E adds its installment to 51E.Total, capped at what remains of the balance. Total is
        ''' added to, not reset, and 51E.Saldo keeps the remainder from the last matching row.
        ''' </summary>
        Public Function d_51E_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("51E").Capturado Then
                        If .Item("51E").Cap1 <> 0 Then
                            .Item("51E").Total = .Item("51E").Cap1
                        Else
                            .Item("51E").Total = 0
                        End If
                    Else
                        If Not mSALDOS Is Nothing Then
                            Dim Saldo As CLS_SALDOS
                            Dim Temporal As Double
                            For Each Saldo In mSALDOS
                                If Saldo.ClaveConcepto = "51E" Then
                                    ' Example: a balance of 1000 with an installment of 300 adds
                                    ' 300 and leaves 700. A balance of 200 with an installment of
                                    ' 300 adds 200 and leaves 0.
                                    Temporal = Saldo.Saldo - Saldo.Descuento
                                    .Item("51E").Total += IIf(Temporal > 0, Saldo.Descuento, Saldo.Saldo)
                                    .Item("51E").Saldo = IIf(Temporal > 0, Temporal, 0)
                                End If
                            Next
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_51E_AJUSTE_CREDITO_ : " & ex.Message)
            End Try
        End Function

    End Class
End Namespace
