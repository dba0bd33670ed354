' Payroll formula routines for one worker and one period. Each method reads amounts keyed by
' concept code from the concepts collection and writes Totals back into that same collection,
' which is the state they all share; some also write Exento, Gravado, Saldo or capture flags, and
' none assigns a return value. A recurring rule is that hand-captured values override computed
' ones, with Cap1 taken before Cap2 before Cap3. The income-tax methods look up a bracket row by
' monthly income and compute tax as a fixed quota plus a rate on the excess. They subtract a
' credit and put the result in 51 when positive and in 51A otherwise, using the annual
' collection's monthly accumulations so that only what is still owed this month is charged.
' Results depend on call order: d_51D_AjusteAnualIspt writes 890Z and 590Z Totals that
' p_890Z_AJUSTE_ and d_590Z_AJUSTE_ replace with Cap1 when those concepts are captured, and
' d_51x_REGLAMENTO_86_ reads the 890Z, 590Z and 51B captures.
Option Strict Off
Option Explicit On


Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first nonzero capture in Cap1, Cap2, Cap3 order; if all three are zero, Total
    ''' keeps the value it already had. Exento is then forced to zero so the whole Total is taxable.
    ''' For example, Cap1 0 and Cap2 1,200 give a Total and Gravado of 1,200.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            ' Errors are shown, not rethrown, so the caller carries on and concept 50 may be left
            ' partly updated.
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When 890Z is flagged as captured, Cap1 replaces Total even if Cap1 is zero, overwriting any
    ''' Total written earlier, such as by d_51D_AjusteAnualIspt. When it is not captured, Total is
    ''' left as it was.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same rule as for 890Z: a captured 590Z takes Cap1 as its Total, zero included, and an
    ''' uncaptured one is left untouched.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Estimates the extra tax caused by concepts 31, 31B, 31C, 03 and 04A when each is marked
    ''' Reglamento 86, and stores the sum in 51B. For each such concept it spreads the amount over a
    ''' month and recomputes tax on monthly salary plus that share. It then applies the resulting
    ''' marginal rate to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim vSueldoMensual As Double
        Dim vGravado31 As Double
        Dim vIncrementoMensual31 As Double
        Dim vSueldoMensualMasAumento31 As Double
        Dim vIsptMensual113 As Double
        Dim vIsptMensualMasAumento113 As Double
        Dim vIncrementoIsptMensual31 As Double
        Dim vIncrementoIsptDiario31 As Double
        Dim vTot31 As Double

        Dim vGravado31B As Double
        Dim vIncrementoMensual31B As Double
        Dim vSueldoMensualMasAumento31B As Double
        Dim vIncrementoIsptMensual31B As Double
        Dim vIncrementoIsptDiario31B As Double
        Dim vTot31B As Double

        Dim vGravado31C As Double
        Dim vIncrementoMensual31C As Double
        Dim vSueldoMensualMasAumento31C As Double
        Dim vIncrementoIsptMensual31C As Double
        Dim vIncrementoIsptDiario31C As Double
        Dim vTot31C As Double

        Dim vGravado03 As Double
        Dim vIncrementoMensual03 As Double
        Dim vSueldoMensualMasAumento03 As Double
        Dim vIncrementoIsptMensual03 As Double
        Dim vIncrementoIsptDiario03 As Double
        Dim vTot03 As Double


        Dim vGravado04A As Double
        Dim vIncrementoMensual04A As Double
        Dim vSueldoMensualMasAumento04A As Double
        Dim vIncrementoIsptMensual04A As Double
        Dim vIncrementoIsptDiario04A As Double
        Dim vTot04A As Double

        Dim vTotalAumentoReglamentoSub As Double

        Dim vDiasMes As Integer
        Dim obj113S As New CLS_IMPUESTOS
        Dim obj113MasAumento As New CLS_IMPUESTOS
        Dim obj113Mas As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' Month length comes from the period's start date, so the monthly salary follows
                ' the calendar month: a daily salary of 300 in a 31-day month gives 9,300.
                vDiasMes = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                vSueldoMensual = mTRABAJADOR.SueldoDiario * vDiasMes
                vTotalAumentoReglamentoSub = 0
                vTot31 = 0
                vTot31B = 0
                vTot31C = 0
                vTot03 = 0
                vTot04A = 0

                ' Baseline tax on the salary alone. Every concept below is measured as the rise in
                ' ISPT over this value, so this call must come before any of them.
                obj113S.CalculoReglamento113SinSubsEmp_(vSueldoMensual)




                'CONCEPTO 31
                If .Item("31").Reglamento = 86 Then
                    ' Only concept 31 subtracts its exempt part, EX31; the other concepts use
                    ' their whole Total.
                    vGravado31 = .Item("31").Total - .Item("EX31").Total
                    ' Dividing by 365 and multiplying by 30.4 turns the amount into a monthly
                    ' share: 36,500 gives 3,040.
                    vIncrementoMensual31 = vGravado31 / 365 * 30.4
                    vSueldoMensualMasAumento31 = vSueldoMensual + vIncrementoMensual31
                    ' obj113MasAumento is reused for each concept, and its ISPT is read right
                    ' after each call, so each concept is compared only with its own
                    ' recalculation.
                    obj113MasAumento.CalculoReglamento113SinSubsEmp_(vSueldoMensualMasAumento31)
                    vIncrementoIsptMensual31 = obj113MasAumento.ISPT - obj113S.ISPT
                    If vIncrementoMensual31 <> 0 Then
                        ' Extra monthly tax over extra monthly income gives the marginal rate: 500
                        ' of extra tax on 3,040 is about 0.1645, and applied to 36,500 that yields
                        ' about 6,003. The zero check skips the division when the amount is zero.
                        vIncrementoIsptDiario31 = vIncrementoIsptMensual31 / vIncrementoMensual31
                        vTot31 = vTot31 + (vGravado31 * vIncrementoIsptDiario31)
                    Else
                        vTot31 = vTot31 + (0)
                    End If
                Else
                    vTot31 = vTot31 + (0)
                End If

                'CONCEPTO 31B
                If .Item("31B").Reglamento = 86 Then
                    ' The 31B part is added into vTot31 rather than kept in its own total, which
                    ' is how it reaches the sum in 51B.
                    vGravado31B = .Item("31B").Total
                    vIncrementoMensual31B = vGravado31B / 365 * 30.4
                    vSueldoMensualMasAumento31B = vSueldoMensual + vIncrementoMensual31B
                    obj113MasAumento.CalculoReglamento113SinSubsEmp_(vSueldoMensualMasAumento31B)
                    vIncrementoIsptMensual31B = obj113MasAumento.ISPT - obj113S.ISPT
                    If vIncrementoMensual31B <> 0 Then
                        vIncrementoIsptDiario31B = vIncrementoIsptMensual31B / vIncrementoMensual31B
                        vTot31 = vTot31 + (vGravado31B * vIncrementoIsptDiario31B)
                    Else
                        vTot31 = vTot31 + (0)
                    End If
                Else
                    vTot31 = vTot31 + (0)
                End If

                'CONCEPTO 31C
                If .Item("31C").Reglamento = 86 Then
                    vGravado31C = .Item("31C").Total
                    vIncrementoMensual31C = vGravado31C / 365 * 30.4
                    vSueldoMensualMasAumento31C = vSueldoMensual + vIncrementoMensual31C
                    obj113MasAumento.CalculoReglamento113SinSubsEmp_(vSueldoMensualMasAumento31C)
                    vIncrementoIsptMensual31C = obj113MasAumento.ISPT - obj113S.ISPT
                    If vIncrementoMensual31C <> 0 Then
                        vIncrementoIsptDiario31C = vIncrementoIsptMensual31C / vIncrementoMensual31C
                        ' Unlike 31 and 31B, the 31C, 03 and 04A parts are assigned to their own
                        ' totals rather than accumulated.
                        vTot31C = vGravado31C * vIncrementoIsptDiario31C
                    Else
                        vTot31C = 0
                    End If
                Else
                    vTot31C = 0
                End If


                'CONCEPTO 03
                If .Item("03").Reglamento = 86 Then
                    vGravado03 = .Item("03").Total
                    vIncrementoMensual03 = vGravado03 / 365 * 30.4
                    vSueldoMensualMasAumento03 = vSueldoMensual + vIncrementoMensual03
                    obj113MasAumento.CalculoReglamento113SinSubsEmp_(vSueldoMensualMasAumento03)
                    vIncrementoIsptMensual03 = obj113MasAumento.ISPT - obj113S.ISPT
                    If vIncrementoMensual03 <> 0 Then
                        vIncrementoIsptDiario03 = vIncrementoIsptMensual03 / vIncrementoMensual03
                        vTot03 = vGravado03 * vIncrementoIsptDiario03
                    Else
                        vTot03 = 0
                    End If
                Else
                    vTot03 = 0
                End If


                'CONCEPTO 04A
                If .Item("04A").Reglamento = 86 Then
                    vGravado04A = .Item("04A").Total
                    vIncrementoMensual04A = vGravado04A / 365 * 30.4
                    vSueldoMensualMasAumento04A = vSueldoMensual + vIncrementoMensual04A
                    obj113MasAumento.CalculoReglamento113SinSubsEmp_(vSueldoMensualMasAumento04A)
                    vIncrementoIsptMensual04A = obj113MasAumento.ISPT - obj113S.ISPT
                    If vIncrementoMensual04A <> 0 Then
                        vIncrementoIsptDiario04A = vIncrementoIsptMensual04A / vIncrementoMensual04A
                        vTot04A = vGravado04A * vIncrementoIsptDiario04A
                    Else
                        vTot04A = 0
                    End If
                Else
                    vTot04A = 0
                End If

                ' 51B is assigned rather than added to, so whatever it held before is replaced by
                ' this sum.
                .Item("51B").Total = vTot31 + vTot03 + vTot31C + vTot04A
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla with the same arguments and
    ''' only adds the error message.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes monthly tax (IMP1), credit (CRED) and their net as 51 or 51A. In the first period
    ''' of a month, it projects the period's income to a 30.4166-day month and prorates the tax back
    ''' by days. In later periods, it taxes month-to-date income and subtracts the IMP1 and CRED
    ''' already accumulated, so each period pays the difference.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try

            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS

                Dim vDiastotales As Double
                Dim vISPT As Double
                Dim limInferior As Double
                Dim cuotaFija As Double
                Dim exc As Double
                Dim Subsidio As Double
                Dim Credito As Double
                Dim [IS] As Double

                ' Days counted for the period (valid, worked, pending and DPXP days), used as the
                ' divisor for the monthly projection.
                vDiastotales = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total + .Item("DPXP").Total

                Dim vDiasAc As Double


                Dim viSal As Double = mANUALES.Item("DVIG").AcumuladoMensual
                Dim vPendientes As Double = mANUALES.Item("DPEND").AcumuladoMensual
                Dim vDiasTrab = mANUALES.Item("DIAS").AcumuladoMensual
                Dim vDiasPXP = mANUALES.Item("DPXP").AcumuladoMensual


                Dim Ingreso As Double
                If mPERIODO.IsMesInicio = True Then
                    If vDiastotales > 0 Then
                        ' Example for a first period: 15,000 of PGR1 plus PSGR over 15 days is
                        ' 1,000 a day, projected to 30,416.60 for the month.
                        Ingreso = ((.Item("PGR1").Total + .Item("PSGR").Total) / vDiastotales) * 30.4166
                    Else
                        Ingreso = 0
                    End If
                Else
                    ' Later periods use actual month-to-date income, with no projection: this
                    ' period's PGR1 and PSGR plus their monthly accumulations.
                    Ingreso = (.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual) + (.Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual)
                End If


                ' A nonzero PGR1 capture replaces its Total and re-projects Ingreso from PGR1
                ' alone over the period's days, whether or not this is the first period. In that
                ' case PSGR does not enter the base.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1

                    Ingreso = (.Item("PGR1").Total / vDiastotales) * 30.4166
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2

                    Ingreso = (.Item("PGR1").Total / vDiastotales) * 30.4166
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3

                    Ingreso = (.Item("PGR1").Total / vDiastotales) * 30.4166
                End If

                Dim iS114 As CLS_TABLAS_IMPUESTOS
                Dim iS115 As CLS_TABLAS_IMPUESTOS
                ' Each lookup returns the bracket row for Ingreso; the 113 row supplies floor,
                ' quota and rate for the tax.
                Dim iS113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ingreso)
                iS114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ingreso)
                iS115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ingreso)

                limInferior = iS113.LimiteInferior
                cuotaFija = iS113.CuotaFija
                ' Excedente is stored as a percentage, hence the division by 100.
                exc = iS113.Excedente / 100

                ' Tax is the fixed quota plus the rate on income above the bracket floor: income
                ' 10,000, floor 8,000, rate 10 and quota 500 give 700.
                vISPT = ((Ingreso - limInferior) * exc) + cuotaFija

                If mPERIODO.IsMesInicio = True Then
                    ' The monthly tax is cut back to the period's days: 700 / 30.4166 × 15 is
                    ' about 345.21.
                    .Item("IMP1").Total = (vISPT / 30.4166) * vDiastotales
                Else
                    ' The month's tax so far, less what earlier periods already charged, so that
                    ' the accumulated IMP1 plus this one equals the tax on month-to-date income.
                    .Item("IMP1").Total = vISPT - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                If .Item("IMP1").Capturado = True Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                ' This method always leaves SUBS and SUBN at zero.
                .Item("SUBS").Total = 0
                .Item("SUBN").Total = 0


                Subsidio = 0

                ' The credit is the fixed quota of the 115 row for the same income, then prorated
                ' or netted against the accumulated credit the same way IMP1 is.
                Credito = iS115.CuotaFija

                If mPERIODO.IsMesInicio = True Then
                    .Item("CRED").Total = (Credito / 30.4166) * vDiastotales
                Else
                    .Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual
                End If

                ' When IMP1 is captured in Cap1 alone, it ends as Cap1 here, so a captured zero
                ' charges no tax; a Cap2 or Cap3 keeps the Cap1/Cap2/Cap3 choice made above.
                If .Item("IMP1").Capturado = True And .Item("IMP1").Cap2 = 0 And .Item("IMP1").Cap3 = 0 Then .Item("IMP1").Total = .Item("IMP1").Cap1

                ' A captured CRED takes Cap1 even when it is zero.
                If .Item("CRED").Capturado = True Then .Item("CRED").Total = .Item("CRED").Cap1

                ' A positive net goes to 51, and anything else, including zero, goes to 51A, so at
                ' this point at most one of them is nonzero.
                [IS] = .Item("IMP1").Total - .Item("CRED").Total

                If [IS] > 0 Then
                    .Item("51").Total = [IS]
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = [IS]
                End If

                'Ajuste si proyecto mes con negativos reconoce solo total y proporcional la parte proporcional (Se debe de liquidar el total en el mes de cierre)
                If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    ' In the closing period with positive perceptions, the day count below
                    ' combines this period's and the accumulated valid, SEPD, pending and worked
                    ' days. It removes absence days and incapacity days, taking DINCAP as an
                    ' absolute value whichever sign it is stored with.
                    Dim CantDiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    Dim vDiastotalesReglamento86 As Double = 0

                    'Dias por proyectar 
                    'DIAS 
                    vDiastotalesReglamento86 += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIAS").Total
                    vDiastotalesReglamento86 -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, (.Item("DINCAP").Total * -1), .Item("DINCAP").Total))
                    'Dias Aplicados Manuales 
                    vDiastotalesReglamento86 += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DIAS").AcumuladoMensual
                    vDiastotalesReglamento86 -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, (mANUALES.Item("DINCAP").AcumuladoMensual * -1), mANUALES.Item("DINCAP").AcumuladoMensual))

                    ' With ISR refunds enabled and a negative IMP1, the negative tax is returned
                    ' as a positive amount in 800 and 51 is cleared. 51A becomes the credit
                    ' prorated by days, made negative: a credit of 300 in a 30-day month over 20
                    ' days gives -200.
                    If TRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (.Item("CRED").Total / CantDiasMes) * vDiastotalesReglamento86 * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf TRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If


                ' These captures run after the month-end adjustment, so they override it. Captured
                ' 51 takes the first nonzero Cap, and 51A below takes any nonzero Cap even when it
                ' is not flagged as captured.
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If


                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If


            End With
        Catch ex As Exception
            ' The worker's key is included so the failing employee can be identified.
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Spreads the month's tax over the periods left in the month. It projects this period's
    ''' taxable income over the remaining periods, adds what was already earned, and taxes that
    ''' monthly base less the tax already charged. The remaining tax and credit are then divided
    ''' evenly across the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try

            TRABAJADOR = mTRABAJADOR
            Dim vDivisor As Integer


            With mCONCEPTOS
                Dim vDias As Double
                Dim vISPT As Double
                Dim S113 As CLS_TABLAS_IMPUESTOS
                Dim S114 As CLS_TABLAS_IMPUESTOS
                Dim S115 As CLS_TABLAS_IMPUESTOS

                Dim limInferior As Double
                Dim cuotaFija As Double
                Dim exc As Double
                Dim isMensual As Double
                Dim Subsidio As Double
                Dim Credito As Double
                Dim AcDias As Double
                Dim vBaseGrav As Double


                ' Periods remaining in the month, counting the current one: 4 periods with the
                ' current one third gives 2. The lower bound of 1 keeps the later divisions from
                ' using zero or a negative number.
                vDivisor = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If vDivisor <= 0 Then vDivisor = 1

                ' A captured PGR1 is used as the monthly base exactly as entered, without
                ' projection or accumulation.
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    vBaseGrav = .Item("PGR1").Total
                Else
                    ' Example: 5,000 this period with a divisor of 2 and 10,000 already earned
                    ' gives a base of 20,000.
                    vBaseGrav = (.Item("PGR1").Total * vDivisor) + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' The check looks at this period's PGR1, not the projected base, so a period
                ' without taxable income charges no tax or credit.
                If .Item("PGR1").Total > 0 Then

                    S113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vBaseGrav)
                    S114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vBaseGrav)
                    S115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vBaseGrav)


                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        limInferior = S113.LimiteInferior
                        cuotaFija = S113.CuotaFija
                        exc = S113.Excedente / 100
                        isMensual = ((vBaseGrav - limInferior) * exc) + cuotaFija
                        ' Example: a monthly tax of 2,000 with 1,000 already charged leaves 1,000
                        ' still owed.
                        .Item("IMP1").Total = isMensual - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        Credito = S115.CuotaFija
                        .Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' Captured and computed values alike are divided here: 1,000 still owed with a
                    ' divisor of 2 charges 500 now.
                    .Item("IMP1").Total = .Item("IMP1").Total / vDivisor
                    .Item("CRED").Total = .Item("CRED").Total / vDivisor

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' When IS is exactly zero, neither 51 nor 51A is written, so both keep their
                ' earlier values.
                Dim [IS] As Double = .Item("IMP1").Total - .Item("CRED").Total

                If [IS] > 0 Then
                    .Item("51").Total = [IS]
                    .Item("51A").Total = 0
                ElseIf [IS] < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = [IS]
                End If

                ' A captured 51 or 51A takes Cap1 and clears the other. 51A is checked last, so it
                ' wins when both are flagged.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado = True Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaIncisoCMixto, passing Operacion through
    ''' unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same tax-less-credit split as d_51_ISPT_, but without projection, proration or
    ''' captured overrides. The tax is always computed on month-to-date PGR1 and reduced by the IMP1
    ''' and CRED already accumulated.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try

            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS

                Dim IngresoGravado As Double = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                Dim vISPT As Double
                Dim S113 As CLS_TABLAS_IMPUESTOS
                Dim S114 As CLS_TABLAS_IMPUESTOS
                Dim S115 As CLS_TABLAS_IMPUESTOS

                S113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(IngresoGravado)
                S114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(IngresoGravado)
                S115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(IngresoGravado)

                Dim limInferior As Double
                Dim cuotaFija As Double
                Dim exc As Double
                Dim isMensual As Double
                Dim Subsidio As Double
                Dim Credito As Double

                limInferior = S113.LimiteInferior
                cuotaFija = S113.CuotaFija
                exc = S113.Excedente / 100

                isMensual = ((IngresoGravado - limInferior) * exc) + cuotaFija

                .Item("IMP1").Total = isMensual - mANUALES.Item("IMP1").AcumuladoMensual

                .Item("SUBS").Total = 0
                .Item("SUBN").Total = 0

                Credito = S115.CuotaFija

                .Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual

                Dim [IS] As Double = .Item("IMP1").Total - .Item("CRED").Total

                If [IS] > 0 Then
                    .Item("51").Total = [IS]
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = [IS]
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ESPECIAL_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reglamento 86 estimate over concepts 30, 21, 03 and 04A, with the sum stored in 51B. It uses
    ''' a fixed 30-day month for the salary and for spreading 30, 21 and 03, while 04A keeps the
    ''' 30.4 factor. In special periods that are not second special periods, it also clears the
    ''' ordinary tax concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim vSueldoMensual As Double
        Dim vGravado31 As Double
        Dim vIncrementoMensual31 As Double
        Dim vSueldoMensualMasAumento31 As Double
        Dim vIsptMensual113 As Double
        Dim vIsptMensualMasAumento113 As Double
        Dim vIncrementoIsptMensual31 As Double
        Dim vIncrementoIsptDiario31 As Double
        Dim vTot31 As Double

        Dim vGravado21 As Double
        Dim vIncrementoMensual21 As Double
        Dim vSueldoMensualMasAumento21 As Double
        Dim vIncrementoIsptMensual21 As Double
        Dim vIncrementoIsptDiario21 As Double
        Dim vTot21 As Double

        Dim vGravado03 As Double
        Dim vIncrementoMensual03 As Double
        Dim vSueldoMensualMasAumento03 As Double
        Dim vIncrementoIsptMensual03 As Double
        Dim vIncrementoIsptDiario03 As Double
        Dim vTot03 As Double


        Dim vGravado04A As Double
        Dim vIncrementoMensual04A As Double
        Dim vSueldoMensualMasAumento04A As Double
        Dim vIncrementoIsptMensual04A As Double
        Dim vIncrementoIsptDiario04A As Double
        Dim vTot04A As Double

        Dim vTotalAumentoReglamentoSub As Double

        Dim vDiasMes As Integer = 30
        Dim obj113S As New CLS_IMPUESTOS
        Dim obj113MasAumento As New CLS_IMPUESTOS
        Dim obj113Mas As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' The monthly salary is the daily salary × 30 whatever the calendar says: 300 a
                ' day gives 9,000.
                vSueldoMensual = mTRABAJADOR.SueldoDiario * vDiasMes
                vTotalAumentoReglamentoSub = 0


                obj113S.CalculoReglamento113SinSubsEmp_(vSueldoMensual)


                'CONCEPTO 30
                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B stands in for concept 30's part through its Cap1, skipping
                    ' both the calculation and the 890Z/590Z check.
                    If .Item("51B").Capturado = True Then
                        vTot31 = .Item("51B").Cap1
                    Else
                        vGravado31 = .Item("30").Total - .Item("EX30").Total
                        ' With a 30-day month, 36,500 spreads to a monthly share of 3,000.
                        vIncrementoMensual31 = vGravado31 / 365 * vDiasMes
                        vSueldoMensualMasAumento31 = vSueldoMensual + vIncrementoMensual31
                        obj113MasAumento.CalculoReglamento113SinSubsEmp_(vSueldoMensualMasAumento31)
                        vIncrementoIsptMensual31 = obj113MasAumento.ISPT - obj113S.ISPT
                        If vIncrementoMensual31 <> 0 Then
                            vIncrementoIsptDiario31 = vIncrementoIsptMensual31 / vIncrementoMensual31
                            vTot31 = vGravado31 * vIncrementoIsptDiario31
                        Else
                            vTot31 = 0
                        End If


                        ' Concept 30's part drops to zero when either 890Z or 590Z is flagged as
                        ' captured and either has a nonzero Cap1.
                        If .Item("890Z").Capturado = True Or .Item("590Z").Capturado = True Then
                            If .Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0 Then
                                vTot31 = 0
                            End If
                        End If

                    End If
                Else
                    vTot31 = 0
                End If

                'CONCEPTO 21 A
                If .Item("21").Reglamento = 86 Then
                    ' When 51B has a Cap1, concept 21 is not computed and vTot21 stays 0. Only
                    ' 51B.Total is set, from its own Cap1.
                    If .Item("51B").Cap1 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap1
                    Else
                        vGravado21 = .Item("21").Total - .Item("EX21").Total
                        vIncrementoMensual21 = vGravado21 / 365 * vDiasMes
                        vSueldoMensualMasAumento21 = vSueldoMensual + vIncrementoMensual21
                        ' obj113Mas is shared by concepts 21, 03 and 04A; its ISPT is read right
                        ' after each recalculation.
                        obj113Mas.CalculoReglamento113SinSubsEmp_(vSueldoMensualMasAumento21)
                        vIncrementoIsptMensual21 = obj113Mas.ISPT - obj113S.ISPT
                        If vIncrementoMensual21 <> 0 Then
                            vIncrementoIsptDiario21 = vIncrementoIsptMensual21 / vIncrementoMensual21
                            vTot21 = vGravado21 * vIncrementoIsptDiario21
                        Else
                            vTot21 = 0
                        End If
                    End If
                Else
                    vTot21 = 0
                End If


                'CONCEPTO 03
                If .Item("03").Reglamento = 86 Then
                    If .Item("51B").Cap1 <> 0 Then
                        .Item("51B").Total = .Item("51B").Cap1
                    Else
                        vGravado03 = .Item("03").Total
                        vIncrementoMensual03 = vGravado03 / 365 * vDiasMes
                        vSueldoMensualMasAumento03 = vSueldoMensual + vIncrementoMensual03
                        obj113Mas.CalculoReglamento113SinSubsEmp_(vSueldoMensualMasAumento03)
                        vIncrementoIsptMensual03 = obj113Mas.ISPT - obj113S.ISPT
                        If vIncrementoMensual03 <> 0 Then
                            vIncrementoIsptDiario03 = vIncrementoIsptMensual03 / vIncrementoMensual03
                            vTot03 = vGravado03 * vIncrementoIsptDiario03
                        Else
                            vTot03 = 0
                        End If
                    End If
                Else
                    vTot03 = 0
                End If


                'CONCEPTO 04A
                If .Item("04A").Reglamento = 86 Then
                    vGravado04A = .Item("04A").Total
                    ' This concept spreads by 30.4 rather than by vDiasMes.
                    vIncrementoMensual04A = vGravado04A / 365 * 30.4
                    vSueldoMensualMasAumento04A = vSueldoMensual + vIncrementoMensual04A
                    obj113Mas.CalculoReglamento113SinSubsEmp_(vSueldoMensualMasAumento04A)
                    vIncrementoIsptMensual04A = obj113Mas.ISPT - obj113S.ISPT
                    If vIncrementoMensual04A <> 0 Then
                        vIncrementoIsptDiario04A = vIncrementoIsptMensual04A / vIncrementoMensual04A
                        vTot04A = vGravado04A * vIncrementoIsptDiario04A
                    Else
                        vTot04A = 0
                    End If
                Else
                    vTot04A = 0
                End If

                ' 51B.Total is reassigned from the four parts regardless of what was set above. A
                ' captured 51B therefore reaches the result only through vTot31, and only when
                ' concept 30 is under Reglamento 86.
                .Item("51B").Total = vTot31 + vTot21 + vTot03 + vTot04A

                ' Special periods that are not second special periods keep only the 51B result and
                ' zero out the ordinary tax, credit, 51 and 51A.
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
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
    ''' Applies the employee's average tax rate on salary to PGR3 and stores the result in 51C.
    ''' Example: 300 a day over 30 days is 9,000; a tax of 900 gives a rate of 0.10, and a PGR3 of
    ''' 5,000 yields 500.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim vDias As Integer
        Dim vSueldoMensual As Double
        Dim vProporXIsr As Double = 0
        Dim vTot As Double
        Dim obj113 As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS

                ' A nonzero Cap1 wins even without the capture flag.
                If .Item("51C").Cap1 <> 0 Then
                    .Item("51C").Total = .Item("51C").Cap1
                Else

                    vDias = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    vSueldoMensual = mTRABAJADOR.SueldoDiario * vDias
                    obj113.CalculoReglamento113_(vSueldoMensual)

                    ' When the salary's tax is zero or less, 51C.Total is left unchanged.
                    If obj113.ISPT > 0 Then
                        vProporXIsr = obj113.ISPT / vSueldoMensual
                        vTot = .Item("PGR3").Total * vProporXIsr
                        .Item("51C").Total = vTot
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_CV.d_51xx_REGLAMENTO_79_ : " & ex.Message)


        End Try
    End Function

    ''' <summary>
    ''' Turns a captured annual adjustment in 51D into 890Z or 590Z, then clears 51D.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim c As CLS_CONCEPTO = .Item("51D")
                If c.Capturado = True Then

                    If c.Cap1 <> 0 Then
                        ' A negative Cap1 becomes a positive 890Z Total, and a positive one
                        ' becomes the 590Z Total: -400 gives 400 in 890Z.
                        If c.Cap1 < 0 Then
                            .Item("890Z").Total = c.Cap1 * -1
                        ElseIf c.Cap1 > 0 Then
                            .Item("590Z").Total = c.Cap1
                        End If
                    End If

                    ' Clearing every field and the flag makes this one-shot: a later call finds
                    ' 51D uncaptured and does nothing.
                    .Item("51D").Cap1 = 0
                    .Item("51D").Cap2 = 0
                    .Item("51D").Cap3 = 0
                    .Item("51D").Total = 0
                    .Item("51D").Exento = 0
                    .Item("51D").Capturado = False

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Takes the first nonzero capture in Cap1, Cap2, Cap3 order; when all are zero, the computed
    ''' 51B stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Sets the credit deduction 51E, either from a capture or from the outstanding balances in
    ''' mSALDOS.
    ''' </summary>
    Public Function d_51E_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS.Item("51E").Capturado = True Then

                If mCONCEPTOS.Item("51E").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51E").Total = mCONCEPTOS.Item("51E").Cap1
                Else
                    ' A captured 51E with Cap1 zero deducts nothing.
                    mCONCEPTOS.Item("51E").Total = 0
                End If


            Else

                If Not mSALDOS Is Nothing Then
                    Dim S As CLS_SALDOS
                    Dim SaldoDisponible As Double
                    For Each S In mSALDOS
                        If S.ClaveConcepto = "51E" Then
                            ' Deducts the instalment while the balance covers more than it,
                            ' otherwise the rest of the balance. Saldo 1,000 with Descuento 300
                            ' adds 300 and leaves 700; Saldo 200 with Descuento 300 adds 200 and
                            ' leaves 0.
                            SaldoDisponible = S.Saldo - S.Descuento
                            ' Total is added to, so several matching balances accumulate on top of
                            ' the Total 51E already held. Saldo, however, keeps only the value
                            ' from the last match.
                            mCONCEPTOS.Item("51E").Total += IIf(SaldoDisponible > 0, S.Descuento, S.Saldo)
                            mCONCEPTOS.Item("51E").Saldo = IIf(SaldoDisponible > 0, SaldoDisponible, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

End Class
