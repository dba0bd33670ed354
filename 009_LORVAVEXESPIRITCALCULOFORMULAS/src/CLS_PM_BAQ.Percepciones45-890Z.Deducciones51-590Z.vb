' Computes payroll concepts for one worker and period: a voucher amount with its exempt cap, a
' social-provision amount, several captured-only adjustments, the period's withholding with its
' credit, a projected variant of it, the Reglamento 86 withholding on settlement concepts, and the
' redirection of a captured annual adjustment. Every method reads and writes entries of the shared
' concept collection by code (Total, Exento, Gravado, Cap1, Capturado), while mANUALES supplies
' what the month has already accumulated. Results pass between methods only through that
' collection: p_45 adds to PSGR, which d_51_ISPT_ reads; d_53 copies concept 45; and
' d_51x_REGLAMENTO_86_ clears the regular withholding concepts in special periods. The caller's
' order therefore decides what each method sees. Errors are caught and shown in a message box, and
' no method returns a value.
#Region "Option"
Option Strict Off
Option Explicit On
#End Region

#Region "Imports"
Imports System.Windows.Forms
#End Region

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

#Region "Conceptos"
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
 
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Sets concept 45's Total and its exempt part (45.Exento and 49.Total), then adds the
        ' taxable rest to PSGR. The amount is either the captured Cap1 or a rate from gPARAMS02
        ' chosen by the worker's category, capped by a prorated limit. Its exempt part is then
        ' capped by a monthly limit, reduced by what EX49 has already accumulated this month.
        Try
            Dim mDIAS_NECESARIOS As Double
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Day count used to prorate the per-month rates (Cc or Sc) below; it sums
                        ' the period's paid-day concepts.
                        mDIAS_NECESARIOS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                        ' Subtracting the difference removes DAUS and adds DIASO back; 15 days
                        ' with DAUS 2 and DIASO 1 gives 15 - (2 - 1) = 14.
                        mDIAS_NECESARIOS -= .Item("DAUS").Total - .Item("DIASO").Total

                        ' A worker who joined inside the period is counted from the join date to
                        ' the period end, inclusive, and this replaces the sum above. Joining on
                        ' the 10th of a period that ends on the 15th gives 5 + 1 = 6 days.
                        If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                            mDIAS_NECESARIOS = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        End If

                        Dim mTOPE, mMONTO, mTOPE_EX, mMONTO_EX, mMONTO_D, mMONTO_T, mDIAS As Double

                        ' Calendar days (28 to 31) of the month in which the period starts; this
                        ' is the divisor for both the limit and the per-month rates.
                        mDIAS = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                        ' Daily base for the prorated limit: the UMA when the concept's AplicaUma
                        ' is the text "SI", otherwise the minimum salary. The same variable is
                        ' reused later to hold the exempt amount.
                        mMONTO_EX = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Daily base for the exempt limit, chosen by the separate Exento_UMA flag.
                        mMONTO_T = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Monthly limit of 30.4 daily bases, scaled to the days paid in this
                        ' period. With a base of 100, a 30-day month and 15 paid days: 3040 / 30 *
                        ' 15 = 1520.
                        mTOPE = mMONTO_EX * 30.4
                        mTOPE = mTOPE / mDIAS * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total + .Item("DVAA").Total + .Item("SEPVA").Total)

                        ' The exempt limit is 30 daily bases for the whole month, less what EX49
                        ' has already accumulated, so earlier periods of the month use it up.
                        mTOPE_EX = mMONTO_T * 30
                        mTOPE_EX -= mANUALES.Item("EX49").AcumuladoMensual

                        ' Floored at zero, so an exhausted monthly limit cannot produce a negative
                        ' exempt amount.
                        mTOPE_EX = IIf(mTOPE_EX <= 0, 0, mTOPE_EX)

                        mMONTO = 0
                        ' Units for the per-unit rates: concepts 01 and 02 added together.
                        Dim UnidadTrabajo As Double = .Item("01").Total + .Item("02").Total

                        ' A captured amount is used as entered and is not cut to mTOPE; only its
                        ' exempt part is capped.
                        If .Item("45").Capturado Then


                            mMONTO = .Item("45").Cap1
                            If mMONTO > mTOPE_EX Then
                                mMONTO_EX = mTOPE_EX
                            Else
                                mMONTO_EX = mMONTO
                            End If

                        Else
                            ' Category "C" (after trimming) uses the Cp/Cc rates, and every other
                            ' category uses Sp/Sc. A result comes only when one rate of the pair
                            ' is positive and the other is zero. A per-unit rate multiplies the
                            ' units, while a per-month rate is prorated by mDIAS_NECESARIOS over
                            ' the month's days. Otherwise no branch matches and mMONTO stays 0.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                                '//// GLOBAL
                                If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                                    mMONTO = UnidadTrabajo * gPARAMS02.ValesDespensaCp
                                   
                                ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                                    ' Example: a monthly rate of 600, a 30-day month and 14 days
                                    ' give 600 / 30 * 14 = 280.
                                    mMONTO = (gPARAMS02.ValesDespensaCc / mDIAS) * mDIAS_NECESARIOS
                                End If
                            Else

                                If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                                    mMONTO = UnidadTrabajo * gPARAMS02.ValesDespensaSp
                                ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                                    mMONTO = (gPARAMS02.ValesDespensaSc / mDIAS) * mDIAS_NECESARIOS
                                End If
                            End If

                            ' The computed amount never exceeds the prorated limit; 2000 against a
                            ' limit of 1520 becomes 1520.
                            If mMONTO > mTOPE Then
                                mMONTO = mTOPE
                            End If

                            ' The exempt part is the amount up to the remaining monthly exempt
                            ' limit. With 1520 paid and 900 of limit left, 900 is exempt and 620
                            ' is taxable.
                            If mMONTO > mTOPE_EX Then
                                mMONTO_EX = mTOPE_EX
                            Else
                                mMONTO_EX = mMONTO
                            End If

                        End If

                        ' With a zero or negative amount nothing is written, so concepts 45, 49
                        ' and PSGR keep whatever values they already had.
                        If mMONTO > 0 Then

                            .Item("45").Total = mMONTO
                            .Item("49").Total = mMONTO_EX
                            .Item("45").Exento = mMONTO_EX

                            ' Adds to PSGR instead of replacing it. d_51_ISPT_ reads PSGR as part
                            ' of its taxable base, so this must run before it for the taxable part
                            ' to be included.
                            .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' The exception is not rethrown, so the caller carries on with whatever was written
            ' before the failure; the worker's key identifies the record.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets concept 45P. A captured Cap1 is taken as fully taxable. Otherwise the amount is half
    ''' the monthly salary less concept 01, with the exempt part capped at a fixed multiple of the
    ''' daily UMA.
    ''' </summary>
    Public Function p_45P_Prevision_Social(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mMONTO_EX As Double
                    mMONTO_EX = IIf(mCONCEPTOS("45P").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mTOPE_EX As Double
                    ' Cap on the exempt part: UMA_Diario * 30 * 15, that is 450 daily UMA values,
                    ' whatever AplicaUma says.
                    mTOPE_EX = gPARAMS02.UMA_Diario * 30 * 15

                    ' The captured path sets Exento to 0 and Gravado to the whole Total.
                    If .Item("45P").Capturado = True Then
                        .Item("45P").Total = .Item("45P").Cap1
                        .Item("45P").Exento = 0
                        .Item("45P").Gravado = .Item("45P").Total
                    Else
                        Dim UnidadTrabajo As Double = .Item("01").Total
                        ' Both concept 01 and the monthly salary must be positive; otherwise 45P
                        ' is left unchanged.
                        If UnidadTrabajo > 0 And mTRABAJADOR.SueldoMensual > 0 Then
                            ' Example: a monthly salary of 20000 and concept 01 of 8000 give 10000
                            ' - 8000 = 2000. If concept 01 exceeds half the salary, the result is
                            ' negative and, being below the cap, is copied as is into Exento.
                            .Item("45P").Total = ((mTRABAJADOR.SueldoMensual / 2) - .Item("01").Total)

                            If .Item("45P").Total > mTOPE_EX Then
                                .Item("45P").Exento = mTOPE_EX
                            Else
                                .Item("45P").Exento = .Item("45P").Total
                            End If

                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45P_Prevision_Social (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 46 is never exempt. Its Total, whether captured or as left by earlier steps, becomes
    ''' fully taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("46").Capturado = True Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
   
    ''' <summary>
    ''' Concept 890Z only takes a captured amount. Otherwise its Total is left as it is, including a
    ''' value placed there by d_51D_AjusteAnualIspt.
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
    ''' Same rule as 890Z, applied to concept 590Z.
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
    ''' Concept 50 follows the same rule as 46: a captured Cap1 replaces the Total, Exento is zero
    ''' and Gravado equals Total.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Capturado = True Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53 mirrors concept 45. A captured 53 also overwrites 45.Total, but not 45.Exento, 49
    ''' or PSGR, which keep what p_45 set. Without a capture, 53 copies 45.Total, so p_45 must run
    ''' first for the copy to be current.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's tax (IMP1), the credit (CRED) and the net result, which is split into
    ''' 51 (to withhold) or 51A (net credit, stored negative). Outside month end, the period's
    ''' income is projected to gPARAMS02.DiasProyecta days, taxed on the tables, and the result is
    ''' scaled back to the days so far. At month end, the whole month's income is taxed and what the
    ''' month already recorded is subtracted. Captured PGR1, IMP1, CRED, 51 and 51A each override
    ''' their own step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mLimiteInferior, mCuotaFija, mExcedente As Double
                    Dim mImpuesto_S As Double
                    Dim mCredito_S As Double
                    Dim mImpuesto_D As Double
                    Dim mDiasxPeriodo As Double = gPARAMS02.DiasProyecta 'dias ISR en el periodo segun parametros

                    ' Days in this period: the paid-day concepts plus DIASC, less DAUS.
                    Dim dias_necesarios_T As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("DVAA").Total + .Item("SEPVA").Total - .Item("DAUS").Total
                    Dim dias_necesarios_A As Double = 0
                    Dim dias_proyecta As Double = 0

                    ' The same days, as already accumulated in the month by earlier periods.
                    dias_necesarios_A = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("DVAA").AcumuladoMensual + mANUALES.Item("SEPVA").AcumuladoMensual
                    dias_necesarios_A -= mANUALES.Item("DAUS").AcumuladoMensual

                    ' Days of the month so far, current plus earlier. This is the divisor of the
                    ' projection and the multiplier when the result is scaled back.
                    dias_proyecta = dias_necesarios_T + dias_necesarios_A

                    ' This test reads PGR1.Total before a captured Cap1 replaces it below, so a
                    ' captured PGR1 is ignored whenever that Total is not positive.
                    If .Item("PGR1").Total > 0 Then

                        Dim pagNfiscal As Double

                        If mPERIODO.IsMesFin = True Then
                            ' At month end the base is the month's whole taxable income: PGR1 and
                            ' PSGR as accumulated, plus this period's.
                            pagNfiscal = mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total
                        Else
                            ' Otherwise, this period's PGR1 and PSGR are divided by the month's
                            ' days so far and multiplied by the parameter's days. 5000 over 15
                            ' days with DiasProyecta 30.4 gives 5000 / 15 * 30.4 = 10133.33.
                            pagNfiscal = (.Item("PGR1").Total + .Item("PSGR").Total) / dias_proyecta * mDiasxPeriodo
                        End If

                        ' A captured PGR1 is used as the base directly, with no projection or
                        ' accumulation.
                        If .Item("PGR1").Capturado = True Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            pagNfiscal = .Item("PGR1").Total
                        End If

                        Dim mTABLA As CLS_TABLAS_IMPUESTOS
                        Dim mTABLA_S As CLS_TABLAS_IMPUESTOS
                        Dim mTABLA_C As CLS_TABLAS_IMPUESTOS
                        ' Each lookup returns the table row for the base. The 113 row gives the
                        ' tax, and the 115 row's CuotaFija gives the credit.
                        mTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pagNfiscal)
                        mTABLA_S = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pagNfiscal)
                        mTABLA_C = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pagNfiscal)
                        mLimiteInferior = mTABLA.LimiteInferior
                        mCuotaFija = mTABLA.CuotaFija
                        ' Excedente is stored as a percentage. Tax = (base - LimiteInferior) *
                        ' rate + CuotaFija, so a base of 10000, a limit of 8000, 20 % and a fixed
                        ' 500 give 2000 * 0.2 + 500 = 900.
                        mExcedente = (mTABLA.Excedente / 100)

                        '// Impuesto
                        mImpuesto_S = (pagNfiscal - mLimiteInferior) * mExcedente + mCuotaFija

                        '/// ajuste si mes normal en fin de mes
                        If mPERIODO.IsMesFin Then
                            ' At month end, the tax on the whole month less what IMP1 already took
                            ' this month leaves this period's share. It goes negative when earlier
                            ' periods withheld more.
                            mImpuesto_S -= mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            ' Otherwise, the projected tax is scaled back to the days so far: 900
                            ' / 30.4 * 15 = 444.08.
                            mImpuesto_S = mImpuesto_S / mDiasxPeriodo * dias_proyecta
                        End If

                        ' A captured IMP1 overrides the computed tax, and SUBS is cleared in every
                        ' case here.
                        .Item("IMP1").Total = mImpuesto_S
                        If .Item("IMP1").Capturado = True Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        End If

                        .Item("SUBS").Total = 0

                        '// Credito
                        mCredito_S = mTABLA_C.CuotaFija
                        If mPERIODO.IsMesFin Then
                            ' At month end, as with the tax, the credit already granted this month
                            ' is removed from the month's credit.
                            mCredito_S -= mANUALES.Item("CRED").AcumuladoMensual

                        Else
                            ' Same scaling as the tax: a table credit of 400 with 30.4 projected
                            ' days and 15 real days gives 400 / 30.4 * 15 = 197.37.
                            mCredito_S = mCredito_S / mDiasxPeriodo * dias_proyecta
                        End If

                        ' A captured CRED overrides this value just below.
                        .Item("CRED").Total = mCredito_S

                        '/// ajustes
                        If .Item("CRED").Capturado = True Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        End If

                    Else
                        ' Without positive taxable income, the tax, SUBS and the credit are all
                        ' zero.
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If

                    ' Net = tax less credit. A positive result goes to 51, and a negative one goes
                    ' to 51A as a negative number; 444.08 - 197.37 = 246.71 goes to 51. An exact
                    ' zero writes neither, so 51 and 51A keep their earlier values.
                    mImpuesto_D = .Item("IMP1").Total - .Item("CRED").Total

                    If mImpuesto_D > 0 Then
                        .Item("51").Total = mImpuesto_D
                        .Item("51A").Total = 0
                    ElseIf mImpuesto_D < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mImpuesto_D
                    End If

                    ' Month-end step, run only when perceptions (PERC) are positive; it changes
                    ' results only when IMP1 came out negative.
                    If mPERIODO.IsMesFin = True And .Item("PERC").Total > 0 Then

                        ' Calendar days of the month, used as the divisor when the credit is
                        ' prorated.
                        Dim mDiasMesNormal = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                        Dim mIngresosIMSS As Double = 0

                        ' Day count for prorating: the paid-day concepts less DAUS and the
                        ' absolute value of DINCAP, for this period plus the accumulated month.
                        mIngresosIMSS += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        mIngresosIMSS -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                        mIngresosIMSS += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        mIngresosIMSS -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                        ' With Aplica_Dev_ISR, the negative tax is returned through concept 800 as
                        ' a positive amount and nothing is withheld. 51A becomes the credit
                        ' prorated to that day count: CRED 400, a 30-day month and 15 days give
                        ' -(400 / 30 * 15) = -200.
                        If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then

                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = .Item("CRED").Total / mDiasMesNormal * mIngresosIMSS * -1

                            '/ Finiquito y liquidaciones 
                            '// validar cuando los dias normales del mes son mayores a los dias posibles a pagar
                            If .Item("PERC").Total <= 0 Then

                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0


                            End If

                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                            ' Without Aplica_Dev_ISR, a negative month-end tax is discarded: tax,
                            ' credit, 51 and 51A all end at zero.
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0

                        End If


                    End If
                    ' Captured 51 or 51A come last and override every computed result. Each clears
                    ' the other, so if both are captured, 51A wins because it is checked second.
                    If .Item("51").Capturado = True Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If
                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51A").Cap1
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '////////////////////////////////////////////////////////////////////////////////
    '///////// PARA USO APARTE , SE EMPLEA EN CALCULO DE PTU ///////////////////////
    '////////////////////////////////////////////////////////////////////////////////
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projects the month's tax over the periods left in the month and keeps one period's
        ' share. The month's income is this period's PGR1 times the remaining periods, plus the
        ' PGR1 already accumulated. The month's tax and credit, less what the month has already
        ' recorded, are divided evenly among the remaining periods.
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mLimiteInferior, mCuotaFija, mExcedente As Double
                    Dim mImpuesto_S As Double
                    Dim mCredito_S As Double
                    Dim mImpuesto_D As Double

                    Dim mTABLA As CLS_TABLAS_IMPUESTOS
                    Dim mTABLA_C As CLS_TABLAS_IMPUESTOS

                    ' Remaining periods, including this one: with 4 periods in the month and this
                    ' being the 2nd, 4 - 2 + 1 = 3. Values of zero or less are raised to 1, so the
                    ' later divisions have a positive divisor.
                    Dim Proyecta = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If Proyecta <= 0 Then
                        Proyecta = 1
                    End If


                    Dim pagNfiscal As Double


                    ' A captured PGR1 is taken as the month's base as is. Unlike in d_51_ISPT_, it
                    ' is applied before the positive test below.
                    If .Item("PGR1").Capturado = True Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        pagNfiscal = .Item("PGR1").Total
                    Else
                        ' Example: PGR1 of 3000 over 3 remaining periods, plus 2500 accumulated,
                        ' gives 3000 * 3 + 2500 = 11500.
                        pagNfiscal = (.Item("PGR1").Total * Proyecta) + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    If .Item("PGR1").Total > 0 Then

                        mTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pagNfiscal)
                        Dim mTABLA_S As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pagNfiscal)
                        mTABLA_C = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pagNfiscal)

                        '// ISR
                        If .Item("IMP1").Capturado = True Then
                            ' A captured IMP1 is treated as a whole-month amount: like the
                            ' computed one, it is divided by Proyecta below.
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            mLimiteInferior = mTABLA.LimiteInferior
                            mCuotaFija = mTABLA.CuotaFija
                            mExcedente = (mTABLA.Excedente / 100)
                            mImpuesto_S = (pagNfiscal - mLimiteInferior) * mExcedente + mCuotaFija

                            ' The month's tax less the IMP1 already accumulated gives what remains
                            ' for this period and the following ones.
                            .Item("IMP1").Total = mImpuesto_S - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        '// Credito
                        If .Item("CRED").Capturado = True Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            mCredito_S = mTABLA_C.CuotaFija
                            ' The credit, likewise, is the table's CuotaFija less the CRED already
                            ' accumulated; a captured CRED is divided the same way.
                            .Item("CRED").Total = mCredito_S - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' Each remaining period carries an equal share: 1200 left over 3 periods
                        ' gives 400 now.
                        .Item("IMP1").Total = .Item("IMP1").Total / Proyecta
                        .Item("CRED").Total = .Item("CRED").Total / Proyecta
                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If


                    ' Same split as in d_51_ISPT_: a positive net goes to 51, a negative one to
                    ' 51A, and zero leaves both as they were. Captures of 51 and 51A then
                    ' override, with 51A checked last.
                    mImpuesto_D = .Item("IMP1").Total - .Item("CRED").Total

                    If mImpuesto_D > 0 Then
                        .Item("51").Total = mImpuesto_D
                        .Item("51A").Total = 0
                    ElseIf mImpuesto_D < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mImpuesto_D
                    End If

                    If .Item("51").Capturado = True Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If
                    If .Item("51A").Capturado = True Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '/////////////////////////////////////////////
    ' NO UTILIZADA// POR EL MOMENLTO 
    '////////////////////////////////////////////

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        ' Delegates the whole calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto and passes
        ' Operacion through. Any exception it raises is shown here instead of propagating.
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaSegunTabla without the accumulated concepts;
    ''' exceptions are shown, not rethrown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 51C takes only a captured amount, and its Exento and Gravado are always left at
    ''' zero.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado = True Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule for 51D. After d_51D_AjusteAnualIspt has cleared the capture, this leaves 51D at
    ''' zero.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado = True Then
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
    ''' Computes concept 51B, the tax on settlement amounts under Reglamento 86. The monthly salary
    ''' (daily salary * 30) is taxed, then taxed again with a monthly share of the settlement amount
    ''' added. The difference divided by that share is an effective rate, which is applied to the
    ''' full amount. Concepts 30, 21 and 29 are each treated this way when their Reglamento is 86,
    ''' and the three results are added.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Tax objects for the plain monthly base, for concept 30, and for concepts 21 and 29,
        ' which share the third object.
        Dim mCteFiniquito As New CLS_IMPUESTOS
        Dim mCteFiniquitoM As New CLS_IMPUESTOS
        Dim mCteFiniquitoX As New CLS_IMPUESTOS

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim BaseDiaria As Double
            Dim Dias As Int32
            Dim BaseMensual As Double
            Dim MontoFinquitoMensual As Double
            Dim BaseMensual_REG86 As Double
            Dim IS_DIF As Double
            Dim Excedente As Double
            Dim ImpuestoExcedente As Double

            Dim ISR_TER, ISR_PRIMA, ISR_COMPENSACION As Double


            'FINIQUITO 
            'Base mensual SUELDO reglamento
            Dias = 30
            BaseDiaria = mTRABAJADOR.SueldoDiario
            BaseMensual = BaseDiaria * Dias
            ' Tax on the plain monthly salary; each comparison below subtracts this reference.
            mCteFiniquito.CalculoReglamento113SinSubsEmp_(BaseMensual)


            If CONCEPTOS.Item("30").Reglamento = 86 Then

                ' A captured 51B skips the computation for concept 30, and it also overrides the
                ' sum at the end.
                If CONCEPTOS.Item("51B").Capturado = True Then
                    ISR_TER = CONCEPTOS.Item("51B").Cap1
                Else

                    ' Only the taxable part is used: Total less the exempt EX30.
                    MontoFinquitoMensual = CONCEPTOS.Item("30").Total - CONCEPTOS.Item("EX30").Total
                    ' Monthly share of the amount: 36500 / 365 * 30 = 3000.
                    Excedente = MontoFinquitoMensual / 365 * Dias
                    BaseMensual_REG86 = BaseDiaria * Dias + Excedente
                    mCteFiniquitoM.CalculoReglamento113SinSubsEmp_(BaseMensual_REG86)
                    ' If taxing 15000 + 3000 costs 600 more than taxing 15000 alone, the rate is
                    ' 600 / 3000 = 0.2, and the whole 36500 bears 7300.
                    IS_DIF = mCteFiniquitoM.ISPT - mCteFiniquito.ISPT
                    ' A zero share skips the division and yields no tax for the concept.
                    If Excedente <> 0 Then
                        ImpuestoExcedente = IS_DIF / Excedente
                        ISR_TER = MontoFinquitoMensual * ImpuestoExcedente
                    Else
                        ISR_TER = 0


                    End If
                    '// Se valido con captura 0 no puede pasar
                    If (CONCEPTOS.Item("890Z").Capturado Or CONCEPTOS.Item("590Z").Capturado) And (CONCEPTOS.Item("890Z").Cap1 <> 0 Or CONCEPTOS.Item("590Z").Cap1 <> 0) Then
                        ' The concept-30 tax is dropped when either 890Z or 590Z is flagged as
                        ' captured and either has a non-zero Cap1. Amounts written there by
                        ' d_51D_AjusteAnualIspt set only Total, so they do not meet this test.
                        ISR_TER = 0
                    End If


                End If

            Else
                ISR_TER = 0
            End If

            'PRIMA DOMINICAL 
            If CONCEPTOS.Item("21").Reglamento = 86 Then

                ' Same computation for concept 21, using its taxable part after EX21.
                MontoFinquitoMensual = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("EX21").Total
                Excedente = MontoFinquitoMensual / 365 * Dias
                BaseMensual_REG86 = BaseDiaria * Dias + Excedente
                mCteFiniquitoX.CalculoReglamento113SinSubsEmp_(BaseMensual_REG86)
                IS_DIF = mCteFiniquitoX.ISPT - mCteFiniquito.ISPT
                If Excedente <> 0 Then
                    ImpuestoExcedente = IS_DIF / Excedente
                    ISR_PRIMA = MontoFinquitoMensual * ImpuestoExcedente
                Else
                    ISR_PRIMA = 0
                End If
            Else
                ISR_PRIMA = 0
            End If

            'compensacion 
            If CONCEPTOS.Item("29").Reglamento = 86 Then

                ' Concept 29 uses its whole Total, with no exempt part subtracted.
                MontoFinquitoMensual = CONCEPTOS.Item("29").Total

                Excedente = MontoFinquitoMensual / 365 * Dias
                BaseMensual_REG86 = BaseDiaria * Dias + Excedente
                mCteFiniquitoX.CalculoReglamento113SinSubsEmp_(BaseMensual_REG86)
                IS_DIF = mCteFiniquitoX.ISPT - mCteFiniquito.ISPT
                If Excedente <> 0 Then
                    ImpuestoExcedente = IS_DIF / Excedente
                    ISR_COMPENSACION = MontoFinquitoMensual * ImpuestoExcedente
                Else
                    ISR_COMPENSACION = 0
                End If
            Else
                ISR_COMPENSACION = 0
            End If

            'TERMINAMOS 
            If CONCEPTOS.Item("51B").Capturado = True Then
                CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap1
            Else
                ' The three results are added, and a negative sum is floored at zero.
                CONCEPTOS.Item("51B").Total = ISR_TER + ISR_PRIMA + ISR_COMPENSACION
                If CONCEPTOS.Item("51B").Total < 0 Then
                    CONCEPTOS.Item("51B").Total = 0
                End If
            End If


            ' In a period that is IsEspecial but not IsEspecial2, the regular withholding results
            ' are cleared, leaving 51B as the only withholding. This takes effect only if
            ' d_51_ISPT_ has already run.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then

                'agrego 4 datos
                CONCEPTOS.Item("51A").Total = 0
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("IMP1").Total = 0
                CONCEPTOS.Item("CRED").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual adjustment out of 51D. A negative Cap1 becomes its absolute value in
    ''' 890Z, a positive one goes to 590Z (-350 gives 890Z = 350), and zero moves nothing. Any
    ''' capture, including zero, is then erased and 51D zeroed, so a second run does nothing and
    ''' d_51D_ISR_AJUSTE_ANUAL_ sees no capture. The value replaces whatever Total 890Z or 590Z
    ''' held.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim ConImpAju As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If ConImpAju.Capturado = True Then
                If ConImpAju.Cap1 <> 0 Then
                    If ConImpAju.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = ConImpAju.Cap1 * -1
                    ElseIf ConImpAju.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = ConImpAju.Cap1
                    End If
                End If
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
#End Region


End Class
