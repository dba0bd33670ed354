' Payroll concept formulas for the partial class CLS_VALRERO: each method reads and writes totals
' in a CLS_COLLECTION_CONCEPTOS keyed by concept code, using the worker, the period and, for the
' ISR variants, a second collection of month-to-date accumulations (AcumuladoMensual). Simple
' concepts copy the captured Cap1 into Total when Capturado is set. The ISR variants build a
' taxable base from PGR1, look up bracket rows with CLS_TABLAS_IMPUESTOS and subtract the CRED
' amount, then put the net into 51 when positive or 51A when negative. Manual captures on PGR1,
' IMP1, CRED, 51 and 51A override computed values at fixed points, so the order of steps in each
' method decides which value survives. No method sets a return value; results live only in the
' concept totals, so the concepts each method reads must already be filled, and an exception is
' shown in a message box, leaving whatever totals were written before it.
Imports LORVAVEX.ESPIRIT.CLS_DBESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Captured Cap1 replaces the 56B total first, and NOGR is copied after that override, so NOGR
    ''' mirrors the final 56B total; Exento and Gravado of 56B are then zeroed. The worker, period,
    ''' annual, balance and overtime arguments are not read.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If

                .Item("NOGR").Total = .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 890Z changes anything, taking Cap1 as its total; when not captured the
    ''' existing total is left as it was. The worker and period are not read.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 890Z: a captured 590Z takes Cap1, otherwise its total is untouched.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B on concepts 31 and 31A when their Reglamento is 86 by a marginal method: the
    ''' tax on a month of salary plus the monthly share of the payment, minus the tax on the salary
    ''' alone, gives a rate that is then applied to the whole payment. A captured 51B skips all of
    ''' this and takes Cap1.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim v_PTE, v_PTDE As Double
        Dim lSAR_A As Double
        Dim lSAR As Double
        Dim lSARA As Double
        Dim lfactor As Double
        Dim lISR As Double
        Dim lDIAS_BIM As Integer

        '-----------------------------------
        'Cálculo de I.S.R. y Subsidio
        Dim lISPT_BASE As New CLS_IMPUESTOS
        Dim lISPT_PROY As New CLS_IMPUESTOS
        Dim lISPT_ADIC As New CLS_IMPUESTOS
        '-----------------------------------

        Try


            mCONCEPTO = mCONCEPTOS

            ' Calendar length of the month of FechaInicial, e.g. 30 for a period starting in April
            ' and 28 or 29 for February.
            lDIAS_BIM = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Monthly base salary, e.g. SueldoDiario 300 over 30 days gives lSAR 9000.
            lSAR = mTRABAJADOR.SueldoDiario * lDIAS_BIM

            lISR = 0


            ' Tax on the salary alone is computed once and reused as the subtrahend for both 31
            ' and 31A; the result is read back from the object's ISPT property.
            lISPT_BASE.CalculoReglamento113SinSubsEmp_(lSAR)


            If mCONCEPTO.Item("51B").Capturado Then
                mCONCEPTO.Item("51B").Total = mCONCEPTO.Item("51B").Cap1
            Else



                ' Taxable part of 31 is its total minus the EX31 total, turned into a monthly
                ' share by dividing by 365 and multiplying by 30.4, e.g. 3650 taxable gives v_PTDE
                ' 304 and lSARA 9304.
                If mCONCEPTO.Item("31").Reglamento = 86 Then
                    v_PTE = mCONCEPTO.Item("31").Total - mCONCEPTO.Item("EX31").Total
                    v_PTDE = v_PTE / 365 * 30.4
                    lSARA = lSAR + v_PTDE

                    lISPT_PROY.CalculoReglamento113SinSubsEmp_(lSARA)

                    ' Extra tax caused by the monthly share, divided by that share, gives the rate
                    ' for the whole taxable amount: an extra 60.8 on 304 gives factor 0.2, so 3650
                    ' adds 730 to lISR.
                    lSAR_A = lISPT_PROY.ISPT - lISPT_BASE.ISPT
                    ' Guards the division when the taxable part nets to zero; that concept then
                    ' adds nothing.
                    If v_PTDE <> 0 Then
                        lfactor = lSAR_A / v_PTDE
                        lISR = lISR + v_PTE * lfactor
                    Else
                        lISR = lISR + 0
                    End If

                Else
                    lISR = lISR + 0
                End If

                ' 31A is handled the same way, but its whole total is taxable with no exempt
                ' concept subtracted. lISPT_PROY is recalculated on the new base, replacing its
                ' ISPT from the 31 step, while lISR keeps accumulating.
                If mCONCEPTO.Item("31A").Reglamento = 86 Then
                    v_PTE = mCONCEPTO.Item("31A").Total
                    v_PTDE = v_PTE / 365 * 30.4
                    lSARA = lSAR + v_PTDE

                    lISPT_PROY.CalculoReglamento113SinSubsEmp_(lSARA)

                    lSAR_A = lISPT_PROY.ISPT - lISPT_BASE.ISPT

                    If v_PTDE <> 0 Then
                        lfactor = lSAR_A / v_PTDE
                        lISR = lISR + v_PTE * lfactor
                    Else
                        lISR = lISR + 0
                    End If
                Else
                    lISR = lISR + 0
                End If

                ' Sum of both contributions becomes 51B; if neither concept has Reglamento 86, 51B
                ' is set to 0.
                mCONCEPTO.Item("51B").Total = lISR
            End If
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla with the same worker, period and concepts; being
    ''' Overridable, a derived formula class can replace it, and any exception from the delegate is
    ''' reported under this method's name.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes IMP1 from the 113 bracket row, CRED from the fixed fee of the 115 row, and the net
    ''' 51 or 51A. Mid-month the monthly tax is projected from this period's days until accumulated
    ''' plus current days exceed the expected month days. At month end, or past that point, the real
    ''' month-to-date base is taxed and the IMP1 and CRED already accumulated are subtracted. The
    ''' outer With on the worker lets the error message show its Clave.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------------------
        With mTRABAJADOR
            Try
                With mCONCEPTOS
                    Dim Impueto_Bruto, Cred_Infonavit, lResultado As Double
                    Dim lLimiteInferior, lCuotaFija, lExcedente, lISR As Double

                    '-----------------------------------------------------------
                    '   Parametro para cálculo de I.S.R proyectado por días
                    '   en el periodo
                    '-----------------------------------------------------------
                    Dim lDiasProyecta As Double
                    Dim lDiasPeriodo As Integer
                    Dim lDiasParaBimestre As Integer
                    ' Number of days the projection scales to, read from global parameters; the
                    ' projected tax and credit are later divided by it.
                    lDiasProyecta = gPARAMS02.DiasProyecta

                    lDiasPeriodo = mPERIODO.Dias
                    ' Expected days in the month: a category starting with S gives 7 per sequence,
                    ' any other 15, e.g. 4 weekly periods give 28 and 2 other periods give 30.
                    ' This threshold decides between projecting and using the actual
                    ' accumulations.
                    lDiasParaBimestre = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7 * mPERIODO.SecuenciasMes, 15 * mPERIODO.SecuenciasMes)

                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        lDiasPeriodo += 1
                    End If

                    Dim lDias_Laborados_Acumulado As Double

                    '-----------------------------------------------------------
                    'Dias laborados
                    '-----------------------------------------------------------
                    Dim lDiasProy_Laborados As Double
                    ' Days of this period: the seven day concepts summed, minus DAUS and DINCAP,
                    ' e.g. DVIG 15 with DAUS 1 gives 14.
                    lDiasProy_Laborados = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DIASX").Total
                    lDiasProy_Laborados -= .Item("DAUS").Total
                    lDiasProy_Laborados -= .Item("DINCAP").Total

                    ' Same day count from the month-to-date accumulations, used only in the
                    ' comparison with lDiasParaBimestre.
                    lDias_Laborados_Acumulado = mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DIASC").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DFXV").AcumuladoMensual + mANUALES("DIASX").AcumuladoMensual
                    lDias_Laborados_Acumulado -= mANUALES("DAUS").AcumuladoMensual
                    lDias_Laborados_Acumulado -= mANUALES("DINCAP").AcumuladoMensual

                    ' Results are reset first, so a period with no taxable pay, no days or a net
                    ' of exactly zero leaves 51 and 51A at 0 rather than at earlier values.
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                    .Item("51").Total = 0
                    .Item("51A").Total = 0

                    '-------------------------------------------------------------------------------------------
                    'Impuesto bruto

                    If .Item("PGR1").Total > 0 And lDiasProy_Laborados > 0 Then

                        If mPERIODO.IsMesFin Then
                            ' At month end the base is the whole month: this period's PGR1 and
                            ' PSGR plus their month-to-date accumulations (mANUALES!PSGR is the
                            ' same lookup as mANUALES("PSGR")).
                            Impueto_Bruto = IIf(lDiasProy_Laborados > 0, mANUALES("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + mANUALES!PSGR.AcumuladoMensual, 0)
                        Else
                            '------------------------------------------------------------------------------------------------------
                            'Cuando los días del periodo ya rebasaron el calculo camo proyección
                            '------------------------------------------------------------------------------------------------------
                            If lDiasProy_Laborados + lDias_Laborados_Acumulado > lDiasParaBimestre Then
                                ' Once accumulated plus current days pass the expected month days,
                                ' projection stops and the actual month-to-date base is used, as
                                ' at month end.
                                Impueto_Bruto = .Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual + .Item("PSGR").Total + mANUALES!PSGR.AcumuladoMensual
                            Else
                                ' Otherwise the period's taxable pay is scaled to lDiasProyecta
                                ' days: 5000 over 15 days with lDiasProyecta 30 gives a base of
                                ' 10000.
                                Impueto_Bruto = IIf(lDiasProy_Laborados > 0, ((.Item("PGR1").Total + .Item("PSGR").Total) / lDiasProy_Laborados * lDiasProyecta), 0)
                            End If

                        End If


                        ' A captured PGR1 replaces both the concept total and the base, using the
                        ' first nonzero of Cap1, Cap2 and Cap3. This runs after the projection, so
                        ' a captured amount is taxed as is, unprojected.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            Impueto_Bruto = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            Impueto_Bruto = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            Impueto_Bruto = .Item("PGR1").Total
                        End If


                        Dim mTabla113 As CLS_TABLAS_IMPUESTOS
                        Dim mTabla114 As CLS_TABLAS_IMPUESTOS
                        Dim mTabla115 As CLS_TABLAS_IMPUESTOS

                        mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Impueto_Bruto)
                        mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Impueto_Bruto)
                        mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Impueto_Bruto)

                        lLimiteInferior = mTabla113.LimiteInferior
                        lCuotaFija = mTabla113.CuotaFija
                        lExcedente = mTabla113.Excedente / 100

                        ' Bracket tax is the excess over the lower limit times the percent plus
                        ' the fixed fee; a base of 10000 with limit 8000, 20 percent and fee 500
                        ' gives 900.
                        lISR = (Impueto_Bruto - lLimiteInferior) * lExcedente + lCuotaFija

                        ' Month tax minus the tax recorded in earlier periods leaves this period's
                        ' share; in the projected case the monthly tax is scaled back to the
                        ' period, e.g. 900 / 30 * 15 = 450.
                        If mPERIODO.IsMesFin Then
                            lISR -= mANUALES("IMP1").AcumuladoMensual
                        Else
                            '------------------------------------------------------------------------------------------------------
                            'Cuando los días del periodo ya rebasaron el calculo camo proyección
                            '------------------------------------------------------------------------------------------------------
                            If lDiasProy_Laborados + lDias_Laborados_Acumulado > lDiasParaBimestre Then
                                lISR -= mANUALES("IMP1").AcumuladoMensual
                            Else
                                lISR = lISR / lDiasProyecta * lDiasProy_Laborados
                            End If
                        End If

                        .Item("IMP1").Total = lISR

                        ' A captured IMP1 overrides the computed tax with Cap1 before the net is
                        ' derived from it.
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        End If

                        'Cálculo de Subsidio
                        .Item("SUBS").Total = 0


                        ' Fixed fee of the 115 row for the same base, treated like the tax: it is
                        ' reduced by accumulated CRED at month end or past the threshold,
                        ' otherwise scaled to the period's days.
                        Cred_Infonavit = mTabla115.CuotaFija


                        If mPERIODO.IsMesFin Then
                            'Cuando es mes fin, se le resta al total lo acumulado de meses anteriores
                            Cred_Infonavit -= mANUALES("CRED").AcumuladoMensual
                        Else
                            '--------------------------------------------------------------------------------------------------------------------------
                            'Cuando los días del periodo ya rebasaron el calculo camo proyección
                            '--------------------------------------------------------------------------------------------------------------------------
                            If lDiasProy_Laborados + lDias_Laborados_Acumulado > lDiasParaBimestre Then
                                Cred_Infonavit -= mANUALES("CRED").AcumuladoMensual
                            Else
                                Cred_Infonavit = Cred_Infonavit / lDiasProyecta * lDiasProy_Laborados
                                '--------------------------------------------------------------------------------------------------------------------------
                            End If
                        End If

                        .Item("CRED").Total = Cred_Infonavit


                        ' Captured CRED takes Cap1, after the computed value has been written.
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        End If

                    Else

                        ' No taxable pay or no days: tax and credit are zero, so the net is zero
                        ' and 51 and 51A keep their reset values.
                        .Item("IMP1").Total = 0

                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0

                    End If

                    '-------------------------------------------------------------------------------------------
                    lResultado = .Item("IMP1").Total - .Item("CRED").Total


                    ' Net = IMP1 - CRED; a positive net is withheld in 51, and a negative one goes
                    ' to 51A as a negative amount, e.g. 450 - 500 puts -50 in 51A.
                    If lResultado > 0 Then
                        .Item("51").Total = lResultado
                        .Item("51A").Total = 0
                    ElseIf lResultado < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = lResultado
                    End If

                    '----------------------------------------------------------------------------
                    'Dev Isr
                    '----------------------------------------------------------------------------
                    If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then

                        ' Month-end refund logic runs only when PERC is positive.
                        Dim lDiasDeMes As Integer
                        Dim dias_laboradosDevolucion As Double = 0

                        ' Calendar days of the month, used to turn the monthly CRED into a daily
                        ' amount.
                        lDiasDeMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        '----------------------------------------------------------------------------
                        'Calculamos los dias laborados por el empleado
                        '----------------------------------------------------------------------------

                        dias_laboradosDevolucion += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        ' Refund days are this period plus month-to-date DVIG, SEPD, DPEND and
                        ' DVAC, minus DAUS and the absolute value of DINCAP, so incapacity lowers
                        ' the count whatever its sign.
                        dias_laboradosDevolucion -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)

                        dias_laboradosDevolucion += mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                        dias_laboradosDevolucion -= mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual)

                        '----------------------------------------------------------------------------

                        If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            ' With refunds enabled and a negative month tax, the refund goes to
                            ' 800 as a positive amount, and 51A becomes minus the daily CRED times
                            ' refund days: CRED 300 in a 30-day month with 20 days gives -200.
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = (.Item("CRED").Total / lDiasDeMes) * dias_laboradosDevolucion * -1

                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            ' Without refunds enabled, a negative tax is dropped entirely: tax,
                            ' credit and both results are zeroed.
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If

                    End If
                    '----------------------------------------------------------------------------

                    If .Item("51").Capturado Then
                        ' Captured 51 zeroes 51A and takes the first nonzero of Cap1, Cap2 and
                        ' Cap3; if all three are zero, the computed 51 stays.
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    ' Checked after 51, so when both are captured 51A wins and 51 ends at 0.
                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If

                End With
            Catch ex As Exception
                ' The inner With has ended here, so .Clave is the worker's key.
                MessageBox.Show("d_51_ISR_ (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Projects the month's taxable income as paid-to-date pay plus SueldoDiario for the days of
    ''' the remaining periods, then taxes it with the 113 row and subtracts the IMP1 and CRED
    ''' already accumulated. The net goes to 51 or 51A, and at month end it is prorated by days
    ''' worked over the month's nominal days.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------------------
        'El calculo se hace igual que el ISPT, pero se prorratea al total semanas
        '--------------------------------------------------------------------------------

        With mTRABAJADOR
            Try
                With mCONCEPTOS
                    Dim Impueto_Bruto, Cred_Infonavit, lResultado As Double
                    Dim lLimiteInferior, lCuotaFija, lExcedente, lISR As Double
                    Dim lDiasDelBimestre As Integer

                    '-----------------------------------------------------------
                    'Proyección Bimestre
                    '-----------------------------------------------------------
                    Dim lFaltanSecuencias As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1

                    Dim lDiasLaborNomi As Integer
                    Dim lDiasLaborNomiProye As Integer

                    Dim lDiasLaborNomiImss As Integer
                    ' Day counts are Integer, so implicit conversion rounds fractional totals;
                    ' lDiasLaborNomiImss is this period's DVIG+SEPD+DVAC, and lDiasLaborNomi adds
                    ' their month-to-date accumulations.
                    lDiasLaborNomiImss = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                    lDiasLaborNomi = lDiasLaborNomiImss + mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                    ' Periods left including the current one, e.g. SecuenciasMes 4 at
                    ' SecuenciaActual 2 gives 3; the count is clamped to at least 1 when the
                    ' current sequence runs past the month's count.
                    If lFaltanSecuencias <= 0 Then lFaltanSecuencias = 1
                    '-----------------------------------------------
                    'Validación sobre el tipo de nómina
                    '-----------------------------------------------
                    If mPERIODO.TipoNomina.ToString.Trim <> "6" Then

                        ' Days per period: 7 only when Categoria is exactly SEMANAL and 15
                        ' otherwise; for TipoNomina 6 the period's own DVIG+SEPD+DVAC days are
                        ' used instead.
                        lDiasDelBimestre = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                    Else

                        lDiasDelBimestre = lDiasLaborNomiImss

                    End If


                    '-----------------------------------------------------------
                    'Proyección Bimestre
                    '-----------------------------------------------------------
                    lDiasLaborNomiProye = IIf(mPERIODO.IsMesFin, 0, lFaltanSecuencias * lDiasDelBimestre)

                    ' Future days exclude the current period, whose pay is already in PGR1: 3
                    ' periods of 7 days give 21, minus 7 leaves 14. At month end the projection is
                    ' 0.
                    If lDiasLaborNomiProye > 0 Then
                        lDiasLaborNomiProye -= lDiasDelBimestre
                    End If

                    ' lDiasDelBimestre is reused as the nominal month length for the month-end
                    ' proration, e.g. 4 * 7 = 28.
                    lDiasDelBimestre = mPERIODO.SecuenciasMes * IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                    '-----------------------------------------------------------

                    '-----------------------------------------------
                    'Pago Gravado
                    '-----------------------------------------------

                    If .Item("PGR1").Capturado Then
                        ' A captured PGR1 uses Cap1 alone as the whole base, with no accumulation
                        ' or projection added.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Impueto_Bruto = .Item("PGR1").Total
                    Else
                        ' Base = this period's PGR1 + month-to-date PGR1 + SueldoDiario times
                        ' future days; 3000 + 3000 + 300 * 14 gives 10200.
                        Impueto_Bruto = .Item("PGR1").Total + mANUALES!PGR1.AcumuladoMensual + mTRABAJADOR.SueldoDiario * lDiasLaborNomiProye
                    End If
                    '-----------------
                    If .Item("PGR1").Total > 0 Then
                        '------------------------------------------------------------------------------------
                        Dim lTablaImp113 As CLS_TABLAS_IMPUESTOS
                        Dim lTablaImp114 As CLS_TABLAS_IMPUESTOS
                        Dim lTablaImp115 As CLS_TABLAS_IMPUESTOS
                        '------------------------------------------------------------------------------------
                        lTablaImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Impueto_Bruto)
                        lTablaImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Impueto_Bruto)
                        lTablaImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Impueto_Bruto)
                        '------------------------------------------------------------------------------------

                        If .Item("IMP1").Capturado Then
                            ' The table lookups run before this check, so a captured IMP1 skips
                            ' only the arithmetic.
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            '------------------------------------------------------------------------------------
                            lLimiteInferior = lTablaImp113.LimiteInferior
                            ' Month tax minus IMP1 accumulated so far gives this period's tax, so
                            ' each period corrects the projections of earlier ones.
                            lCuotaFija = lTablaImp113.CuotaFija
                            lExcedente = lTablaImp113.Excedente / 100
                            '------------------------------------------------------------------------------------
                            lISR = (Impueto_Bruto - lLimiteInferior) * lExcedente + lCuotaFija
                            'Devengado, descontamos lo pagado anteriormente
                            .Item("IMP1").Total = lISR - mANUALES("IMP1").AcumuladoMensual
                        End If

                        ' CREDITO
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            ' CRED is the 115 row's fixed fee minus the CRED already accumulated,
                            ' the same logic as the tax.
                            Cred_Infonavit = lTablaImp115.CuotaFija
                            .Item("CRED").Total = Cred_Infonavit - mANUALES("CRED").AcumuladoMensual
                        End If

                    Else
                        ' The gate is this period's PGR1, not the projected base, so a period with
                        ' no taxable pay zeroes tax and credit even when earlier periods had pay.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0

                    End If
                    '-------------------------------------------------------------------------------------------
                    lResultado = .Item("IMP1").Total - .Item("CRED").Total

                    'Se almacena el resultado sobre el ISR anual

                    If lResultado > 0 Then
                        ' Mid-month, a positive net has the accumulated 51A subtracted; when that
                        ' accumulation is negative this raises the withholding, e.g. net 100 with
                        ' -40 accumulated gives 140.
                        If Not mPERIODO.IsMesFin Then
                            .Item("51").Total = lResultado - mANUALES("51A").AcumuladoMensual
                        Else
                            ' At month end: (net - accumulated 51A) / nominal month days * (month
                            ' days worked - this period's DAUS); 280 over 28 days with 21 worked
                            ' gives 210.
                            .Item("51").Total = ((lResultado - mANUALES("51A").AcumuladoMensual) / lDiasDelBimestre) * (lDiasLaborNomi - .Item("DAUS").Total)
                        End If
                        .Item("51A").Total = 0
                    ElseIf lResultado < 0 Then
                        If Not mPERIODO.IsMesFin Then
                            ' Mid-month, a negative net goes to 51A whole, except for TipoNomina
                            ' 6, where it is scaled by (IMSS days - DAUS) / IMSS days.
                            If mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                                .Item("51A").Total = lResultado
                            Else
                                .Item("51A").Total = (lResultado / lDiasLaborNomiImss) * (lDiasLaborNomiImss - .Item("DAUS").Total)
                            End If
                        Else
                            ' At month end a negative net is prorated like a positive one, without
                            ' subtracting accumulated 51A.
                            .Item("51A").Total = (lResultado / lDiasDelBimestre) * (lDiasLaborNomi - .Item("DAUS").Total)
                        End If
                        .Item("51").Total = 0
                    End If

                    ' 51 and 51A are not reset in this method, so a zero net keeps their previous
                    ' totals. Captures apply with the first nonzero Cap, and 51A is checked last,
                    ' so it wins when both are captured.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Passes Operacion through to CalculaISRNominaIncisoCMixto with the worker, period, current
    ''' and accumulated concepts; exceptions are reported under this method's name.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try


            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects from the current period only: pay over days worked is scaled to lDiasProyecta,
    ''' taxed with the 113 row and scaled back to days worked. No month-to-date accumulation or
    ''' month-end branch is used.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        '--------------------------------------------------------------------------------

        With mTRABAJADOR
            Try
                With mCONCEPTOS


                    Dim Impueto_Bruto, Cred_Infonavit, lResultado As Double
                    Dim lLimiteInferior, lCuotaFija, lExcedente, lISR As Double


                    '-----------------------------------------------
                    '   Parametro para cálculo de I.S.R proyectado por días
                    '   en el periodo
                    Dim lDiasProyecta As Double
                    Dim lDiasLaborados As Double
                    lDiasProyecta = gPARAMS02.DiasProyecta

                    '-----------------------------------------------
                    'Dias laborados
                    '-----------------------------------------------
                    lDiasLaborados = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total
                    ' Days worked here leave out DIASX and DINCAP, and only DAUS is subtracted.
                    lDiasLaborados -= .Item("DAUS").Total

                    If .Item("PGR1").Total > 0 Then
                        ' With zero days the base is 0, and the later scaling by lDiasLaborados
                        ' brings tax and credit to 0.
                        Impueto_Bruto = IIf(lDiasLaborados > 0, .Item("PGR1").Total / lDiasLaborados * lDiasProyecta, 0)

                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            Impueto_Bruto = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            Impueto_Bruto = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            Impueto_Bruto = .Item("PGR1").Total
                        End If

                        Dim mTabla113A112 As CLS_TABLAS_IMPUESTOS
                        Dim mTabla113Al115 As CLS_TABLAS_IMPUESTOS
                        Dim mTabla118Al121 As CLS_TABLAS_IMPUESTOS

                        mTabla113A112 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Impueto_Bruto)
                        mTabla113Al115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Impueto_Bruto)
                        mTabla118Al121 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Impueto_Bruto)

                        lLimiteInferior = mTabla113A112.LimiteInferior
                        lCuotaFija = mTabla113A112.CuotaFija
                        lExcedente = mTabla113A112.Excedente / 100
                        lISR = (Impueto_Bruto - lLimiteInferior) * lExcedente + lCuotaFija

                        ' Same bracket formula as elsewhere, scaled back to the period: tax 900 on
                        ' a 30-day projection with 15 days worked gives 450.
                        lISR = lISR / lDiasProyecta * lDiasLaborados

                        .Item("IMP1").Total = lISR


                        ' Captured IMP1 takes the first nonzero of Cap1, Cap2 and Cap3, otherwise
                        ' the computed tax stays.
                        If .Item("IMP1").Capturado Then
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If

                        ' SUBSIDIO
                        .Item("SUBS").Total = 0

                        ' CRÉDITO
                        Cred_Infonavit = mTabla118Al121.CuotaFija

                        ' CRED follows the same projection back to days worked.
                        Cred_Infonavit /= lDiasProyecta
                        Cred_Infonavit *= lDiasLaborados
                        .Item("CRED").Total = Cred_Infonavit

                        ' Nonzero CRED caps override the computed credit without checking
                        ' Capturado.
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If

                    Else

                        .Item("IMP1").Total = 0

                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0

                    End If

                    '-------------------------------------------------------------------------------------------
                    lResultado = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    'Se almacena el resultado sobre el ISR anual

                    If lResultado > 0 Then
                        ' SUBS is part of the net but was set to 0 above, so the net is IMP1 -
                        ' CRED; 51 and 51A are not reset first, so a zero net keeps their previous
                        ' totals.
                        .Item("51").Total = lResultado
                        .Item("51A").Total = 0
                    ElseIf lResultado < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = lResultado
                    End If

                    ' Captured 51 zeroes 51A and takes the first nonzero Cap; 51A is checked after
                    ' it, so it wins when both are captured.
                    If .Item("51").Capturado Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End With
            Catch ex As Exception
                ' Inner With has ended, so .Clave is the worker's key.
                MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function
End Class
