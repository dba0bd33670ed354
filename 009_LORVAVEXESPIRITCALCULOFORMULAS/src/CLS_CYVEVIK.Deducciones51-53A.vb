' Computes payroll deduction concepts for one worker and one period: several variants of the ISR
' withholding, the regulation-86 tax on concepts 30, 21, 29 and 22, the IMSS employee
' contribution, and some capture-only concepts. Every method reads and writes Total, Cap1 and
' Capturado on the shared concept collection passed in. The annual collection's AcumuladoMensual
' values supply what earlier periods of the same month already counted. A captured concept
' normally replaces the computed amount with Cap1. Each method catches its own exceptions and
' shows a message box, so a failure leaves the totals written before the error and the caller
' carries on. d_53 needs concept 45 computed first, and d_51x must run after the ISR methods for
' its special-period clearing to take effect.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.MODCALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.MODDATA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CONFIGURACION

Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. When 53 is captured, its Cap1 overwrites both totals.
    ''' Otherwise 53 copies 45's total, so 45 must already be calculated when this runs. Like the
    ''' other methods here, it declares no return value and works only through the collection.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            ' The error is shown rather than rethrown, so the payroll run continues with whatever
            ' totals were already set.
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates the month's tax by projection. It scales taxable income accumulated so far in the
    ''' month to a full month of DiasProyecta days and takes the tax and credit from tables for that
    ''' base. It scales both back to the days counted so far and subtracts what earlier periods
    ''' already withheld or credited. The net becomes concept 51 when positive or 51A when negative.
    ''' A month-end pass then handles negative tax, and captured values are applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim Impuesto As Double
        Dim SUBSIDIO As Double
        Dim ISR As Double
        Dim mDias As Double
        Dim mDiasProyecta As Double
        Dim mDiasPeriodo As Double
        Dim mDiasAcumulado As Double
        Dim mDiasAcumuladoSalario As Double
        Dim mDiasTotales As Double
        Dim mDiasProyectaTabla As Double
        Dim mBaseISR As Double
        Dim mTabla As CLS_TABLAS_IMPUESTOS
        Dim mTablaSubs As CLS_TABLAS_IMPUESTOS
        Dim mTabla13 As CLS_TABLAS_IMPUESTOS

        Try
            With mTRABAJADOR
                mDiasProyecta = gPARAMS02.DiasProyecta
                ' Days in this period are the sum of the DVIG, SEPD, DPEND, DVAC and DIASC totals
                ' less the DAUS total. For example, 15 + 0 + 0 + 0 + 0 − 1 gives 14.
                mDiasPeriodo = mCONCEPTOS("DVIG").Total +
               mCONCEPTOS("SEPD").Total +
               mCONCEPTOS("DPEND").Total +
               mCONCEPTOS("DVAC").Total +
               mCONCEPTOS("DIASC").Total

                mDiasPeriodo -= mCONCEPTOS("DAUS").Total

                ' The same day count taken from earlier periods of the month, using the annual
                ' collection's monthly accumulations.
                mDiasAcumulado = mANUALES("DVIG").AcumuladoMensual +
                mANUALES("SEPD").AcumuladoMensual +
                mANUALES("DPEND").AcumuladoMensual +
                mANUALES("DVAC").AcumuladoMensual +
                mANUALES("DIASC").AcumuladoMensual

                mDiasAcumulado -= mANUALES("DAUS").AcumuladoMensual

                ' Counted days for the month so far. They serve first to scale the base up to a
                ' full month and then to scale the tax back down.
                mDiasTotales = mDiasPeriodo + mDiasAcumulado

                ' Tax and credit are calculated only when this period has taxable income in PGR1
                ' or PSGR. Otherwise all three tax concepts are zeroed in the Else branch.
                If mCONCEPTOS("PGR1").Total + mCONCEPTOS("PSGR").Total > 0 Then
                    '/// GRAVADO
                    mBaseISR = mANUALES("PGR1").AcumuladoMensual + mCONCEPTOS("PGR1").Total +
                              mANUALES("PSGR").AcumuladoMensual + mCONCEPTOS("PSGR").Total


                    ' Annualising within the month: a base of 15,000 over 15 days with
                    ' DiasProyecta 30 becomes 30,000. With zero days the base stays unscaled. The
                    ' later proration then multiplies by zero, so the tax before subtractions is
                    ' zero.
                    If mDiasTotales > 0 Then
                        mBaseISR = mBaseISR / mDiasTotales * mDiasProyecta
                    End If

                    '///  DETERMINA TABLAS A  Utilizar POR EL MES O LA PROYECCION

                    If (mCONCEPTOS("PGR1").Capturado = True) Then
                        ' A captured PGR1 replaces both the concept total and the base, so the
                        ' base skips accumulation and projection and is used as given.
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                        mBaseISR = mCONCEPTOS("PGR1").Total
                    End If

                    ' Each table is looked up by the projected base. mTabla's row drives the tax
                    ' and mTabla13's fixed amount drives the credit.
                    mTabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseISR)
                    mTablaSubs = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseISR)
                    mTabla13 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseISR)

                    LimiteInferior = mTabla.LimiteInferior
                    CuotaFija = mTabla.CuotaFija
                    ' Excedente is stored as a percentage, so 30 becomes 0.30 before it multiplies
                    ' the amount above the lower limit.
                    Excedente = mTabla.Excedente / 100

                    ' This is tax on the projected month, prorated to the days counted so far this
                    ' month, minus tax already withheld this month. For example, base 30,000, lower
                    ' limit 25,000, rate 30% and fixed fee 3,000 give 4,500. Over 30 counted days
                    ' that is 4,500 / 30 × 30 = 4,500, and less 2,250 already withheld leaves 2,250.
                    Impuesto = (mBaseISR - LimiteInferior) * Excedente + CuotaFija
                    Impuesto = Impuesto / mDiasProyecta * mDiasTotales
                    Impuesto -= mANUALES("IMP1").AcumuladoMensual
                    mCONCEPTOS("IMP1").Total = Impuesto
                    ' A captured IMP1 overrides the computed tax, but the credit is still
                    ' computed. The net is then built from the captured value.
                    If mCONCEPTOS("IMP1").Capturado = True Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                    End If

                    ' SUBS is always zeroed in this method. No subsidy amount is produced on
                    ' either branch.
                    mCONCEPTOS("SUBS").Total = 0

                    ' The credit is table 115's fixed amount for the same base, prorated the same
                    ' way as the tax, less credit already given this month.
                    ISR = mTabla13.CuotaFija
                    ISR = ISR / mDiasProyecta * mDiasTotales
                    ISR -= mANUALES("CRED").AcumuladoMensual
                    mCONCEPTOS("CRED").Total = ISR

                    ' A captured credit overrides the prorated credit in the same way as IMP1.
                    If (mCONCEPTOS("CRED").Capturado = True) Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                    End If
                Else
                    ' With no taxable income, tax and credit are both zero. The net below is then
                    ' zero, and neither 51 nor 51A is assigned.
                    mCONCEPTOS("IMP1").Total = 0
                    mCONCEPTOS("SUBS").Total = 0
                    mCONCEPTOS("CRED").Total = 0
                End If

                Dim mResta As Double
                ' Net tax decides which concept carries the amount. IMP1 2,250 with CRED 400 gives
                ' 51 = 1,850 and 51A = 0. IMP1 300 with CRED 500 gives 51 = 0 and 51A = −200, kept
                ' negative. An exact zero leaves both concepts with their previous totals.
                mResta = mCONCEPTOS("IMP1").Total -
                    mCONCEPTOS("CRED").Total


                If mResta > 0 Then
                    mCONCEPTOS("51").Total = mResta
                    mCONCEPTOS("51A").Total = 0
                ElseIf mResta < 0 Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = mResta
                End If

                '**** MES COMPLETO *****************'
                'DIFERENCIAS sobre el sueldo DONDE FECHA FINAL DEL PERIODO SEA igual a FIN DE MES ***
                If mPERIODO.IsMesFin And mCONCEPTOS("PERC").Total > 0 Then
                    ' Runs only on the period that closes the month and only when PERC is
                    ' positive. mDiasMes is the real length of the month of the period's start
                    ' date, for example 31, not the fixed DiasProyecta.
                    Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim mDiasPagados As Double = 0

                    ' Paid days for the whole month leave out DIASC, unlike the day count above.
                    ' Incapacity days (DINCAP) are subtracted by absolute value, whichever sign
                    ' they are stored with.
                    mDiasPagados += mCONCEPTOS("DVIG").Total +
                                    mCONCEPTOS("SEPD").Total +
                                    mCONCEPTOS("DPEND").Total +
                                    mCONCEPTOS("DVAC").Total

                    mDiasPagados = mDiasPagados - (mCONCEPTOS("DAUS").Total + IIf(mCONCEPTOS("DINCAP").Total < 0, mCONCEPTOS("DINCAP").Total * -1, mCONCEPTOS("DINCAP").Total))

                    ' Adds the earlier periods' days. For example, 15 current plus 15 accumulated,
                    ' with 2 DAUS and a stored −1 DINCAP, gives 30 − (2 + 1) = 27 paid days.
                    mDiasPagados += mANUALES("DVIG").AcumuladoMensual +
                                    mANUALES("SEPD").AcumuladoMensual +
                                    mANUALES("DPEND").AcumuladoMensual +
                                    mANUALES("DVAC").AcumuladoMensual

                    mDiasPagados = mDiasPagados - (mANUALES("DAUS").AcumuladoMensual + IIf(mANUALES("DINCAP").AcumuladoMensual < 0, mANUALES("DINCAP").AcumuladoMensual * -1, mANUALES("DINCAP").AcumuladoMensual))

                    ' When the worker allows a refund and the month's tax came out negative, the
                    ' over-withheld amount goes to concept 800 as a positive figure. The credit is
                    ' re-prorated over paid days and stored in 51A as a negative.
                    If mTRABAJADOR.Aplica_Dev_ISR = True And mCONCEPTOS("IMP1").Total < 0 Then

                        mCONCEPTOS("800").Total = mCONCEPTOS("IMP1").Total * -1
                        mCONCEPTOS("51").Total = 0
                        ' Example: CRED 400 in a 30-day month with 27 paid days gives 400 / 30 ×
                        ' 27 × −1 = −360.
                        mCONCEPTOS("51A").Total = ((mCONCEPTOS("CRED").Total / mDiasMes) * mDiasPagados * -1)

                        If mCONCEPTOS("PERC").Total <= 0 Then
                            mCONCEPTOS("IMP1").Total = 0
                            mCONCEPTOS("CRED").Total = 0
                            mCONCEPTOS("800").Total = 0
                        End If

                    ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And mCONCEPTOS("IMP1").Total < 0 Then
                        ' Without refund permission, a negative month tax clears tax, credit and
                        ' both net concepts, so nothing is paid back or charged.
                        mCONCEPTOS("IMP1").Total = 0
                        mCONCEPTOS("CRED").Total = 0
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = 0
                    End If

                End If

                ' Captured net values are applied after the month-end pass, so they win over it.
                ' If both 51 and 51A are captured, the 51A check runs second: 51 ends at 0 and 51A
                ' takes its Cap1.
                If mCONCEPTOS("51").Capturado = True Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    mCONCEPTOS("51A").Total = 0
                End If
                If mCONCEPTOS("51A").Capturado = True Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                End If
            End With

        Catch ex As Exception
            ' The message includes the worker's key to identify which worker failed in a batch
            ' run.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Withholds per period by spreading the month's tax evenly over the periods still left. It
    ''' projects the current period's taxable income over those periods and adds the month's
    ''' accumulated taxable income. The tax and credit on that monthly figure, less amounts already
    ''' withheld or credited, are divided by the remaining period count.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim Impuesto As Double
        Dim SUBSIDIO As Double
        Dim ISR As Double
        Dim mSemanasProyecta As Integer
        Dim mGravado As Double
        Dim mTablaSemanal As CLS_TABLAS_IMPUESTOS
        Dim mTablaSubSemanal As CLS_TABLAS_IMPUESTOS
        Dim mTabla13Semanal As CLS_TABLAS_IMPUESTOS
        Dim mResta As Double

        Try
            With mTRABAJADOR
                ' Remaining periods count the current one. With 4 periods in the month and this
                ' being the 2nd, the result is 4 − 2 + 1 = 3. The floor of 1 keeps the final
                ' division from dividing by zero or by a negative count.
                mSemanasProyecta = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If mSemanasProyecta <= 0 Then
                    mSemanasProyecta = 1
                End If

                If mCONCEPTOS("PGR1").Capturado Then

                    ' A captured PGR1 is taken as the whole month's taxable amount, with no
                    ' projection and no accumulation added.
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                    mGravado = mCONCEPTOS("PGR1").Total

                Else

                    ' Example: 5,000 this period × 3 remaining periods + 5,000 already accumulated
                    ' gives 20,000 as the projected month.
                    mGravado = (mCONCEPTOS("PGR1").Total * mSemanasProyecta) + mANUALES("PGR1").AcumuladoMensual

                End If

                ' Unlike d_51_ISPT_, only PGR1 is tested and used here; PSGR does not enter the
                ' base. The test reads the total after any capture override.
                If mCONCEPTOS("PGR1").Total > 0 Then
                    '///  DETERMINA TABLAS A  Utilizar POR EL MES O LA PROYECCION
                    mTablaSemanal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mGravado)
                    mTablaSubSemanal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mGravado)
                    mTabla13Semanal = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mGravado)

                    If mCONCEPTOS("IMP1").Capturado Then

                        ' A captured IMP1 is still divided by the remaining periods below. It is
                        ' therefore read as the amount left for the month, not as this period's
                        ' withholding.
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1

                    Else

                        LimiteInferior = mTablaSemanal.LimiteInferior
                        CuotaFija = mTablaSemanal.CuotaFija
                        Excedente = mTablaSemanal.Excedente / 100

                        ' Tax on the projected month: (amount − lower limit) × rate + fixed fee.
                        ' The tax already withheld this month is then subtracted to leave what
                        ' remains to be withheld.
                        Impuesto = (mGravado - LimiteInferior) * Excedente + CuotaFija
                        mCONCEPTOS("IMP1").Total = Impuesto - mANUALES("IMP1").AcumuladoMensual

                    End If

                    If mCONCEPTOS("CRED").Capturado = True Then

                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1

                    Else

                        ISR = mTabla13Semanal.CuotaFija
                        ' The credit left for the month is the table's fixed amount minus the
                        ' credit already given in earlier periods.
                        mCONCEPTOS("CRED").Total = ISR - mANUALES("CRED").AcumuladoMensual

                    End If

                    ' Evenly splits what remains. A remaining tax of 3,000 over 3 periods
                    ' withholds 1,000 now. The next period recomputes with the new accumulations.
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / mSemanasProyecta
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / mSemanasProyecta
                Else
                    ' With no taxable income in PGR1, tax, credit and SUBS are cleared, so the net
                    ' below is zero.
                    mCONCEPTOS("IMP1").Total = 0
                    mCONCEPTOS("CRED").Total = 0
                    mCONCEPTOS("SUBS").Total = 0
                End If

                ' Same split as the monthly method. A positive net goes to 51, a negative one to
                ' 51A, and zero leaves both as they were.
                mResta = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                If mResta > 0 Then
                    mCONCEPTOS("51").Total = mResta
                    mCONCEPTOS("51A").Total = 0
                ElseIf mResta < 0 Then
                    mCONCEPTOS("51").Total = 0
                    mCONCEPTOS("51A").Total = mResta
                End If

                If mCONCEPTOS("51").Capturado = True Then
                    mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    mCONCEPTOS("51A").Total = 0
                End If
                ' Checked after 51's capture, so when both are captured 51A keeps its Cap1 and 51
                ' is zeroed.
                If mCONCEPTOS("51A").Capturado = True Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                    mCONCEPTOS("51").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)

        Try
            ' All the work happens in CalculaISRNominaIncisoCMixto, which receives the Operacion
            ' string unchanged. This wrapper only adds the error message.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to CalculaISRNominaSegunTabla without the annual collection and only
            ' reports errors.
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Concept 51C is set only from a capture. When nothing is captured its Total keeps
                ' whatever value it already had.
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                ' Exempt and taxable parts are always zeroed, captured or not.
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Same pattern as 51C: a captured Cap1 becomes the total, otherwise the total is
                ' left untouched, and both parts are cleared.
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Taxes concepts 30, 21, 29 and 22 under regulation 86 with an effective rate. A concept's
    ''' taxable amount is prorated to 30 days (÷ 365 × 30) and added to a 30-day salary. The tax
    ''' increase over salary alone, divided by the prorated amount, gives a rate, and that rate is
    ''' applied to the full taxable amount. The four results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '*******************************************
        '**** CALCULO DEL IMPUESTO SOBRE EL SUELDO
        Dim Imp_TODOS As CLS_IMPUESTOS = New CLS_IMPUESTOS
        ' Imp_CP30 serves concept 30. Imp_NP30 is reused for 21, 29 and 22, and each result is
        ' read right after its own calculation call.
        Dim Imp_CP30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Imp_NP30 As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim SueldoGravado As Double
            Dim Gravado_E30 As Double
            Dim Gravado_Preiodo As Double
            Dim Gravado_PeriodoAcum As Double

            Dim ISR_P30 As Double
            Dim ISR_P21 As Double
            Dim ISR_P29 As Double
            Dim ISR_P22 As Double

            Dim ISR_C30 As Double 'IMPUESTO RESULTANTE DEL CONCEPTO 30
            Dim ISR_C21 As Double 'IMPUESTO RESULTANTE DEL CONCEPTO 21
            Dim ISR_C29 As Double 'IMPUESTO RESULTANTE DEL CONCEPTO 29
            Dim ISR_C22 As Double 'IMPUESTO RESULTANTE DEL CONCEPTO 22

            Dim D_P30 As Double
            Dim AC_P30 As Double
            Dim IMP_TRAB As Double
            Dim D_P21 As Double
            Dim D_P22 As Double

            Dim Tasa_P30 As Double 'TASA DE IMPUESTO CORRESPONDIENTE AL 30
            Dim Tasa_P21 As Double 'TASA DE IMPUESTO CORRESPONDIENTE AL 21
            Dim Tasa_P29 As Double 'TASA DE IMPUESTO CORRESPONDIENTE AL 29
            Dim Tasa_P22 As Double 'TASA DE IMPUESTO CORRESPONDIENTE AL 22

            Dim _Dias As Integer

            _Dias = 30

            ' The salary baseline always uses 30 days, whatever the real month length. Its tax in
            ' Imp_TODOS is the reference that every concept's increase is measured against.
            SueldoGravado = mTRABAJADOR.SueldoDiario * _Dias
            Imp_TODOS.CalculoReglamento113SinSubsEmp_(SueldoGravado)

            ' A concept contributes only when its Reglamento is 86. Otherwise its tax is 0.
            If mC("30").Reglamento = 86 Then

                ' A captured 51B stands in for concept 30's tax. The final capture check still
                ' makes 51B's total equal Cap1.
                If mC("51B").Capturado = True Then
                    ISR_C30 = mC("51B").Cap1
                Else
                    '###################################################
                    '****** CALCULO DE IMPUESTO CON EL CONCEPTO 30
                    Gravado_PeriodoAcum = mC("30").Total - mC("EX30").Total
                    ' Example: daily salary 500 gives 15,000. Concept 30 at 36,500 with no
                    ' exemption prorates to 3,000. If the tax on 18,000 exceeds the tax on 15,000
                    ' by 900, the rate is 0.30 and concept 30's tax is 36,500 × 0.30 = 10,950.
                    Gravado_Preiodo = Gravado_PeriodoAcum / 365 * _Dias
                    ISR_P30 = SueldoGravado + Gravado_Preiodo
                    Imp_CP30.CalculoReglamento113SinSubsEmp_(ISR_P30)

                    IMP_TRAB = Imp_CP30.ISPT - Imp_TODOS.ISPT

                    ' A zero prorated amount would divide by zero, so a concept with no taxable
                    ' amount simply adds no tax.
                    If Not (Gravado_Preiodo = 0) Then
                        Tasa_P30 = IMP_TRAB / Gravado_Preiodo
                        ISR_C30 = Gravado_PeriodoAcum * Tasa_P30
                    Else
                        ISR_C30 = 0
                    End If


                    'VALIDA SI SE PRESENTA APOYO DE GRATIFICACIONES SEGUN CALCULO O SEPORTE DE LA APLICACION
                    If (mC("890Z").Capturado Or mC("590Z").Capturado) And (mC("890Z").Cap1 <> 0 Or mC("590Z").Cap1 <> 0) Then
                        ' A non-zero captured 890Z or 590Z drops concept 30's calculated tax to
                        ' zero. The two flags are combined with Or, so either one suffices.
                        ISR_C30 = 0 ' SE VA A NORMALIZAR CALCULO PARA PODER HACERLO EN EL PERIODO DE ENERO
                    End If
                    '###################################################
                End If
            Else
                ISR_C30 = 0
            End If


            If mC("21").Reglamento = 86 Then
                '###################################################
                '****** CALCULO DE IMPUESTO CON EL CONCEPTO 21
                Gravado_PeriodoAcum = mC("21").Total - mC("EX21").Total
                ' Concept 21 follows the same steps as 30, with EX21 as its exempt part.
                Gravado_Preiodo = Gravado_PeriodoAcum / 365 * _Dias
                ISR_P21 = SueldoGravado + Gravado_Preiodo
                Imp_NP30.CalculoReglamento113SinSubsEmp_(ISR_P21)

                IMP_TRAB = Imp_NP30.ISPT - Imp_TODOS.ISPT

                If Not (Gravado_Preiodo = 0) Then
                    Tasa_P21 = IMP_TRAB / Gravado_Preiodo
                    ISR_C21 = Gravado_PeriodoAcum * Tasa_P21
                Else
                    ISR_C21 = 0
                End If
                '###################################################
            Else
                ISR_C21 = 0
            End If

            If mC("29").Reglamento = 86 Then
                '###################################################
                '****** CALCULO DE IMPUESTO CON EL CONCEPTO 29
                Gravado_PeriodoAcum = mC("29").Total
                ' Concept 29 is taxed on its full total; no exempt part is subtracted.
                Gravado_Preiodo = Gravado_PeriodoAcum / 365 * _Dias
                ISR_P29 = SueldoGravado + Gravado_Preiodo
                Imp_NP30.CalculoReglamento113SinSubsEmp_(ISR_P29)

                IMP_TRAB = Imp_NP30.ISPT - Imp_TODOS.ISPT

                If Not (Gravado_Preiodo = 0) Then
                    Tasa_P29 = IMP_TRAB / Gravado_Preiodo
                    ISR_C29 = Gravado_PeriodoAcum * Tasa_P29
                Else
                    ISR_C29 = 0
                End If
                '###################################################
            Else
                ISR_C29 = 0
            End If

            If mC("22").Reglamento = 86 Then
                '###################################################
                '****** CALCULO DE IMPUESTO CON EL CONCEPTO 22
                Gravado_Preiodo = mC("22").Total
                ' For concept 22 the two variable roles are swapped. Gravado_Preiodo holds the
                ' full total and Gravado_PeriodoAcum the 30-day share, and the result matches the
                ' other concepts.
                Gravado_PeriodoAcum = Gravado_Preiodo / 365 * _Dias
                ISR_P22 = SueldoGravado + Gravado_PeriodoAcum
                Imp_NP30.CalculoReglamento113SinSubsEmp_(ISR_P22)

                IMP_TRAB = Imp_NP30.ISPT - Imp_TODOS.ISPT

                If Not (Gravado_PeriodoAcum = 0) Then
                    Tasa_P22 = IMP_TRAB / Gravado_PeriodoAcum
                    ISR_C22 = Gravado_Preiodo * Tasa_P22
                Else
                    ISR_C22 = 0
                End If
                '###################################################
            Else
                ISR_C22 = 0
            End If

            If mC("51B").Capturado = True Then
                mC("51B").Total = mC("51B").Cap1
            Else
                ' The four taxes are summed, and a negative sum is floored at zero.
                mC("51B").Total = ISR_C30 + ISR_C21 + ISR_C29 + ISR_C22
                If mC("51B").Total < 0 Then
                    mC("51B").Total = 0
                End If
            End If

            ' In a period flagged IsEspecial but not IsEspecial2, the ordinary tax concepts are
            ' cleared. If this runs after the ISR methods, only 51B carries tax in that period.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mC("51A").Total = 0
                mC("51").Total = 0

                mC("IMP1").Total = 0
                mC("CRED").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Moves a captured 51D amount into other concepts. A negative Cap1 becomes a positive 890Z;
    ''' for example, −1,200 gives 890Z = 1,200. A positive Cap1 goes to 590Z unchanged. 51D's
    ''' captures, total, exempt part and flag are then cleared. A later d_51D_ISR_AJUSTE_ANUAL_ call
    ''' therefore finds nothing captured, and a captured zero is simply cleared.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim _C As CLS_CONCEPTO = mCONCEPTOS("51D")

            If _C.Capturado Then
                If _C.Cap1 <> 0 Then
                    If _C.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = _C.Cap1 * -1
                    ElseIf _C.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = _C.Cap1
                    End If
                End If

                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0

                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the IMSS contribution in concept 52 from the integrated daily salary. Day counts
    ''' come from the current period's day concepts, and the rates come from the latest dated row of
    ''' dbPORCIMSS. Five parts are summed: a share above three times the reference wage, two shares
    ''' of the full salary, and two capped shares. The last two are also written to 52A.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim r52 As CLS_CONCEPTO
        Dim mTrab As CLS_TRABAJADORc
        Dim mColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mColConceptosAnterior As CLS_COLLECTION_CONCEPTOS


        Dim mDiasBase As Double
        Dim mUMA As Double
        Dim Sueldo As Double
        Dim Dias As Integer
        Dim DiasCalculoIMSS As Integer
        Dim Prov As Double
        Dim EspecieProm As Double
        Dim BAS As Double
        'tasas patronales
        Dim ENFEMED As Double
        Dim RISTRAB As Double
        Dim IVM As Double
        Dim CESVEJ As Double
        '******
        Dim REC1 As Double
        Dim REC150 As Double
        Dim INF_IVM As Double
        Dim SBC As Double 'sueldo base de cotizacion para imss segun la Ley       
        Dim CUOTAF As Double
        Dim FixedCIV As Double
        Dim PACPTA As Double
        Dim FACRTA As Double
        Dim finvivm As Integer
        Dim fenfemedr As Integer
        Dim fenfemedp As Integer
        Dim fenfemedc As Integer
        Dim fcesvej As Double
        Dim NumDiasMes As Integer = 30
        Dim DiasPagar As Integer
        Dim ante As Integer
        Dim DiasVacac As Integer
        Dim DiasTrabaj As Integer
        Dim sumDiasOjo As Integer = 0
        Dim difDias As Integer

        Try
            mColConceptos = mCONCEPTOS
            mTrab = mTRABAJADOR
            mColConceptosAnterior = mANUALES

            ' The reference wage is the daily UMA when concept 52's AplicaUma is "SI", otherwise
            ' the minimum wage. It is used for every threshold and cap below.
            mUMA = IIf(mColConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SBC = mUMA


            ' SUMA quincenal  ANTERIOR
            mDiasBase = IIf(mColConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'se realiza el cambio para obtener los dias con base a los dias del mes
            Dim DiasCotizacion As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The previous periods' absences net of incapacity and DIASM/DIAST days. The next
            ' check reduces this by 7 only when sumDiasOjo reaches 7 and otherwise resets it to 0.
            ante = mColConceptosAnterior("DAUS").AcumuladoMensual
            ante -= (mColConceptosAnterior("DINCAP").AcumuladoMensual + _
                                       mColConceptosAnterior("DIASM").AcumuladoMensual + _
                                       mColConceptosAnterior("DIAST").AcumuladoMensual)

            If sumDiasOjo >= 7 Then
                ante -= 7
            Else
                ante = 0
            End If

            'Configuracion de los dias pagados considerando ausencias y dias  trabajados
            Dim DiasPagados As Integer = mColConceptos("DAUS").Total
            ' The current absence count net of the same day types. DiasPagados is an Integer, so
            ' fractional totals are rounded on assignment.
            DiasPagados -= (mColConceptos("DINCAP").Total + mColConceptos("DIASM").Total + mColConceptos("DIAST").Total)
            Dim SumDIASTotal As Integer = ante + DiasPagados
            SumDIASTotal = IIf(SumDIASTotal < 0, 0, SumDIASTotal)

            ' Worked days for the period are the DVIG, DPEND, DVAC and SEPD totals. The confidence
            ' day may add one more below.
            DiasTrabaj = mColConceptos("DVIG").Total + mColConceptos("DPEND").Total + mColConceptos("DVAC").Total + mColConceptos("SEPD").Total

            'cuando se cambia de mes pueden existir los dias treintaoun, lo que significa que los dias VIGENTES deben enviarse a 31, para obtener los dias cotizados sean COMPLETOS es por ello que se ANTICIPA si aplica el pago de confianza.

            'es mes completo de 31 dias y es quincena fin de mes, por lo tanto sumamos el concepto de confianza si aplica
            Dim es31diasMes As Integer = 0
            ' One extra day is added only when the month has 31 days, the period category starts
            ' with Q or M, the period closes the month, the worker's CategoriaFactor is "C" and
            ' PagoConfianza is on. For example, 15 + 15 days then become 31.
            If DiasCotizacion = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True _
            And mTrab.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                es31diasMes = 1 'SE AGREGA UN DIA DE CONFIANZA PARA LLEVAR A DIAS COMPLETOS
            End If

            r52 = mCONCEPTOS("52")

            'SON DIAS  TRABAJADOS SE SUMA  EL CONCEPTO DE CONFIANZA
            DiasTrabaj = DiasTrabaj + es31diasMes


            '****************** CONFIGURACION DIAS
            Dim DiasCalculoIMSSVigentes As Integer = DiasTrabaj - (mColConceptos("DINCAP").Total + _
                                                    mColConceptos("DIASM").Total + _
                                                    mColConceptos("DIAST").Total)


            Dim DiasCalculoIMSSSeptimo As Integer = DiasTrabaj - (mColConceptos("DINCAP").Total + _
                                                       mColConceptos("DIASM").Total + _
                                                       mColConceptos("DIAST").Total)

            Dim DiasCalculoIMSSSeptimoAntC As Integer = DiasTrabaj - (mColConceptos("DINCAP").Total + _
                                                    mColConceptos("DIASM").Total + _
                                                    mColConceptos("DIAST").Total)

            ' The first three counts are identical: worked days less DINCAP, DIASM and DIAST. The
            ' last two also subtract DiasPagados. Example: 15 worked days, DINCAP 1 and DAUS 2
            ' give DiasPagados 1, so the first three are 14 and the last two 13.
            Dim DiasCalculoIMSSSeptimoAntS As Integer = DiasTrabaj - DiasPagados - (mColConceptos("DINCAP").Total + _
                                                    mColConceptos("DIASM").Total + _
                                                    mColConceptos("DIAST").Total)

            Dim DiasCalculoIMSSExcesoSal As Integer = DiasTrabaj - DiasPagados - (mColConceptos("DINCAP").Total + _
                                                    mColConceptos("DIASM").Total + _
                                                    mColConceptos("DIAST").Total)

            '****************** VALIDACIONES PARA DIAS NEGATIVOS *************

            DiasCalculoIMSSVigentes = IIf(DiasCalculoIMSSVigentes < 0, 0, DiasCalculoIMSSVigentes)
            ' Each day count is floored at zero, so a larger absence total makes that part of the
            ' contribution zero rather than negative.
            DiasCalculoIMSSSeptimo = IIf(DiasCalculoIMSSSeptimo < 0, 0, DiasCalculoIMSSSeptimo)
            DiasCalculoIMSSSeptimoAntC = IIf(DiasCalculoIMSSSeptimoAntC < 0, 0, DiasCalculoIMSSSeptimoAntC)
            DiasCalculoIMSSSeptimoAntS = IIf(DiasCalculoIMSSSeptimoAntS < 0, 0, DiasCalculoIMSSSeptimoAntS)
            DiasCalculoIMSSExcesoSal = IIf(DiasCalculoIMSSExcesoSal < 0, 0, DiasCalculoIMSSExcesoSal)

            ' A captured 52 takes Cap1, and 52A is left untouched on this branch and the next.
            If r52.Capturado = True Then
                r52.Total = r52.Cap1
            ElseIf mTrab.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                mColConceptos("52").Total = 0

            Else

                Dim danteBim As Double = 0
                Dim promAguinaldo As Double = 0
                danteBim = (mColConceptos("DVAC").Total * mColConceptos("21").Total + mColConceptos("30").Total) / 365
                promAguinaldo = (mColConceptos("10").Total + mColConceptos("19").Total + mColConceptos("18").Total + mColConceptos("17").Total + mColConceptos("45").Total) / DiasTrabaj

                Dim SUELDOORIGINAL As Double = mTrab.SueldoIntegrado

                ' The rate row used is the latest one with FECHA no later than the period's end.
                ' When no row matches, every rate stays 0, and so does the contribution.
                Dim mValoresIMS = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                Dim PRow As DataRow
                If (mValoresIMS.Length > 0) Then
                    PRow = mValoresIMS(0)
                    ' Each rate is read from the column named here, and a null becomes 0. finvivm
                    ' and fenfemedp are Integers, so fractional multiples from the table are
                    ' rounded.
                    ENFEMED = IIf(Not IsDBNull(PRow("cpt")), PRow("cpt"), 0)
                    RISTRAB = IIf(Not IsDBNull(PRow("pdt")), PRow("pdt"), 0)
                    IVM = IIf(Not IsDBNull(PRow("crpt")), PRow("crpt"), 0)
                    CESVEJ = IIf(Not IsDBNull(PRow("ivt")), PRow("ivt"), 0)
                    fcesvej = IIf(Not IsDBNull(PRow("cvt")), PRow("cvt"), 0)
                    finvivm = IIf(Not IsDBNull(PRow("cvst")), PRow("cvst"), 0)
                    fenfemedp = IIf(Not IsDBNull(PRow("ivst")), PRow("ivst"), 0)
                End If
                ' Only the part of the integrated salary above three reference wages is charged.
                ' Salary 800 and reference 100 give an excess of 500, which at a rate of 0.4 is 2
                ' per day, or 28 over 14 days. Below the threshold the result is floored at zero.
                REC1 = ((SUELDOORIGINAL - (mUMA * 3)) * (ENFEMED / 100)) * DiasCalculoIMSSVigentes
                If REC1 < 0 Then REC1 = 0

                ' Charged on the full integrated salary, with no threshold.
                REC150 = (SUELDOORIGINAL * (RISTRAB / 100)) * DiasCalculoIMSSSeptimo

                INF_IVM = (SUELDOORIGINAL * (IVM / 100)) * DiasCalculoIMSSSeptimoAntC

                'EL PROPORCIONAL SE PAGA SIEMPRE
                If (mTrab.SueldoIntegrado >= fenfemedp * mUMA) Then
                    ' The salary is capped at fenfemedp reference wages. With 25 and 100 the cap
                    ' is 2,500, so a salary of 3,000 is charged on 2,500. These days also exclude
                    ' paid absences.
                    CUOTAF = mUMA * fenfemedp * (CESVEJ / 100) * DiasCalculoIMSSSeptimoAntS
                Else
                    CUOTAF = mTrab.SueldoIntegrado * (CESVEJ / 100) * DiasCalculoIMSSSeptimoAntS
                End If

                'Fixed CIV
                If (mTrab.SueldoIntegrado >= finvivm * mUMA) Then
                    ' Same capping with finvivm as the multiple and fcesvej as the rate, over the
                    ' same reduced day count.
                    FixedCIV = mUMA * finvivm * (fcesvej / 100) * DiasCalculoIMSSExcesoSal
                Else
                    FixedCIV = mTrab.SueldoIntegrado * (fcesvej / 100) * DiasCalculoIMSSExcesoSal
                End If


                If REC1 < 0 Then REC1 = 0
                ' Concept 52 is the sum of all five parts. 52A repeats only the two capped parts.
                mColConceptos("52").Total = REC1 + REC150 + INF_IVM + CUOTAF + FixedCIV


                'se agrega el concepto temporalmente  
                mColConceptos("52A").Total = CUOTAF + FixedCIV

            End If

        Catch ex As Exception
            ' Errors here are reported without the worker's key, unlike the ISR methods.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Concept 53A follows the capture-only pattern: a captured Cap1 becomes the total, otherwise
    ''' the total is left as it was, and the exempt and taxable parts are always cleared.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

End Class
