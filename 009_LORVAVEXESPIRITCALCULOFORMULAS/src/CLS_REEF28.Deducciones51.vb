' Computes the period's payroll tax concepts for one worker by reading and writing entries of a
' concept collection keyed by short codes. The main methods take the period's gross base (PGR1),
' optionally project it to a full period, and look up a bracket row for the tax (IMP1) and another
' for the credit (CRED). The difference goes to 51 when positive or 51A when negative. Other
' methods compute the tax share of extra income (51B, 51C) or move a captured annual adjustment
' into 890Z or 590Z. Captured values (Cap1, then Cap2, then Cap3) override computed totals, so
' results depend on which capture fields are set.
Imports MINETRA
Imports Espirit_INVERT

Partial Public Class CLS_REEF28
    Implements I_FORMULARIO

#Region "IMPUESTOS"
    ''' <summary>
    ''' Results are written into the Total of concepts in mCONCEPTOS; mANUALES supplies
    ''' month-to-date accumulations. Any exception is caught and shown in a message box with the
    ''' worker's key, leaving the concepts partly updated.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mLimiteInferior As Double, mCuotaFija As Double, mExcedente As Double,
                mImp1 As Double, mCred As Double, mISPT As Double, mISRNET As Double

            ' Number of days a period is projected to; it is used both to scale the base up and to
            ' scale the tax back down.
            Dim ISR_DiasProyecta As Double = gPARAMS02.DiasProyecta

            '/*/*/* CALCULO ISR
            Dim DIAS_LABORADOS As Double = mC("DVIG").Total + mC("DPEND").Total + mC("DVAC").Total + mC("DIASC").Total + mC("SEPD").Total
            ' Days already paid earlier in the same month, taken from the accumulations; vacation
            ' and the other day codes count like worked days.
            Dim DIAS_LABORADOS_ANT As Double = mA("DVIG").AcumuladoMensual + mA("DPEND").AcumuladoMensual + mA("DVAC").AcumuladoMensual
            ' Example: 15 days paid earlier plus 15 days now gives 30 days in the month so far.
            Dim DIAS_ENTRE_MES As Double = DIAS_LABORADOS + DIAS_LABORADOS_ANT
            Dim mPGR1 As Double
            '---------------- COMPARACION SOLO 1 VEZ
            If mC("PGR1").Total > 0 Then
                '/*/*/*/*/* PERCEPCION BRUTA QUINCENAL/MENSUAL
                If mP.IsMesFin Then
                    ' At month end the real monthly base is used: accumulated plus current PGR1
                    ' and PSGR, with no projection.
                    mPGR1 = IIf(DIAS_LABORADOS > 0, mA("PGR1").AcumuladoMensual + mC("PGR1").Total + mA("PSGR").AcumuladoMensual + mC("PSGR").Total, 0)
                Else
                    ' Before month end the month-to-date base is turned into a daily rate and
                    ' projected. Example: 10000 earned over 30 days with a projection of 30 gives
                    ' 10000; 5000 over 15 days gives 10000 as well.
                    mPGR1 = IIf(DIAS_LABORADOS > 0, ((mA("PGR1").AcumuladoMensual + mC("PGR1").Total + mA("PSGR").AcumuladoMensual + mC("PSGR").Total) / DIAS_ENTRE_MES) * ISR_DiasProyecta, 0)
                End If
                ' A captured PGR1 replaces both the concept total and the base, and that value is
                ' used as it stands, without projection; the first nonzero of Cap1, Cap2, Cap3
                ' wins.
                If mC("PGR1").Cap1 <> 0 Then
                    mC("PGR1").Total = mC("PGR1").Cap1 : mPGR1 = mC("PGR1").Total
                    '---------------------------------------------------------------------------PERCEPCION BRUTA QUINCENAL/MENSUAL/*/*/*/*/*
                    '/*/*/*/*/* CALCULO DIARIO O PROYECTADO
                ElseIf mC("PGR1").Cap2 <> 0 Then
                    mC("PGR1").Total = mC("PGR1").Cap2 : mPGR1 = mC("PGR1").Total
                    '---------------------------------------------------------------------------CALCULO DIARIO O PROYECTADO/*/*/*/*/*
                ElseIf mC("PGR1").Cap3 <> 0 Then
                    mC("PGR1").Total = mC("PGR1").Cap3 : mPGR1 = mC("PGR1").Total
                End If


                ' Bracket rows are looked up by the base; row 113 gives the tax, row 115 gives the
                ' credit.
                Dim mTI_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1)
                Dim mTI_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1)
                Dim mTI_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1)

                mLimiteInferior = mTI_113.LimiteInferior
                mCuotaFija = mTI_113.CuotaFija
                mExcedente = mTI_113.Excedente / 100
                ' Tax is fixed fee plus the percentage on the amount above the lower limit.
                ' Example: base 10000, limit 8000, 20 percent, fee 500 gives 2000 * 0.20 + 500 =
                ' 900.
                mImp1 = ((mPGR1 - mLimiteInferior) * mExcedente) + mCuotaFija

                If mP.IsMesFin Then
                    mImp1 -= mA("IMP1").AcumuladoMensual
                Else
                    ' Before month end the projected tax is scaled back to the days paid so far,
                    ' then the tax already withheld this month is subtracted. Example: 900 / 30 *
                    ' 15 = 450, minus 0 withheld gives 450.
                    mImp1 = (mImp1 / ISR_DiasProyecta * DIAS_ENTRE_MES)
                    mImp1 -= mA("IMP1").AcumuladoMensual
                End If
                mC("IMP1").Total = mImp1
                ' Unlike CRED below, captures on IMP1 apply only when the concept is flagged as
                ' captured.
                If mC("IMP1").Capturado Then
                    If mC("IMP1").Cap1 <> 0 Then
                        mC("IMP1").Total = mC("IMP1").Cap1
                    ElseIf mC("IMP1").Cap2 <> 0 Then
                        mC("IMP1").Total = mC("IMP1").Cap2
                    ElseIf mC("IMP1").Cap3 <> 0 Then
                        mC("IMP1").Total = mC("IMP1").Cap3
                    End If
                End If

                ' SUBS is always zero in this method, so the net amount reduces to IMP1 minus
                ' CRED.
                mC("SUBS").Total = 0

                mCred = mTI_115.CuotaFija
                If mP.IsMesFin Then
                    mCred -= mA("CRED").AcumuladoMensual
                Else
                    ' The credit is prorated and net of earlier credit the same way as the tax.
                    mCred = mCred / ISR_DiasProyecta * DIAS_ENTRE_MES
                    mCred -= mA("CRED").AcumuladoMensual
                End If
                mC("CRED").Total = mCred
                '-----------------------------------------------------------------------UBICAR CREDITO AL EMPLEO
                '/*/*/*/*/* CREDITO CAPTURADO
                If mC("CRED").Cap1 <> 0 Then
                    mC("CRED").Total = mC("CRED").Cap1
                ElseIf mC("CRED").Cap2 <> 0 Then
                    mC("CRED").Total = mC("CRED").Cap2
                ElseIf mC("CRED").Cap3 <> 0 Then
                    mC("CRED").Total = mC("CRED").Cap3
                End If
                '-----------------------------------------------------------------------CREDITO CAPTURADO/*/*/*/*/*
            Else
                ' A zero or negative base clears tax, subsidy and credit, so the net amount below
                ' comes out zero.
                mC("IMP1").Total = 0
                mC("SUBS").Total = 0
                mC("CRED").Total = 0
            End If '---------------- comparacion se hara solo 1 vez
            ' Net amount: tax minus subsidy and credit. Example: IMP1 450, CRED 200 gives 250 into
            ' 51.
            mISPT = (mC("IMP1").Total - (mC("SUBS").Total + mC("CRED").Total))

            '/*/*/*/*/* UBICAR IMPUESTO FAVOR-CONTRA
            If mISPT > 0 Then
                ' A positive net goes to 51 and a negative one to 51A; a net of exactly zero
                ' leaves both with whatever they held. The next statement then clears both 51 and
                ' 51A before month end when IMP1 is negative and CRED is zero.
                mC("51").Total = mISPT : mC("51A").Total = 0
            ElseIf mISPT < 0 Then
                mC("51").Total = 0 : mC("51A").Total = mISPT
            End If
            '----------------------------------------------------------------------------------------UBICA IMPUESTO FAVOR-CONTRA/*/*/*/*/*

            '/*/*/*/*/* SI ES QUINCENAS O 1 VEZ: FA 1, D 0
            If Not mP.IsMesFin And mC("IMP1").Total < 0 And mC("CRED").Total = 0 Then mC("51").Total = 0 : mC("51A").Total = 0
            '----------------------------------------------------------------------------------------SI ES QUINCENAS O 1 VEZ/*/*/*/*/*

            '/*/*/*/*/* SI ES MENSUAL: FA D, NO CREDITO
            If mP.IsMesFin And mC("51A").Total < 0 Then
                ' At month end a negative 51A is rescaled by the month's DVIG days over the
                ' projection days. Example: -300 / 30 * (15 + 15) = -300; with only 10 days in
                ' total it becomes -100.
                mC("51A").Total = (mC("51A").Total / ISR_DiasProyecta * (mA("DVIG").AcumuladoMensual + DIAS_LABORADOS))
                If mC("51A").Total <> 0 Then mC("51").Total = 0
            End If
            '----------------------------------------------------------------------------------------SI ES MENSUAL: FA D, NO CREDITO/*/*/*/*/*

            '/*/*/*/*/* SUBSIDIO SIN CREDITO
            If mP.IsMesFin And mC("PERC").Total > 0 Then
                ' Days in the calendar month of the period's start date; the credit below is
                ' prorated over it.
                Dim mUltimoDiaMes As Integer = Date.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))

                Dim mSD As Double = 0
                '/*/*/*/*/* SD (DIAS_LABORADOS)
                mSD += mC("DVIG").Total + mC("SEPD").Total + mC("DPEND").Total + mC("DVAC").Total
                ' Current days paid, less absences and incapacity days; incapacity is subtracted
                ' as a positive count whatever its sign. Example: 15 days, 2 absent, DINCAP -1
                ' gives 12.
                mSD -= (mC("DAUS").Total + IIf(mC("DINCAP").Total < 0, (mC("DINCAP").Total * -1), mC("DINCAP").Total))
                '---------------------------------------------------------------------------SD (DIAS_LABORADOS)/*/*/*/*/*
                '/*/*/*/*/* DIAS_LABORADOS_ANT
                mSD += mA("DVIG").AcumuladoMensual + mA("SEPD").AcumuladoMensual + mA("DPEND").AcumuladoMensual + mA("DVAC").AcumuladoMensual
                ' Month-to-date days are adjusted the same way, so mSD covers the whole month.
                mSD -= (mA("DAUS").AcumuladoMensual + IIf(mA("DINCAP").AcumuladoMensual < 0, (mA("DINCAP").AcumuladoMensual * -1), mA("DINCAP").AcumuladoMensual))
                '---------------------------------------------------------------------------DIAS_LABORADOS_ANT/*/*/*/*/*

                If mT.Aplica_Dev_ISR And mC("IMP1").Total < 0 Then
                    ' When the worker has a refund enabled and the tax is negative, the refund
                    ' goes to 800 as a positive amount.
                    mC("800").Total = (mC("IMP1").Total * -1)
                    mC("51").Total = 0
                    ' 51A becomes the negative credit prorated over the days counted. Example:
                    ' CRED 400 in a 30-day month with mSD 28 gives -373.33.
                    mC("51A").Total = ((mC("CRED").Total / mUltimoDiaMes * mSD) * -1)
                    If mC("PERC").Total <= 0 Then
                        mC("IMP1").Total = 0
                        mC("CRED").Total = 0
                        mC("800").Total = 0
                    End If
                Else
                    ' Without the refund option, a negative tax clears tax, credit and both result
                    ' concepts.
                    If Not mT.Aplica_Dev_ISR And mC("IMP1").Total < 0 Then
                        mC("IMP1").Total = 0
                        mC("CRED").Total = 0
                        mC("51").Total = 0
                        mC("51A").Total = 0
                    End If
                End If
            End If
            '----------------------------------------------------------------------------------------SUBSIDIO SIN CREDITO/*/*/*/*/*

            '/*/*/*/*/* IMPUESTO 51 CAPTURADO
            If mC("51").Capturado = True Then
                ' A captured 51 forces 51A to zero before the captured amount is applied.
                mC("51A").Total = 0

                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3
                End If
            End If

            '/*/*/*/*/* IMPUESTO 51A CAPTURADO
            If mC("51A").Capturado = True Then
                ' Processed after 51, so when both are captured 51A wins and 51 ends as zero.
                mC("51").Total = 0

                If mC("51A").Cap1 <> 0 Then
                    mC("51A").Total = mC("51A").Cap1
                ElseIf mC("51A").Cap2 <> 0 Then
                    mC("51A").Total = mC("51A").Cap2
                ElseIf mC("51A").Cap3 <> 0 Then
                    mC("51A").Total = mC("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The worker key in the message identifies which worker failed during a batch run.
            MessageBox.Show("d_51_ISR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    '**************************************************************************************************************
    '****************************************************************************************************************
    Public Overridable Function d_51_ISPT_Proyecta(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mLimiteInferior As Double, mCuotaFija As Double, mExcedente As Double,
                mImp1 As Double, mCred As Double, mISPT As Double, mISRNET As Double

            '/*/*/*/*/* CALCULO ISR Y PTU
            '/*/*/*/*/* OBTIENE CUOTA FIJA, LIMITE INFERIOR Y DIFERENCIA
            Dim mSecuencias As Integer = mP.SecuenciasMes - mP.SecuenciaActual + 1
            ' Remaining periods in the month, counting the current one. Example: 2 periods per
            ' month, current period 1 gives 2; the value never drops below 1, which keeps the
            ' later divisions valid.
            If mSecuencias <= 0 Then
                mSecuencias = 1
            End If
            '---------------- COMPARACION SOLO 1 VEZ
            Dim mPGR1 As Double
            ' A captured base uses Cap1 only, and is treated as the full monthly base.
            If mC("PGR1").Capturado Then
                mC("PGR1").Total = mC("PGR1").Cap1
                mPGR1 = mC("PGR1").Total
            Else
                ' Otherwise the current base is repeated over the remaining periods and added to
                ' what was already earned. Example: 5000 * 2 + 0 gives 10000.
                mPGR1 = (mC("PGR1").Total * mSecuencias) + mA("PGR1").AcumuladoMensual
            End If
            ' The check uses the concept total, which is Cap1 when captured.
            If mC("PGR1").Total > 0 Then
                Dim mTI_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1)
                Dim mTI_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1)
                Dim mTI_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1)
                '/*/*/*/*/* CALCULO DE IMPUESTO QUINCENAL/MENSUAL
                If mC("IMP1").Capturado Then
                    mC("IMP1").Total = mC("IMP1").Cap1
                Else
                    mLimiteInferior = mTI_113.LimiteInferior
                    mCuotaFija = mTI_113.CuotaFija
                    mExcedente = mTI_113.Excedente / 100
                    mImp1 = ((mPGR1 - mLimiteInferior) * mExcedente) + mCuotaFija
                    ' Monthly tax minus tax already withheld this month; a captured IMP1 takes
                    ' Cap1 instead.
                    mC("IMP1").Total = mImp1 - mA("IMP1").AcumuladoMensual
                End If
                '------------------------------------------------------------------------------------CALCULO DE IMPUESTO QUINCENAL/MENSUAL/*/*/*/*/*
                '/*/*/*/*/* CALCULO DE CREDITO QUINCENAL/MENSUAL 
                If mC("CRED").Capturado Then
                    mC("CRED").Total = mC("CRED").Cap1
                Else
                    mCred = mTI_115.CuotaFija
                    ' Credit is handled the same way: monthly amount minus credit already given.
                    mC("CRED").Total = mCred - mA("CRED").AcumuladoMensual
                End If
                '------------------------------------------------------------------------------------CALCULO DE CREDITO QUINCENAL/MENSUAL/*/*/*/*/*

                '/*/*/*/*/* CALCULO DIARIO O PROYECTADO
                mC("IMP1").Total = mC("IMP1").Total / mSecuencias
                ' Both the remaining tax and the remaining credit, captured or computed, are
                ' spread evenly over the remaining periods. Example: (900 - 300) / 2 gives 300
                ' this period.
                mC("CRED").Total = mC("CRED").Total / mSecuencias
                '---------------------------------------------------------------------------CALCULO DIARIO O PROYECTADO/*/*/*/*/*
            Else
                mC("IMP1").Total = 0
                mC("CRED").Total = 0
                mC("SUBS").Total = 0
            End If '-----------------------------------------------------------------------------------------------COMPARACION SOLO 1 VEZ
            ' SUBS is not used in this net amount, unlike the other methods.
            mISPT = (mC("IMP1").Total - mC("CRED").Total)

            '/*/*/*/*/* UBICAR IMPUESTO FAVOR-CONTRA
            If mISPT > 0 Then
                ' A net of exactly zero leaves 51 and 51A unchanged.
                mC("51").Total = mISPT : mC("51A").Total = 0
            ElseIf mISPT < 0 Then
                mC("51").Total = 0 : mC("51A").Total = mISPT
            End If
            '----------------------------------------------------------------------------------------UBICA IMPUESTO FAVOR-CONTRA/*/*/*/*/*

            '/*/*/*/*/* IMPUESTO 51 CAPTURADO
            If mC("51").Capturado Then
                ' The first nonzero capture wins; 51A is cleared afterwards either way.
                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3
                End If
                mC("51A").Total = 0
            End If

            '/*/*/*/*/* IMPUESTO 51A CAPTURADO
            If mC("51A").Capturado Then
                ' Runs after the 51 capture, so a captured 51A clears any 51 set above.
                If mC("51A").Cap1 <> 0 Then
                    mC("51A").Total = mC("51A").Cap1
                ElseIf mC("51A").Cap2 <> 0 Then
                    mC("51A").Total = mC("51A").Cap2
                ElseIf mC("51A").Cap3 <> 0 Then
                    mC("51A").Total = mC("51A").Cap3
                End If
                mC("51").Total = 0
            End If
        Catch ex As Exception
            ' Errors are shown with the worker key and the remaining steps are skipped.
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    '****************************************************************************************************************
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' All the work is done by CalculaISRNominaIncisoCMixto, which receives the same inputs
            ' plus the operation string.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
    End Function
    '****************************************************************************************************************
    Public Overridable Function d_51_ISPT_SA_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mLimiteInferior As Double, mCuotaFija As Double, mExcedente As Double,
                mLimiteInferiorSub As Double, mCuotaFijaSub As Double, mExcedenteSub As Double,
                mImp1 As Double, mCred As Double, mISPT As Double, mISRNET As Double, mSubs As Double, mSubsN As Double

            Dim Secuencia_DiasProyecta As Double = gPARAMS02.DiasProyecta
            ' The projection days used in every calculation below are the constant assigned here.
            Secuencia_DiasProyecta = 30.4166

            '----------------------------------------------------------------------------------------------
            '/*/*/*/*/* CALCULO ISR
            Dim mPGR1 As Double
            ' Days paid in this period; a projected base and prorated tax, subsidy and credit all
            ' depend on this count.
            Dim Dias_Laborados As Double = mC("DVIG").Total + mC("DVAC").Total + mC("DPEND").Total
            '---------------- COMPARACION SOLO 1 VEZ
            mPGR1 = If(Dias_Laborados > 0, (mC("PGR1").Total / Dias_Laborados) * Secuencia_DiasProyecta, 0)
            '/*/*/*/*/* PERCEPCION BRUTA QUINCENAL/MENSUAL
            '---------------------------------------------------------------------------PERCEPCION BRUTA QUINCENAL/MENSUAL/*/*/*/*/*
            '/*/*/*/*/* CALCULO DIARIO O PROYECTADO
            If mC("PGR1").Cap1 <> 0 Then
                ' A captured base replaces the total and is projected the same way as a computed
                ' one. Example: 6000 over 15 days gives 6000 / 15 * 30.4166 = 12166.64.
                mC("PGR1").Total = mC("PGR1").Cap1 : mPGR1 = (mC("PGR1").Total / Dias_Laborados) * Secuencia_DiasProyecta
                '---------------------------------------------------------------------------CALCULO DIARIO O PROYECTADO/*/*/*/*/*
            ElseIf mC("PGR1").Cap2 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap2 : mPGR1 = (mC("PGR1").Total / Dias_Laborados) * Secuencia_DiasProyecta
                '/*/*/*/*/* CALCULO DIARIO O PROYECTADO
            ElseIf mC("PGR1").Cap3 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap3 : mPGR1 = (mC("PGR1").Total / Dias_Laborados) * Secuencia_DiasProyecta
            End If
            '---------------------------------------------------------------------------CALCULO DIARIO O PROYECTADO/*/*/*/*/*

            Dim mTI_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1)
            Dim mTI_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1)
            Dim mTI_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1)

            mLimiteInferior = mTI_113.LimiteInferior
            mCuotaFija = mTI_113.CuotaFija
            mExcedente = mTI_113.Excedente / 100
            ' Tax for the projected base: fixed fee plus the percentage above the lower limit of
            ' row 113.
            mImp1 = ((mPGR1 - mLimiteInferior) * mExcedente) + mCuotaFija

            ' The projected tax is scaled back to the days paid. Example: 1000 / 30.4166 * 15
            ' gives about 493.15.
            mC("IMP1").Total = ((mImp1 / Secuencia_DiasProyecta) * Dias_Laborados)
            '---------------------------------------------------------------------------UBICACION DE IMPUESTO/*/*/*/*/*
            '/*/*/*/*/* IMPUESTO CAPTURADO
            If mC("IMP1").Capturado Then
                If mC("IMP1").Cap1 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap1
                ElseIf mC("IMP1").Cap2 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap2
                ElseIf mC("IMP1").Cap3 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap3
                End If
            End If
            '/*/*/*/*/* CALCULO DE SUBSIDIO CORRESPONDIENTE A LA QUINCENA
            mLimiteInferiorSub = mTI_114.LimiteInferior
            ' Row 114, looked up by the same projected base, drives the subsidy.
            mCuotaFijaSub = mTI_114.CuotaFija
            mExcedenteSub = mTI_114.Excedente / 100
            ' The subsidy amount is scaled by the FactorSubcidio parameter before proration.
            mSubs = ((((mPGR1 - mLimiteInferiorSub) * mExcedente * mExcedenteSub) + mCuotaFijaSub) * gPARAMS02.FactorSubcidio)
            ' The granted subsidy is prorated to the days paid, like the tax.
            mC("SUBS").Total = (mSubs / Secuencia_DiasProyecta) * Dias_Laborados
            ' SUBN holds the part of the unscaled amount not granted, also prorated to the days
            ' paid.
            mC("SUBN").Total = ((((mPGR1 - mLimiteInferiorSub) * mExcedente * mExcedenteSub) + mCuotaFijaSub) - mSubs) / Secuencia_DiasProyecta * Dias_Laborados
            '----------------------------------------------------------------------------------------------

            mCred = mTI_115.CuotaFija
            ' Credit from row 115 is prorated to the days paid; captures then override it without
            ' checking Capturado. In the net step that follows, a net of exactly zero takes the
            ' Else branch, so 51 and 51A are both set to zero.
            mC("CRED").Total = (mCred / Secuencia_DiasProyecta) * Dias_Laborados
            '-----------------------------------------------------------------------UBICAR CREDITO AL EMPLEO
            '/*/*/*/*/* CREDITO CAPTURADO
            If mC("CRED").Cap1 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap1
            ElseIf mC("CRED").Cap2 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap2
            ElseIf mC("CRED").Cap3 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap3
            End If
            '-----------------------------------------------------------------------CREDITO CAPTURADO/*/*/*/*/*
            mISPT = (mC("IMP1").Total - (mC("SUBS").Total + mC("CRED").Total))

            '/*/*/*/*/* UBICAR IMPUESTO FAVOR-CONTRA
            If mISPT > 0 Then : mC("51").Total = mISPT : mC("51A").Total = 0
            Else : mC("51").Total = 0 : mC("51A").Total = mISPT
            End If
            '----------------------------------------------------------------------------------------UBICA IMPUESTO FAVOR-CONTRA/*/*/*/*/*


            '/*/*/*/*/* IMPUESTO 51 CAPTURADO
            If mC("51").Capturado Then
                ' A captured 51 replaces the computed amount but, unlike the other methods, does
                ' not clear 51A.
                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3
                End If
            End If

            '/*/*/*/*/* IMPUESTO 51A CAPTURADO
            If mC("51A").Cap1 <> 0 Then
                ' Captures on 51A apply without checking Capturado and leave 51 as it is.
                mC("51A").Total = mC("51A").Cap1
            ElseIf mC("51A").Cap2 <> 0 Then
                mC("51A").Total = mC("51A").Cap2
            ElseIf mC("51A").Cap3 <> 0 Then
                mC("51A").Total = mC("51A").Cap3
            End If

        Catch ex As Exception
            ' The exception message and worker key are shown; no value is returned.
            MessageBox.Show("d_51_ISPT_SA_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    '****************************************************************************************************************
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The amounts are computed by the proportional method: tax on normal pay alone, tax on
        ' normal pay plus the extra income spread over the period, and the resulting rate applied
        ' to the whole extra amount.
        Dim mC As CLS_COLLECTION_CONCEPTOS
        Dim mExento, mIngRegWG, mIngRegWGE, mPercExtra, mPercExtraE,
            mfImp, mfNom, mfProporcion, IMP_Normal, IMP_Extra_Proy, IMP_Extra As Double
        Dim mF21, f21I, f21IPP, mf21Total, m24I, m24IE, m24IPP, m24Total As Double
        Dim mDiasProyecta As Integer
        Dim mISPNom As New CLS_IMPUESTOS
        Dim mISPTot As New CLS_IMPUESTOS
        Dim mISP30 As New CLS_IMPUESTOS
        Try
            mC = mCONCEPTOS
            '------------------------------------------------------------------------------------------------UBICA IMPUESTO PROYECTADO CONSIDERANDO EXENTO
            '/*/*/*/*/* SE OBTIENEN DIAS A PROYECTAR
            mDiasProyecta = CInt(gPARAMS02.DiasProyecta)
            '----------------------------------------------------------------------------------------------------------------PROYECTADO CONSIDERANDO EXENTO

            '/*/*/*/*/* PERCEPCION NORMAL
            mIngRegWG = (mTRABAJADOR.SueldoDiario * mDiasProyecta)
            ' mISPNom holds the tax on normal pay (daily wage times projection days); each source
            ' below compares against it. Example: 300 * 30 gives 9000.
            mISPNom.CalculoReglamento113SinSubsEmp_(mIngRegWG)
            '------------------------------------------------------------------------------------------------------------------PERCEPCION NORMAL/*/*/*/*/*

            '/*/*/*/*/* INGRESOS DE PERCEPCION EXTRA
            'Tercera manera
            If mC("30").Reglamento = 86 And mC("30").Total <> 0 Then
                ' When 51B is captured, its Cap1 replaces this source's computed amount.
                If mC("51B").Capturado Then
                    IMP_Extra_Proy = mC("51B").Cap1
                Else
                    ' Only the taxable part of concept 30 counts (total minus EX30).
                    mPercExtra = mC("30").Total - mC("EX30").Total
                    ' The extra amount is spread as a daily share of a 365-day year over the
                    ' projection days. Example: 3650 / 365 * 30 gives 300.
                    mPercExtraE = ((mPercExtra / 365) * mDiasProyecta)
                    'mIngRegWGE se creo la variable porque la anterior no era convertida a decimal de centecimales, entonces datos aproximados salian
                    mIngRegWGE = mIngRegWG + mPercExtraE
                    mISP30.CalculoReglamento113SinSubsEmp_(mIngRegWGE)
                    ' Extra tax caused by the spread amount. Example: tax on 9300 minus tax on
                    ' 9000, say 60.
                    mfImp = (mISP30.ISPT - mISPNom.ISPT)
                    If mPercExtraE <> 0 Then
                        ' Effective rate on the extra income, applied to the whole taxable extra.
                        ' Example: 60 / 300 = 0.2, times 3650 gives 730; a zero spread gives zero
                        ' and avoids dividing by zero.
                        mfProporcion = (mfImp / mPercExtraE)
                        IMP_Extra_Proy = (mPercExtra * mfProporcion)
                    Else
                        IMP_Extra_Proy = 0
                    End If
                    ' The concept 30 amount is kept only when 890Z or 590Z has a Cap1 or PGR2 is
                    ' nonzero.
                    If mC("890Z").Cap1 = 0 And mC("590Z").Cap1 = 0 And mC("PGR2").Total = 0 Then
                        IMP_Extra_Proy = 0
                    Else
                        ' The condition evaluates as (890Z captured with nonzero Cap1) or (590Z
                        ' Cap1 nonzero); either case drops the amount.
                        If mC("890Z").Capturado And mC("890Z").Cap1 <> 0 Or mC("590Z").Cap1 <> 0 Then
                            IMP_Extra_Proy = 0
                            ' 890Z is reset to uncaptured with a zero total, with Cap3 set to 1.
                            mC("890Z").Cap1 = 0 : mC("890Z").Cap3 = 1 : mC("890Z").Total = 0 : mC("890Z").Capturado = False
                        End If
                    End If
                End If
            Else
                IMP_Extra_Proy = 0
            End If

            'Segunda manera
            If mC("21").Reglamento = 86 And mC("21").Total <> 0 Then
                If mC("51B").Capturado Then
                    mf21Total = mC("51B").Cap1
                Else
                    ' Concept 21 is handled like concept 30: only its taxable part (total minus
                    ' EX21) counts.
                    mF21 = mC("21").Total - mC("EX21").Total
                    f21I = ((mF21 / 365) * mDiasProyecta)
                    f21IPP = mIngRegWG + f21I
                    ' mISPTot is reused for concepts 21 and 24; each call recomputes it from a new
                    ' base.
                    mISPTot.CalculoReglamento113SinSubsEmp_(f21IPP)
                    mfImp = mISPTot.ISPT - mISPNom.ISPT
                    If f21I <> 0 Then
                        mfProporcion = mfImp / f21I
                        mf21Total = mF21 * mfProporcion
                    Else
                        mf21Total = 0
                    End If
                End If
            Else
                mf21Total = 0
            End If

            '/*/*/*/*/* INGRESOS DE COMPENSACION
            If mC("24").Reglamento = 86 And mC("24").Total <> 0 Then
                If mC("51B").Capturado Then
                    m24Total = mC("51B").Cap1
                Else
                    ' Concept 24 uses its full total, with no exempt part subtracted.
                    m24I = mC("24").Total
                    ' Same spread as the other sources: a 365-day share over the projection days,
                    ' added to normal pay.
                    m24IE = (m24I / 365) * mDiasProyecta
                    m24IPP = mIngRegWG + m24IE
                    mISPTot.CalculoReglamento113SinSubsEmp_(m24IPP)
                    mfImp = mISPTot.ISPT - mISPNom.ISPT
                    If m24IE <> 0 Then
                        mfProporcion = mfImp / m24IE
                        m24Total = m24I * mfProporcion
                    Else
                        m24Total = 0
                    End If
                End If
            Else
                m24Total = 0
            End If
            '------------------------------------------------------------------------------------------------INGRESOS DE COMPENSACION/*/*/*/*/*

            mC("51B").Total = IMP_Extra_Proy + mf21Total + m24Total
            ' In periods flagged special but not special2, only 51B stays; the regular tax, credit
            ' and result concepts are cleared.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mC("51A").Total = 0
                mC("51").Total = 0
                mC("IMP1").Total = 0
                mC("CRED").Total = 0
            End If

        Catch ex As Exception
            ' Errors are reported and 51B may keep an earlier value.
            MessageBox.Show("CLS_REEF.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim DiasMes As Integer
            Dim SueldoMes As Double
            Dim PorcImp As Double = 0
            Dim Impuesto_79 As New CLS_IMPUESTOS
            Dim COCO As CLS_CONCEPTO
            Dim Importe_PGR3 As Double

            ' 51C is changed through this reference, so every assignment below lands in the
            ' collection.
            COCO = mCONCEPTOS("51C")

            ' A captured 51C takes the first nonzero of Cap1, Cap2, Cap3, or zero when all are
            ' zero.
            If COCO.Capturado Then
                If COCO.Cap1 <> 0 Then
                    COCO.Total = COCO.Cap1
                ElseIf COCO.Cap2 <> 0 Then
                    COCO.Total = COCO.Cap2
                ElseIf COCO.Cap3 <> 0 Then
                    COCO.Total = COCO.Cap3
                Else
                    COCO.Total = 0
                End If
            Else
                ' Monthly salary is the daily wage times the days in the month of the period's
                ' start date. Example: 300 * 31 gives 9300.
                DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoMes = (mTRABAJADOR.SueldoDiario * DiasMes)
                Impuesto_79.CalculoReglamento113SinSubsEmp_(SueldoMes)
                ' Effective tax rate on the monthly salary. Example: tax 930 on 9300 gives 0.1, so
                ' a PGR3 of 2000 gives 200.
                PorcImp = (Impuesto_79.ISPT / SueldoMes)
                Importe_PGR3 = (mCONCEPTOS("PGR3").Total * PorcImp)

                ' A negative result is moved to 800 as a positive amount and 51C is set to zero.
                If Importe_PGR3 < 0 Then
                    mCONCEPTOS("800").Total = Importe_PGR3 * -1
                    COCO.Total = 0
                Else
                    COCO.Total = Importe_PGR3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function
#End Region

    Public Function d_51D_AjusteAnualIspt(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Reference to 51D; its fields are cleared once its capture has been moved.
            Dim mC51D As CLS_CONCEPTO = mCONCEPTOS("51D")

            '....UBICACION DE CAPTURADO.
            If mC51D.Capturado Then
                If mC51D.Cap1 <> 0 Then
                    ' A negative captured adjustment becomes a positive 890Z; a positive one goes
                    ' to 590Z, and both are flagged as captured. A zero Cap1 moves nothing.
                    If mC51D.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mC51D.Cap1 * -1 : mCONCEPTOS("890Z").Capturado = True
                    ElseIf mC51D.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mC51D.Cap1 : mCONCEPTOS("590Z").Capturado = True
                    End If
                End If

                ' Clearing the capture and the flag means a later call finds 51D uncaptured and
                ' does nothing.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False

            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function

    Public Function d_51B_AJUSTE_ISPT_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            '/*/*/*/*/* CONCEPTOS CAPTURADOS
            If mC("51B").Cap1 <> 0 Then
                ' The first nonzero capture wins; when all are zero the Total keeps its earlier
                ' value.
                mC("51B").Total = mC("51B").Cap1
            ElseIf mC("51B").Cap2 <> 0 Then
                mC("51B").Total = mC("51B").Cap2
            ElseIf mC("51B").Cap3 <> 0 Then
                mC("51B").Total = mC("51B").Cap3
            End If

        Catch ex As Exception

            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)

        End Try
    End Function

    Public Function d_51C_AJUSTE_CREDITO_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mTOTAL As Double
            Dim mS As CLS_SALDOS

            '....SI ESTA CAPTURADO
            If mCONCEPTOS("51C").Capturado Then
                ' When captured only Cap1 is used, and a zero Cap1 yields a zero total.
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balances collection the total is left untouched.
                If Not mSALDOS Is Nothing Then

                    For Each mS In mSALDOS

                        If mS.ClaveConcepto = "51C" Then

                            ' Remaining balance after this period's scheduled discount.
                            mTOTAL = mS.Saldo - mS.Descuento
                            With mCONCEPTOS("51C")
                                ' Adds the scheduled discount when the balance covers it,
                                ' otherwise only what remains. Example: balance 500, discount 200
                                ' adds 200; balance 150, discount 200 adds 150. The total is
                                ' accumulated, so several matching balances add up.
                                .Total += IIf(mTOTAL > 0, mS.Descuento, mS.Saldo)

                            End With

                            ' Remaining balance, never negative; with several matching balances
                            ' the last one stays. Example: 500 - 200 leaves 300.
                            mCONCEPTOS("51C").Saldo = IIf(mTOTAL > 0, mTOTAL, 0)

                        End If

                    Next

                End If
            End If

        Catch ex As Exception

            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)

        End Try
    End Function
End Class
