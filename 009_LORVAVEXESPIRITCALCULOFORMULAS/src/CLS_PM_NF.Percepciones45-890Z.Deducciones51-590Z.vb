' Payroll formulas for benefit, adjustment and tax concepts, each reading and writing entries of
' the concept collection keyed by code, such as "45", "PGR1", "IMP1", "51" and "51A". Most methods
' first honour a captured amount (Capturado with Cap1) and otherwise derive Total, and sometimes
' Exento and Gravado, from other concepts, the worker, the period, the yearly accumulations
' (AcumuladoMensual) and the gPARAMS02 parameters. Methods share state only through those
' collections, so each reads other concepts' Totals as they stand when it runs: p_45_ValesDespensa
' adds its taxable part to PSGR, which d_51_ISPT_ then reads, and p_45P_Prevision_Social and
' d_53_VALES_DESPENSA_ read totals that other formulas set. Every method catches any exception,
' shows it in a message box and returns, leaving whatever it already wrote in place.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PM_NF
        Implements I_FORMULARIO

        ''' <summary>
        ''' Works out concept 45 and its exempt part, written to 49 and to 45's Exento, then adds
        ''' the non-exempt rest to PSGR. A captured Cap1 is used as the amount; otherwise the amount
        ''' comes from a percentage of concepts 01+02 or a prorated fixed sum, chosen by worker
        ''' category and gPARAMS02 settings, and is capped by a day-based limit. In both cases the
        ''' exempt part is the smaller of the amount and a monthly exempt ceiling.
        ''' </summary>
        Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim DiasTrans As Double
                ' Counts the days to pay by adding up the day concepts of this period.
                DiasTrans = oCONCEPTOS("DVIG").Total + _
                            oCONCEPTOS("DVAC").Total + _
                            oCONCEPTOS("SEPD").Total + _
                            oCONCEPTOS("DPEND").Total + _
                            oCONCEPTOS("DVAA").Total + _
                            oCONCEPTOS("SEPVA").Total

                ' Subtracts DAUS and adds DIASO back, since the whole difference DAUS − DIASO is
                ' subtracted; e.g. 15 − (2 − 1) = 14 days.
                DiasTrans -= oCONCEPTOS("DAUS").Total - oCONCEPTOS("DIASO").Total

                ' A worker who started inside the period gets the days from the start date to the
                ' end of the period, inclusive, in place of the sum above: a start on the 16th
                ' with a period ending on the 30th gives 14 + 1 = 15.
                If oTRABAJADOR.FechaIngreso >= oPERIODO.FechaInicial And _
                    oTRABAJADOR.FechaIngreso <= oPERIODO.FechaFinal Then
                    DiasTrans = DateDiff(DateInterval.Day, oTRABAJADOR.FechaIngreso, oPERIODO.FechaFinal) + 1
                End If

                Dim mACUMULADO_ANUAL As Double
                Dim mVALORES_D_NOMINA_ANUAL As Double
                Dim mVALE_DIARIO As Double
                Dim mVALE_POSIBLE As Double
                Dim mVALE_NETO_EXENTO As Double
                Dim mVALOR_CANT_UMA As Double
                Dim mUMA As Double
                Dim mPERCEPCIONES As Double
                Dim _DiasMes As Integer

                ' Days in the calendar month of the period's start date (29 for February of a leap
                ' year); the proration below divides by this.
                _DiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))

                ' mVALOR_CANT_UMA is chosen by the AplicaUma text flag, while mUMA below is chosen
                ' by the separate Exento_UMA flag, so the day-based cap and the exempt ceiling can
                ' use different daily bases.
                mVALOR_CANT_UMA = IIf(oCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If mCONCEPTOS.Item("45").Exento_UMA Then
                    mUMA = gPARAMS02.UMA_Diario
                Else
                    mUMA = gPARAMS02.SalarioMinimoDf
                End If

                ' Day-based cap: base × 30.4, prorated by days in the month and then multiplied by
                ' the paid days; e.g. base 100, a 30-day month, 15 paid days gives 3040 / 30 × 15
                ' ≈ 1520.
                mVALORES_D_NOMINA_ANUAL = mVALOR_CANT_UMA * 30.4

                mVALORES_D_NOMINA_ANUAL = (mVALORES_D_NOMINA_ANUAL / _DiasMes) * (oCONCEPTOS("DNOM").Total + _
                                        oCONCEPTOS("DVAC").Total + _
                                        oCONCEPTOS("SEPD").Total + _
                                        oCONCEPTOS("DPEND").Total + _
                                        oCONCEPTOS("DIASO").Total + _
                                        oCONCEPTOS("DVAA").Total + _
                                        oCONCEPTOS("SEPVA").Total)

                ' Monthly exempt ceiling is 30 daily units, less what EX49 already holds for the
                ' month, floored at 0; e.g. 100 × 30 = 3000 − 1000 already exempt = 2000 still
                ' available.
                mVALE_DIARIO = mUMA * 30

                mVALE_DIARIO -= oANUALES("EX49").AcumuladoMensual
                mVALE_DIARIO = IIf(mVALE_DIARIO <= 0, 0, mVALE_DIARIO)

                mVALE_POSIBLE = 0
                mPERCEPCIONES = oCONCEPTOS("01").Total + oCONCEPTOS("02").Total

                ' A captured Cap1 is taken as the amount without the day-based cap, and only the
                ' exempt split is limited to the ceiling.
                If oCONCEPTOS("45").Capturado Then
                    mVALE_POSIBLE = oCONCEPTOS("45").Cap1
                    If mVALE_POSIBLE > mVALE_DIARIO Then
                        mVALE_NETO_EXENTO = mVALE_DIARIO
                    Else
                        mVALE_NETO_EXENTO = mVALE_POSIBLE
                    End If
                Else
                    ' Category "C" uses the Cp/Cc parameter pair and any other category uses
                    ' Sp/Sc; in each pair exactly one must be positive for an amount to come out,
                    ' so both zero or both positive leave it at 0.
                    If oTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.ValesDespensaCp > 0 And _
                           gPARAMS02.ValesDespensaCc = 0 Then
                            ' Percentage form: e.g. 01+02 = 8000 with a parameter of 0.1 gives
                            ' 800.
                            mVALE_POSIBLE = mPERCEPCIONES * gPARAMS02.ValesDespensaCp
                        Else
                            If gPARAMS02.ValesDespensaCp = 0 And _
                               gPARAMS02.ValesDespensaCc > 0 Then
                                ' Fixed-sum form, prorated by the days to pay from above: e.g.
                                ' 3000 / 30 × 14 = 1400.
                                mVALE_POSIBLE = (gPARAMS02.ValesDespensaCc / _DiasMes) * DiasTrans
                            End If
                        End If
                    Else
                        If gPARAMS02.ValesDespensaSp > 0 And _
                           gPARAMS02.ValesDespensaSc = 0 Then
                            mVALE_POSIBLE = mPERCEPCIONES * gPARAMS02.ValesDespensaSp
                        Else
                            If gPARAMS02.ValesDespensaSp = 0 And _
                               gPARAMS02.ValesDespensaSc > 0 Then
                                mVALE_POSIBLE = (gPARAMS02.ValesDespensaSc / _DiasMes) * DiasTrans
                            End If
                        End If
                    End If

                    ' Only the non-captured amount is cut to the day-based cap.
                    If mVALE_POSIBLE > mVALORES_D_NOMINA_ANUAL Then
                        mVALE_POSIBLE = mVALORES_D_NOMINA_ANUAL
                    End If


                    If mVALE_POSIBLE > mVALE_DIARIO Then
                        mVALE_NETO_EXENTO = mVALE_DIARIO
                    Else
                        mVALE_NETO_EXENTO = mVALE_POSIBLE
                    End If
                End If

                ' With an amount of zero (nothing captured, no parameter match, or a captured 0)
                ' no concept is written, so 45, 49 and PSGR keep their earlier values. Example:
                ' amount 800 with 2000 still exempt gives 45 = 800, 49 = Exento = 800, and PSGR
                ' grows by 0.
                If mVALE_POSIBLE > 0 Then
                    oCONCEPTOS("45").Total = mVALE_POSIBLE
                    oCONCEPTOS("49").Total = mVALE_NETO_EXENTO
                    oCONCEPTOS("45").Exento = mVALE_NETO_EXENTO
                    ' PSGR receives only the taxable part (Total − Exento) and is added to, not
                    ' replaced, so running this twice on the same collection adds the taxable part
                    ' twice.
                    oCONCEPTOS("PSGR").Total += oCONCEPTOS("45").Total - oCONCEPTOS("45").Exento
                End If

            Catch ex As Exception
                ' The message carries the worker's key so the failing employee can be found; the
                ' calculation stops at the failing step.
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets concept 45P either from Cap1 (all taxable) or as half of the monthly salary minus
        ''' what concept 01 already paid, with an exempt part capped at 15 × 30 daily UMA units.
        ''' </summary>
        Public Function p_45P_Prevision_Social(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mVALOR_CANT_UMA As Double
                mVALOR_CANT_UMA = IIf(oCONCEPTOS("45P").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Exempt ceiling, e.g. daily UMA 100 gives 100 × 30 × 15 = 45000.
                Dim TOPE_PREVISION As Double = gPARAMS02.UMA_Diario * 30 * 15

                If oCONCEPTOS("45P").Capturado Then
                    oCONCEPTOS("45P").Total = oCONCEPTOS("45P").Cap1
                    oCONCEPTOS("45P").Exento = 0
                    oCONCEPTOS("45P").Gravado = oCONCEPTOS("45P").Total
                Else
                    ' The computed branch runs only when both 01 and the monthly salary are
                    ' positive; otherwise 45P keeps whatever Total it had.
                    If oCONCEPTOS("01").Total > 0 And oTRABAJADOR.SueldoMensual > 0 Then
                        ' E.g. monthly salary 20000 and 01 = 7000 gives 10000 − 7000 = 3000, so
                        ' Exento is min(3000, ceiling) = 3000.
                        oCONCEPTOS("45P").Total = (oTRABAJADOR.SueldoMensual / 2) - oCONCEPTOS("01").Total
                        If oCONCEPTOS("45P").Total > TOPE_PREVISION Then
                            oCONCEPTOS("45P").Exento = TOPE_PREVISION
                        Else
                            oCONCEPTOS("45P").Exento = oCONCEPTOS("45P").Total
                        End If


                        ' Concepts 51 and 52 are added after Exento was fixed, so they raise Total
                        ' but not the exempt part; their values are taken as they stand when this
                        ' runs.
                        oCONCEPTOS("45P").Total += oCONCEPTOS("51").Total + oCONCEPTOS("52").Total
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("p_45P_Prevision_Social (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept 46 is fully taxable: Exento is forced to 0 and Gravado equals Total, whether
        ''' Total came from Cap1 or was already set.
        ''' </summary>
        Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If oCONCEPTOS("46").Capturado Then
                    oCONCEPTOS("46").Total = oCONCEPTOS("46").Cap1
                End If
                oCONCEPTOS("46").Exento = 0
                oCONCEPTOS("46").Gravado = oCONCEPTOS("46").Total - oCONCEPTOS("46").Exento

            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies the captured amount into 890Z; when nothing is captured Total stays as other
        ''' formulas left it, such as d_51D_AjusteAnualIspt.
        ''' </summary>
        Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If oCONCEPTOS("890Z").Capturado Then
                    oCONCEPTOS("890Z").Total = oCONCEPTOS("890Z").Cap1
                End If

            Catch ex As Exception
                MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as 890Z for deduction 590Z: a captured amount replaces Total, otherwise
        ''' Total is left untouched.
        ''' </summary>
        Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If oCONCEPTOS("590Z").Capturado Then
                    oCONCEPTOS("590Z").Total = oCONCEPTOS("590Z").Cap1
                End If

            Catch ex As Exception
                MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept 50 takes Cap1 when captured and is always treated as fully taxable (Exento 0,
        ''' Gravado = Total).
        ''' </summary>
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If oCONCEPTOS("50").Capturado Then
                    oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1
                End If
                oCONCEPTOS("50").Exento = 0
                oCONCEPTOS("50").Gravado = oCONCEPTOS("50").Total - oCONCEPTOS("50").Exento
            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Links deduction 53 to benefit 45: a captured 53 overwrites 45 with the same amount;
        ''' otherwise 53 mirrors 45's Total as it stands when this runs, so it follows
        ''' p_45_ValesDespensa only if that ran first.
        ''' </summary>
        Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If oCONCEPTOS("53").Capturado Then
                    oCONCEPTOS("53").Total = oCONCEPTOS("53").Cap1
                    oCONCEPTOS("45").Total = oCONCEPTOS("53").Cap1
                Else
                    oCONCEPTOS("53").Total = oCONCEPTOS("45").Total
                End If
            Catch ex As Exception
                MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes IMP1 and CRED from tables 113 and 115 on a taxable base built from PGR1 and
        ''' PSGR. At month end (IsMesFin) the base is the month's accumulated total and
        ''' already-charged amounts are subtracted; in other periods the base is projected to
        ''' DiasProyecta days and the result scaled back to the days worked. The net IMP1 − CRED
        ''' goes to 51 when positive or to 51A when negative, with month-end refund handling and
        ''' captured overrides applied last.
        ''' </summary>
        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim mD_TIAB As Double
                Dim mLIM_INF As Double
                Dim mENTRE_LI As Double
                Dim mPORC_EXC As Double
                Dim mCUOTA_FIJ As Double
                Dim mSALDO_PSGR As Double
                Dim mSUBSIDIO As Double
                Dim mCREDITO As Double
                Dim mPGR1_Factor As Double
                Dim mPGR1_FactorTmp As Double
                Dim mISR As Double
                Dim mISR_Proyecta As Double
                Dim mISR_ProyectaTmp As Double
                Dim mISRTmp As Double
                Dim mAPLICA_ISR As Boolean
                Dim mNUM_SECS As Double
                Dim mDIASA As Double
                Dim mCREDITOTMP As Double
                Dim mPERCEPCIONES As Double
                Dim mVAL_ANUAL As Double

                ' Projection length comes from gPARAMS02.DiasProyecta, not from the period's own
                ' day count.
                mNUM_SECS = gPARAMS02.DiasProyecta

                ' Despite its name, mPERCEPCIONES sums day counts for this period (DAUS
                ' subtracted); together with the accumulated days below it gives mDIASA, the days
                ' worked so far.
                mPERCEPCIONES = oCONCEPTOS("DVIG").Total + _
                                oCONCEPTOS("SEPD").Total + _
                                oCONCEPTOS("DPEND").Total + _
                                oCONCEPTOS("DVAC").Total + _
                                oCONCEPTOS("DIASC").Total + _
                                oCONCEPTOS("DVAA").Total + _
                                oCONCEPTOS("SEPVA").Total - _
                                oCONCEPTOS("DAUS").Total
                mVAL_ANUAL = oANUALES("DVIG").AcumuladoMensual + _
                             oANUALES("SEPD").AcumuladoMensual + _
                             oANUALES("DPEND").AcumuladoMensual + _
                             oANUALES("DVAC").AcumuladoMensual + _
                             oANUALES("DIASC").AcumuladoMensual + _
                             oANUALES("DVAA").AcumuladoMensual + _
                             oANUALES("SEPVA").AcumuladoMensual

                mVAL_ANUAL -= oANUALES("DAUS").AcumuladoMensual

                mDIASA = mPERCEPCIONES + mVAL_ANUAL

                ' With no positive PGR1 income, IMP1, SUBS and CRED are all zeroed and no table is
                ' read.
                If oCONCEPTOS("PGR1").Total > 0 Then
                    If oPERIODO.IsMesFin Then
                        ' Month end: the base is the whole month's income, earlier periods'
                        ' accumulated PGR1 and PSGR plus this period's.
                        mPGR1_Factor = oANUALES("PGR1").AcumuladoMensual + _
                                       oCONCEPTOS("PGR1").Total + _
                                       oANUALES("PSGR").AcumuladoMensual + _
                                       oCONCEPTOS("PSGR").Total
                    Else
                        ' Other periods: daily income times the projection days; e.g. (6000 + 0) /
                        ' 15 × 30.4 = 12160.
                        mPGR1_Factor = ((oCONCEPTOS("PGR1").Total + _
                                         oCONCEPTOS("PSGR").Total) / mDIASA) * mNUM_SECS
                    End If

                    ' A captured PGR1 is used only once the computed PGR1 was already positive; it
                    ' then replaces both the concept and the base.
                    If oCONCEPTOS("PGR1").Capturado Then
                        oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                        mPGR1_Factor = oCONCEPTOS("PGR1").Total
                    End If

                    Dim oISR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1_Factor)
                    Dim oESUBSID As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1_Factor)
                    Dim oECREDITO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1_Factor)

                    mLIM_INF = oISR.LimiteInferior
                    mCUOTA_FIJ = oISR.CuotaFija
                    mPORC_EXC = oISR.Excedente / 100

                    ' Table calculation: (base − lower limit) × rate + fixed fee; e.g. (12160 −
                    ' 10000) × 0.20 + 1000 = 1432.
                    mISR = ((mPGR1_Factor - mLIM_INF) * mPORC_EXC) + mCUOTA_FIJ

                    ' At month end the tax already charged this month is subtracted; otherwise the
                    ' projected tax is scaled back, e.g. 1432 / 30.4 × 15 ≈ 706.6.
                    If oPERIODO.IsMesFin Then
                        mISR -= oANUALES("IMP1").AcumuladoMensual
                    Else
                        mISR = (mISR / mNUM_SECS) * mDIASA
                    End If

                    oCONCEPTOS("IMP1").Total = mISR

                    If oCONCEPTOS("IMP1").Capturado Then oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1

                    ' SUBS is always set to 0 in this method; only CRED offsets the tax.
                    oCONCEPTOS("SUBS").Total = 0

                    mCREDITO = oECREDITO.CuotaFija
                    ' Month-end credit is the table fee less credit already granted, prorated by
                    ' the period's Dias and then multiplied by mDIASA; other periods prorate by
                    ' the projection days like the tax.
                    If oPERIODO.IsMesFin Then
                        mCREDITO -= oANUALES("CRED").AcumuladoMensual
                        mCREDITO = (mCREDITO / oPERIODO.Dias) * mDIASA
                    Else
                        mCREDITO = (mCREDITO / mNUM_SECS) * mDIASA
                    End If

                    oCONCEPTOS("CRED").Total = mCREDITO
                    If oCONCEPTOS("CRED").Capturado Then oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
                Else
                    oCONCEPTOS("IMP1").Total = 0
                    oCONCEPTOS("SUBS").Total = 0
                    oCONCEPTOS("CRED").Total = 0
                End If

                ' Net tax; e.g. IMP1 700 − CRED 250 = 450 goes to 51, and 200 − 250 = −50 goes to
                ' 51A as a negative amount. A net of exactly 0 writes neither, so both keep their
                ' previous values.
                mISRTmp = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

                If mISRTmp > 0 Then
                    oCONCEPTOS("51").Total = mISRTmp
                    oCONCEPTOS("51A").Total = 0
                ElseIf mISRTmp < 0 Then
                    oCONCEPTOS("51").Total = 0
                    oCONCEPTOS("51A").Total = mISRTmp
                End If

                ' Month-end handling runs only when PERC is positive.
                If oPERIODO.IsMesFin And oCONCEPTOS("PERC").Total > 0 Then
                    Dim _DiasMes As Integer
                    _DiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(oPERIODO.FechaInicial), DateAndTime.Month(oPERIODO.FechaInicial))
                    Dim mDIAS As Double = 0
                    'entra var global del trabajador
                    mDIAS = 0
                    ' Day count for the refund: this period's plus the accumulated day concepts,
                    ' minus absences and the absolute value of DINCAP, so a negative DINCAP still
                    ' lowers the count.
                    mDIAS += oCONCEPTOS("DVIG").Total + _
                          oCONCEPTOS("SEPD").Total + _
                          oCONCEPTOS("DPEND").Total + _
                          oCONCEPTOS("DVAC").Total
                    mDIAS -= oCONCEPTOS("DAUS").Total + IIf(oCONCEPTOS("DINCAP").Total < 0, oCONCEPTOS("DINCAP").Total * -1, oCONCEPTOS("DINCAP").Total)
                    'entra var global anuales
                    mDIAS += oANUALES("DVIG").AcumuladoMensual + _
                              oANUALES("SEPD").AcumuladoMensual + _
                              oANUALES("DPEND").AcumuladoMensual + _
                              oANUALES("DVAC").AcumuladoMensual
                    mDIAS -= oANUALES("DAUS").AcumuladoMensual + IIf(oANUALES("DINCAP").AcumuladoMensual < 0, oANUALES("DINCAP").AcumuladoMensual * -1, oANUALES("DINCAP").AcumuladoMensual)

                    ' Workers with Aplica_Dev_ISR and a negative IMP1 get that amount as a
                    ' positive refund in 800, and 51A becomes the credit prorated over those days;
                    ' e.g. CRED 300 / 30 × 28 = 280 gives 51A = −280.
                    If oTRABAJADOR.Aplica_Dev_ISR And oCONCEPTOS("IMP1").Total < 0 Then
                        oCONCEPTOS("800").Total = oCONCEPTOS("IMP1").Total * -1
                        oCONCEPTOS("51").Total = 0
                        oCONCEPTOS("51A").Total = (oCONCEPTOS("CRED").Total / _DiasMes) * mDIAS * -1
                        If oCONCEPTOS("PERC").Total <= 0 Then
                            'entra var global Aplica_Dev_ISR
                            oCONCEPTOS("IMP1").Total = 0
                            oCONCEPTOS("CRED").Total = 0
                            'entra var global Aplica_Dev_ISR
                            oCONCEPTOS("800").Total = 0
                        End If
                    ElseIf oTRABAJADOR.Aplica_Dev_ISR = False And oCONCEPTOS("IMP1").Total < 0 Then
                        ' Without Aplica_Dev_ISR a negative IMP1 is dropped completely: tax,
                        ' credit, 51 and 51A are all zeroed.
                        oCONCEPTOS("IMP1").Total = 0
                        oCONCEPTOS("CRED").Total = 0
                        oCONCEPTOS("51").Total = 0
                        oCONCEPTOS("51A").Total = 0
                    End If

                End If

                ' Captured values override everything above; 51A is checked second, so when both
                ' are captured 51A wins and 51 ends at 0.
                If oCONCEPTOS("51").Capturado Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                    oCONCEPTOS("51A").Total = 0
                End If
                If oCONCEPTOS("51A").Capturado Then
                    oCONCEPTOS("51").Total = 0
                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Projects the month's tax by treating this period's PGR1 as repeating for every remaining
        ''' sequence of the month. The tax and credit still due for the month are then split evenly
        ''' over those sequences, and the net is routed to 51 or 51A as in d_51_ISPT_.
        ''' </summary>
        Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mNUM_SECS As Integer
                Dim mD_TIAB As Double
                Dim mLIM_INF As Double
                Dim mENTRE_LI As Double
                Dim mPORC_EXC As Double
                Dim mCUOTA_FIJ As Double
                Dim mSALDO_PSGR As Double
                Dim mSUBSIDIO As Double
                Dim mCREDITO As Double
                Dim mPGR1_Factor As Double
                Dim mPGR1_FactorTmp As Double
                Dim mISR As Double
                Dim mISR_Proyecta As Double
                Dim mISR_ProyectaTmp As Double
                Dim mISRTmp As Double
                Dim mAPLICA_ISR As Boolean
                Dim oISR As CLS_TABLAS_IMPUESTOS
                Dim oECREDITO As CLS_TABLAS_IMPUESTOS

                ' Sequences left in the month, counting this one: 4 per month at sequence 2 gives
                ' 3; the floor of 1 keeps the division below from using zero or a negative count.
                mNUM_SECS = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
                If mNUM_SECS <= 0 Then mNUM_SECS = 1

                ' A captured PGR1 is used as the monthly base directly, with no projection and no
                ' accumulated income added.
                If oCONCEPTOS("PGR1").Capturado Then
                    oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                    mPGR1_FactorTmp = oCONCEPTOS("PGR1").Total
                Else
                    ' E.g. PGR1 5000 × 3 remaining + 5000 already accumulated = 20000 projected
                    ' for the month.
                    mPGR1_FactorTmp = (oCONCEPTOS("PGR1").Total * mNUM_SECS) + oANUALES("PGR1").AcumuladoMensual
                End If

                If oCONCEPTOS("PGR1").Total > 0 Then
                    mPGR1_Factor = mPGR1_FactorTmp
                    oISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR1_Factor)
                    Dim oESUBSID As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR1_Factor)
                    oECREDITO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR1_Factor)

                    ' A captured IMP1 or CRED replaces the table result but is still divided by
                    ' the remaining sequences below.
                    If oCONCEPTOS("IMP1").Capturado Then
                        oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
                    Else
                        mLIM_INF = oISR.LimiteInferior
                        mCUOTA_FIJ = oISR.CuotaFija
                        mPORC_EXC = oISR.Excedente / 100

                        mISR = ((mPGR1_Factor - mLIM_INF) * mPORC_EXC) + mCUOTA_FIJ
                        ' Subtracts tax already charged in earlier sequences so only the month's
                        ' remainder is spread.
                        oCONCEPTOS("IMP1").Total = mISR - oANUALES("IMP1").AcumuladoMensual
                    End If

                    If oCONCEPTOS("CRED").Capturado Then
                        oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
                    Else
                        mCREDITO = oECREDITO.CuotaFija
                        oCONCEPTOS("CRED").Total = mCREDITO - oANUALES("CRED").AcumuladoMensual
                    End If

                    ' E.g. a remaining tax of 1800 over 3 sequences gives 600 for this one.
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Total / mNUM_SECS
                    oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Total / mNUM_SECS
                Else
                    oCONCEPTOS("IMP1").Total = 0
                    oCONCEPTOS("CRED").Total = 0
                    oCONCEPTOS("SUBS").Total = 0
                End If

                ' Net split as in d_51_ISPT_: positive to 51, negative to 51A, zero leaves both
                ' unchanged; then captured 51 and 51A override, with 51A checked last.
                mISRTmp = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

                If mISRTmp > 0 Then
                    oCONCEPTOS("51").Total = mISRTmp
                    oCONCEPTOS("51A").Total = 0
                ElseIf mISRTmp < 0 Then
                    oCONCEPTOS("51").Total = 0
                    oCONCEPTOS("51A").Total = mISRTmp
                End If

                If oCONCEPTOS("51").Capturado Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                    oCONCEPTOS("51A").Total = 0
                End If
                If oCONCEPTOS("51A").Capturado Then
                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
                    oCONCEPTOS("51").Total = 0
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Passes all arguments, including the Operacion string, to CalculaISRNominaIncisoCMixto
        ''' and only adds the error message box around it.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal Operacion As String)
            Try
                CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Delegates to CalculaISRNominaSegunTabla with the worker, period and concepts, adding
        ''' only the error message box.
        ''' </summary>
        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept 51C takes Cap1 when captured; both Exento and Gravado are set to 0 in every
        ''' case.
        ''' </summary>
        Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If oCONCEPTOS("51C").Capturado Then
                    oCONCEPTOS("51C").Total = oCONCEPTOS("51C").Cap1
                End If
                oCONCEPTOS("51C").Exento = 0
                oCONCEPTOS("51C").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for 51D: captured amount copied, Exento and Gravado set to 0.
        ''' </summary>
        Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If oCONCEPTOS("51D").Capturado Then
                    oCONCEPTOS("51D").Total = oCONCEPTOS("51D").Cap1
                End If
                oCONCEPTOS("51D").Exento = 0
                oCONCEPTOS("51D").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Computes 51B, the extra tax on concepts 30, 21 and 29 when their Reglamento is 86. Each
        ''' taxable amount is scaled to a 30-day share (amount / 365 × 30) and added to a 30-day
        ''' salary; the tax increase over the salary-only tax gives a rate, and that rate is applied
        ''' to the whole taxable amount. The three results are summed into 51B, floored at 0, unless
        ''' 51B is captured.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim mPERCEPCIONES, mSUELDO_DIARIO, mINDEMNIZA, mGRAV_INDEM, _
                mDSTRA_ANUAL, mDSTRA_ANUAL_PORC As Double
            Dim mBaseReglamento, mBaseReglamento2, mCALCULO_AJUSTE_ANUAL As Double
            Dim mISR1, mISR2, mISR3 As Double
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            ' With As New in a multi-name Dim each variable gets its own CLS_IMPUESTOS instance;
            ' oISR1 holds the salary-only tax, and oISR3 is recalculated for 21 and then again for
            ' 29.
            Dim oISR1, oISR2, oISR3 As New CLS_IMPUESTOS


            Try

                oCONCEPTOS = mCONCEPTOS
                Dim mDIASTRA As Integer = 30


                ' Despite its name, mSUELDO_DIARIO holds 30 days of salary and is the base used by
                ' every comparison below.
                mSUELDO_DIARIO = mTRABAJADOR.SueldoDiario * mDIASTRA

                oISR1.CalculoReglamento113SinSubsEmp_(mSUELDO_DIARIO)

                'INDEMNIZACIONES
                If oCONCEPTOS("30").Reglamento = 86 Then
                    ' A captured 51B replaces only the concept-30 part here; it is applied again
                    ' at the end to replace the whole total.
                    If oCONCEPTOS("51B").Capturado Then
                        mCALCULO_AJUSTE_ANUAL = oCONCEPTOS("51B").Cap1
                    Else
                        ' Taxable indemnity is the total less its exempt concept EX30.
                        mINDEMNIZA = oCONCEPTOS("30").Total - oCONCEPTOS("EX30").Total

                        ' E.g. 73000 / 365 × 30 = 6000 is added to a 30-day salary of 15000,
                        ' giving a base of 21000.
                        mDSTRA_ANUAL = (mINDEMNIZA / 365) * mDIASTRA

                        mBaseReglamento = mSUELDO_DIARIO + mDSTRA_ANUAL

                        oISR2.CalculoReglamento113SinSubsEmp_(mBaseReglamento)

                        ' E.g. tax 3000 on 21000 less 1800 on 15000 = 1200, so rate = 1200 / 6000
                        ' = 0.2 and the charge is 73000 × 0.2 = 14600.
                        mISR3 = oISR2.ISPT - oISR1.ISPT

                        ' A zero share (no taxable amount) skips the division and gives 0.
                        If mDSTRA_ANUAL <> 0 Then
                            mDSTRA_ANUAL_PORC = mISR3 / mDSTRA_ANUAL
                            mCALCULO_AJUSTE_ANUAL = mINDEMNIZA * mDSTRA_ANUAL_PORC
                        Else
                            mCALCULO_AJUSTE_ANUAL = 0
                        End If
                        ' The concept-30 charge is dropped when 890Z or 590Z is captured and
                        ' either one has a nonzero Cap1.
                        If (oCONCEPTOS("890Z").Capturado Or oCONCEPTOS("590Z").Capturado) And _
                            (oCONCEPTOS("890Z").Cap1 <> 0 Or oCONCEPTOS("590Z").Cap1 <> 0) Then

                            mCALCULO_AJUSTE_ANUAL = 0
                        End If
                    End If
                Else
                    mCALCULO_AJUSTE_ANUAL = 0
                End If

                'PEDIR PRIMA DE ANTIGÜEDAD PATRONAL
                If oCONCEPTOS("21").Reglamento = 86 Then

                    ' Concept 21 subtracts its exempt EX21 before scaling, like 30.
                    mGRAV_INDEM = oCONCEPTOS("21").Total - oCONCEPTOS("EX21").Total

                    mDSTRA_ANUAL = (mGRAV_INDEM / 365) * mDIASTRA

                    mBaseReglamento = mSUELDO_DIARIO + mDSTRA_ANUAL

                    oISR3.CalculoReglamento113SinSubsEmp_(mBaseReglamento)

                    mISR3 = oISR3.ISPT - oISR1.ISPT

                    If mDSTRA_ANUAL <> 0 Then
                        mDSTRA_ANUAL_PORC = mISR3 / mDSTRA_ANUAL
                        mISR2 = mGRAV_INDEM * mDSTRA_ANUAL_PORC
                    Else
                        mISR2 = 0
                    End If

                Else
                    mISR2 = 0
                End If

                'PEDIR PRIMA DE ANTIGÜEDAD DNT
                If oCONCEPTOS("29").Reglamento = 86 Then
                    ' Concept 29 uses its full Total, with no exempt part subtracted.
                    mGRAV_INDEM = oCONCEPTOS("29").Total

                    mDSTRA_ANUAL = (mGRAV_INDEM / 365) * mDIASTRA

                    mBaseReglamento = mSUELDO_DIARIO + mDSTRA_ANUAL

                    oISR3.CalculoReglamento113SinSubsEmp_(mBaseReglamento)

                    mISR3 = oISR3.ISPT - oISR1.ISPT

                    If mDSTRA_ANUAL <> 0 Then
                        mDSTRA_ANUAL_PORC = mISR3 / mDSTRA_ANUAL
                        mISR3 = mGRAV_INDEM * mDSTRA_ANUAL_PORC
                    Else
                        mISR3 = 0
                    End If
                Else
                    mISR3 = 0
                End If

                If oCONCEPTOS("51B").Capturado Then
                    oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
                Else
                    ' Sum of the three parts; a negative result, possible when a tax difference is
                    ' negative, is raised to 0.
                    oCONCEPTOS("51B").Total = mCALCULO_AJUSTE_ANUAL + mISR2 + mISR3
                    If oCONCEPTOS("51B").Total < 0 Then oCONCEPTOS("51B").Total = 0
                End If

                ' Periods flagged IsEspecial but not IsEspecial2 clear the regular tax concepts so
                ' only 51B is charged.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    oCONCEPTOS("51A").Total = 0
                    oCONCEPTOS("51").Total = 0
                    oCONCEPTOS("IMP1").Total = 0
                    oCONCEPTOS("CRED").Total = 0
                End If

            Catch ex As Exception
                MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Moves a captured 51D adjustment into the adjustment concepts: a negative Cap1 becomes a
        ''' positive 890Z Total, a positive one becomes the 590Z Total, and a zero moves nothing.
        ''' After that, 51D's captures, Total and Exento are reset and its Capturado flag is turned
        ''' off, so a second run finds nothing to move and leaves 890Z and 590Z as they are. Only
        ''' Total is set on 890Z and 590Z, not their Capturado flags, so p_890Z_AJUSTE_ and
        ''' d_590Z_AJUSTE_ keep these totals unless those concepts have their own captures.
        ''' </summary>
        Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                ' mConcepto is the object found under "51D", so its Cap1 is read before the same
                ' entry is cleared further down.
                Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("51D")
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        'si es negativo hay que enviarlo a devoluciones
                        If mConcepto.Cap1 < 0 Then
                            'se manda el monto al concepto de devoluciones
                            mCONCEPTOS("890Z").Total = mConcepto.Cap1 * (-1)
                        ElseIf mConcepto.Cap1 > 0 Then
                            'se manda el monto al concepto de otras deducciones
                            mCONCEPTOS("590Z").Total = mConcepto.Cap1
                        End If
                    End If

                    'y se borra el saldo del concepto en cero
                    mCONCEPTOS("51D").Cap1 = 0
                    ' Clearing Capturado as well as the amounts lets d_51D_ISR_AJUSTE_ANUAL_ and
                    ' later runs treat 51D as not captured.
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


    End Class
