' Payroll formulas that fill Total, Exento and Gravado on entries of a concepts collection keyed
' by code string, using captured values (Capturado, Cap1 to Cap3), the worker, the pay period,
' global parameters in gPARAMS02 and month-to-date AcumuladoMensual figures from a second
' collection. The formulas for 45, 50 and 56B add their taxable amounts into the PSGR or PGR1
' entries, which d_51_ISPT_ later reads as its taxable base, so they must run before it in a
' calculation. The ISR formulas turn that base into IMP1 and CRED and net them into 51 or 51A.
' Every method catches its own exceptions and shows them in a message box, and none assigns a
' return value.
Option Strict Off
Option Explicit On
Imports System
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO

#Region "formulas"


    ''' <summary>
    ''' Computes concept 45 and how much of it is exempt. The amount comes either from the captured
    ''' Cap1 or, for category "S" workers, from a monthly parameter prorated by days. The exempt
    ''' part is limited to what remains of a 30-day monthly cap after EX49 already granted this
    ''' month. The result is written to 45, 49 and EX49, and the taxable remainder is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '--------------------------------------------------------------------
        ' TRIBUTARIO
        '--------------------------------------------------------------------
        Try
            Dim mPeriodoPago As CLS_PERIODO
            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS
            Dim mConceptos_Manuales As CLS_COLLECTION_CONCEPTOS
            Dim mTrabajadorCalc As CLS_TRABAJADORc

            mPeriodoPago = mPERIODO
            mTrabajadorCalc = mTRABAJADOR

            mConceptosCalc = mCONCEPTOS
            mConceptos_Manuales = mANUALES

            Dim mDiasDelPeriodo As Double

            ' Days in this run come from the day-count concepts DVIG, DVAC, SEPD, DPEND and DIASO,
            ' with DAUS subtracted on the next line.
            mDiasDelPeriodo = mConceptosCalc.Item("DVIG").Total + mConceptosCalc.Item("DVAC").Total + mConceptosCalc.Item("SEPD").Total + mConceptosCalc.Item("DPEND").Total + _
                              mConceptosCalc.Item("DIASO").Total
            mDiasDelPeriodo = mDiasDelPeriodo - mConceptosCalc.Item("DAUS").Total + mConceptosCalc.Item("DIASO").Total
            ' A worker hired inside the period counts calendar days from hire date to period end,
            ' inclusive. For example, hired on the 10th with the period ending on the 15th gives
            ' 15 - 10 + 1 = 6 days, replacing the concept-based count.
            If mTrabajadorCalc.FechaIngreso >= mPeriodoPago.FechaInicial And mTrabajadorCalc.FechaIngreso <= mPeriodoPago.FechaFinal Then

                mDiasDelPeriodo = DateDiff(DateInterval.Day, mTrabajadorCalc.FechaIngreso, mPeriodoPago.FechaFinal) + 1
            End If

            Dim mDiasDelPeriodoMen As Double

            mDiasDelPeriodoMen = mConceptos_Manuales.Item("DVIG").AcumuladoMensual + _
                                 mConceptos_Manuales.Item("DVAC").AcumuladoMensual + _
                                 mConceptos_Manuales.Item("SEPD").AcumuladoMensual + _
                                 mConceptos_Manuales.Item("DPEND").AcumuladoMensual + _
                                 mConceptos_Manuales.Item("DIASO").AcumuladoMensual

            mDiasDelPeriodoMen = mDiasDelPeriodoMen - mConceptos_Manuales.Item("DAUS").AcumuladoMensual + _
                                 mConceptos_Manuales.Item("DIASO").AcumuladoMensual

            Dim DiasMes As Double
            'DIAS que tiene el mes de las fechas seleccionadas
            DiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPeriodoPago.FechaInicial), _
                                                  DateAndTime.Month(mPeriodoPago.FechaInicial))

            ' *****************************************************************
            Dim VarUMA As Double
            ' The daily reference for the per-period cap is the daily UMA when concept 45 has
            ' AplicaUma "SI"; otherwise it is SalarioMinimoDf.
            VarUMA = IIf(mConceptosCalc.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim VarSalarioMinRef As Double
            ' The reference for the monthly exempt cap is chosen by a different flag, Exento_UMA,
            ' so the two caps can use different daily bases.
            VarSalarioMinRef = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '
            '***********************************************************************************************
            '***********************************************************************************************

            Dim mTopeSemanal As Double
            Dim mDiasPeriodoMen As Double

            ' Per-period cap equals the daily reference times 15 days plus any DPEND days. For
            ' example, a reference of 100 with 0 DPEND gives 1,500.
            mTopeSemanal = VarUMA * (15 + mConceptosCalc.Item("DPEND").Total)

            ' Monthly exempt cap equals 30 days of the reference, less exempt EX49 already
            ' accumulated this month, and is floored at 0 just below. For example, 100 × 30 =
            ' 3,000 minus 1,000 accumulated leaves 2,000.
            mDiasPeriodoMen = VarSalarioMinRef * 30

            mDiasPeriodoMen = mDiasPeriodoMen - mConceptos_Manuales.Item("EX49").AcumuladoMensual


            Dim mDiasPeriodoLibre As Double
            mDiasPeriodoMen = IIf(mDiasPeriodoMen <= 0, 0, mDiasPeriodoMen)
            Dim mExentoTotal As Double


            mDiasPeriodoLibre = 0

            ' A captured entry takes its amount straight from Cap1, and a zero Cap1 gives 0. The
            ' exempt part is the smaller of that amount and the remaining monthly cap. The
            ' per-period cap is not applied in this branch.
            If mCONCEPTOS.Item("45").Capturado Then
                If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                    mDiasPeriodoLibre = mCONCEPTOS.Item("45").Cap1
                Else
                    mDiasPeriodoLibre = 0
                End If

                If mDiasPeriodoLibre > mDiasPeriodoMen Then
                    mExentoTotal = mDiasPeriodoMen
                Else
                    mExentoTotal = mDiasPeriodoLibre
                End If
            Else
                ' Without a capture, only category "S" gets an amount: the monthly parameter
                ' divided by the month's days, times the days in this run. For example, 3,100 / 31
                ' × 15 = 1,500. Other categories stay at 0, so nothing is written.
                If mTrabajadorCalc.CategoriaFactor.Trim = "S" Then mDiasPeriodoLibre = (gPARAMS02.ValesDespensaSc / DiasMes) * mDiasDelPeriodo
                ' For category "S", a month-end period produces no voucher amount.
                If mTrabajadorCalc.CategoriaFactor.Trim = "S" AndAlso mPeriodoPago.IsMesFin Then
                    mDiasPeriodoLibre = 0
                End If
                ' The computed amount is capped at the per-period cap first. It is then split
                ' against the monthly exempt cap, so the exempt part is never larger than either
                ' cap.
                If mDiasPeriodoLibre > mTopeSemanal Then

                    mDiasPeriodoLibre = mTopeSemanal
                End If
                If mDiasPeriodoLibre > mDiasPeriodoMen Then
                    mExentoTotal = mDiasPeriodoMen

                Else

                    mExentoTotal = mDiasPeriodoLibre
                End If
            End If


            ' Concepts are written only for a positive amount; otherwise 45, 49, EX49 and PSGR
            ' keep whatever they held. For example, a total of 1,500 with 1,200 exempt sets 49 and
            ' EX49 to 1,200 and adds 300 to PSGR.
            If mDiasPeriodoLibre > 0 Then
                mCONCEPTOS.Item("45").Total = mDiasPeriodoLibre
                mCONCEPTOS.Item("45").Exento = mExentoTotal

                mCONCEPTOS.Item("49").Total = mExentoTotal
                mCONCEPTOS.Item("EX49").Total = mExentoTotal
                With mCONCEPTOS.Item("PSGR")
                    .Total = .Total + (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)
                End With
            End If
        Catch ex As Exception
            ' The message includes the worker's key so the failing employee can be identified in a
            ' batch run.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the voucher complement 45A as a captured 30-day amount prorated by the days in this
    ''' run. It is fully taxable, and unlike concept 45 it does not add anything to PSGR or PGR1
    ''' here.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '--------------------------------------------------------------------
        ' TRIBUTARIO
        '--------------------------------------------------------------------
        Try
            Dim mPeriodoPago As CLS_PERIODO
            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS
            Dim mConceptos_Manuales As CLS_COLLECTION_CONCEPTOS
            Dim mTrabajadorCalc As CLS_TRABAJADORc


            mConceptosCalc = mCONCEPTOS
            mTrabajadorCalc = mTRABAJADOR
            mConceptos_Manuales = mANUALES
            mPeriodoPago = mPERIODO

            ' Reset first so that an entry that is not captured ends this run at 0 instead of
            ' keeping an earlier value.
            mConceptosCalc.Item("45A").Total = 0

            mTrabajadorCalc.LoadKardexBasico()

            Dim DiasMes As Double
            'DIAS que tiene el mes de las fechas seleccionadas
            DiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPeriodoPago.FechaInicial), _
                                                  DateAndTime.Month(mPeriodoPago.FechaInicial))

            Dim mDiasDelPeriodo As Double

            ' Days in this run: DVIG + DVAC + SEPD + DPEND, less DAUS, plus DIASO.
            mDiasDelPeriodo = mConceptosCalc.Item("DVIG").Total + mConceptosCalc.Item("DVAC").Total + mConceptosCalc.Item("SEPD").Total + mConceptosCalc.Item("DPEND").Total

            mDiasDelPeriodo = mDiasDelPeriodo - mConceptosCalc.Item("DAUS").Total
            mDiasDelPeriodo = mDiasDelPeriodo + mConceptosCalc.Item("DIASO").Total

            Dim mDiasDelPeriodoMen As Double

            mDiasDelPeriodoMen = mConceptos_Manuales.Item("DVIG").AcumuladoMensual + _
                                 mConceptos_Manuales.Item("DVAC").AcumuladoMensual + _
                                 mConceptos_Manuales.Item("SEPD").AcumuladoMensual + _
                                 mConceptos_Manuales.Item("DPEND").AcumuladoMensual

            mDiasDelPeriodoMen = mDiasDelPeriodoMen - mConceptos_Manuales.Item("DAUS").AcumuladoMensual
            mDiasDelPeriodoMen = mDiasDelPeriodoMen + mConceptos_Manuales.Item("DIASO").AcumuladoMensual

            ' *****************************************************************
            Dim VarUMA As Double
            VarUMA = IIf(mConceptosCalc.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '***********************************************************************************************
            '***********************************************************************************************

            ' *****************************************************************************************************
            If mConceptosCalc.Item("45A").Capturado Then
                ' Both category branches use the same proration: Cap1 is treated as a 30-day
                ' amount. For example, Cap1 1,200 with 15 days gives 600.
                If mTrabajadorCalc.CategoriaFactor.Trim() = "C" Then 'CATEGORIA COMPLETA
                    mConceptosCalc.Item("45A").Total = (mConceptosCalc.Item("45A").Cap1 / 30) * mDiasDelPeriodo
                Else
                    mConceptosCalc.Item("45A").Total = (mConceptosCalc.Item("45A").Cap1 / 30) * mDiasDelPeriodo
                End If
            End If
            ' 45A has no exempt part, so Gravado always equals Total, including the reset 0 when
            ' nothing was captured.
            mConceptosCalc.Item("45A").Exento = 0
            mConceptosCalc.Item("45A").Gravado = mConceptosCalc.Item("45A").Total - mConceptosCalc.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the incapacity subsidy 46 only when the Subsidio_Incap parameter is nonzero. That
    ''' parameter also decides whether the amount is taxable (1) or exempt (2).
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------
        ' TRIBUTARIO
        '--------------------------------------------------------------------
        Try

            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS
            Dim mTrabajadorCalc As CLS_TRABAJADORc

            mConceptosCalc = mCONCEPTOS
            mTrabajadorCalc = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then

                ' The first nonzero capture wins. Cap1 is days at 40% of the daily wage (500 × 0.4
                ' × 3 = 600). Cap2 is days at the full daily wage. Cap3 is a fixed amount. With
                ' all three at zero, Total is left as it was.
                If mConceptosCalc.Item("46").Cap1 <> 0 Then
                    mConceptosCalc.Item("46").Total = mTrabajadorCalc.SueldoDiario * 0.4 * mConceptosCalc.Item("46").Cap1
                ElseIf mConceptosCalc.Item("46").Cap2 <> 0 Then
                    mConceptosCalc.Item("46").Total = mTrabajadorCalc.SueldoDiario * mConceptosCalc.Item("46").Cap2
                ElseIf mConceptosCalc.Item("46").Cap3 <> 0 Then
                    mConceptosCalc.Item("46").Total = mConceptosCalc.Item("46").Cap3
                End If

                ' Any nonzero parameter value other than 1 or 2 still sets Total but leaves Exento
                ' and Gravado unchanged.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    mConceptosCalc.Item("46").Exento = 0
                    mConceptosCalc.Item("46").Gravado = mConceptosCalc.Item("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    mConceptosCalc.Item("46").Exento = mConceptosCalc.Item("46").Total
                    mConceptosCalc.Item("46").Gravado = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the net-pay adjustment 50 from the first nonzero capture (Cap1, then Cap2, then Cap3)
    ''' and treats it as fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------
        ' TRIBUTARIO
        '--------------------------------------------------------------------
        Try

            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS

            mConceptosCalc = mCONCEPTOS


            If mConceptosCalc.Item("50").Cap1 <> 0 Then
                mConceptosCalc.Item("50").Total = mConceptosCalc.Item("50").Cap1

            ElseIf mConceptosCalc.Item("50").Cap2 <> 0 Then
                mConceptosCalc.Item("50").Total = mConceptosCalc.Item("50").Cap2
            ElseIf mConceptosCalc.Item("50").Cap3 <> 0 Then
                mConceptosCalc.Item("50").Total = mConceptosCalc.Item("50").Cap3

            End If

            ' Each call adds 50's Total to PGR1 again, so the formula must run only once per
            ' calculation. Even with no capture, the existing Total is added.
            With mConceptosCalc.Item("PGR1")
                .Total = .Total + mConceptosCalc.Item("50").Total
            End With
            mConceptosCalc.Item("50").Exento = 0

            mConceptosCalc.Item("50").Gravado = mConceptosCalc.Item("50").Total - mConceptosCalc.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 50 for 56B: the first nonzero capture sets Total, the amount is
    ''' added to PGR1, and it is fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '--------------------------------------------------------------------
        ' TRIBUTARIO
        '--------------------------------------------------------------------
        Try

            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS

            mConceptosCalc = mCONCEPTOS

            If mConceptosCalc.Item("56B").Cap1 <> 0 Then
                mConceptosCalc.Item("56B").Total = mConceptosCalc.Item("56B").Cap1

            ElseIf mConceptosCalc.Item("56B").Cap2 <> 0 Then
                mConceptosCalc.Item("56B").Total = mConceptosCalc.Item("56B").Cap2
            ElseIf mConceptosCalc.Item("56B").Cap3 <> 0 Then
                mConceptosCalc.Item("56B").Total = mConceptosCalc.Item("56B").Cap3

            End If

            ' Each call adds 56B's Total to PGR1 again, so running it twice in one calculation
            ' would double the taxable base.
            With mConceptosCalc.Item("PGR1")
                .Total = .Total + mConceptosCalc.Item("56B").Total
            End With
            mConceptosCalc.Item("56B").Exento = 0

            mConceptosCalc.Item("56B").Gravado = mConceptosCalc.Item("56B").Total - mConceptosCalc.Item("56B").Exento


        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adjustment 890Z is only a copy of the captured Cap1; an uncaptured entry keeps its current
    ''' Total. No exempt or taxable split is set.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------
        ' TRIBUTARIO
        '--------------------------------------------------------------------
        Try
            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS

            mConceptosCalc = mCONCEPTOS

            If mConceptosCalc.Item("890Z").Capturado Then
                mConceptosCalc.Item("890Z").Total = mConceptosCalc.Item("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction adjustment 590Z follows the same rule: a captured Cap1 becomes Total, otherwise
    ''' nothing changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------
        ' TRIBUTARIO
        '--------------------------------------------------------------------
        Try
            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS

            mConceptosCalc = mCONCEPTOS

            If mConceptosCalc.Item("590Z").Capturado Then
                mConceptosCalc.Item("590Z").Total = mConceptosCalc.Item("590Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes withholding 51B on amounts flagged Reglamento 86 (08A, 31 and 31A) with a
    ''' marginal-rate method. ISR on the monthly wage is compared with ISR on that wage plus a
    ''' monthly share of the amount (amount / 365 × 30.4). The difference divided by that share is
    ''' the rate, which is applied to the full amount. For example, 3,650 gives a share of 304. If
    ''' ISPT rises by 30.4, the rate is 0.1 and the tax is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------
        ' tabla anterior, pp
        '--------------------------------------------------------------------
        Dim mISR1 As New CLS_IMPUESTOS
        ' mISR1 holds the tax on the wage alone and is computed once. mISR2 is reused for each
        ' flagged concept, and its ISPT is read right after each call, before the next call
        ' replaces it.
        Dim mISR2 As New CLS_IMPUESTOS
        Try
            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS
            Dim mDias As Integer
            mConceptosCalc = mCONCEPTOS
            mDias = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), _
                                          DateAndTime.Month(mPERIODO.FechaInicial))

            Dim mSueldoMensual As Double
            Dim mSalarioGravadoPTU As Double
            Dim mPTU As Double
            Dim mISRPTU As Double
            Dim mISRBase As Double
            Dim mISRTOTAL As Double
            Dim mSalarioMensual As Double
            Dim mTotal As Double
            Dim mISRDIF As Double

            ' The monthly wage is always 30 days of the daily wage, whatever the actual month
            ' length.
            mSueldoMensual = mTRABAJADOR.SueldoDiario * 30

            mTotal = 0
            mISRTOTAL = 0

            'PREVISION SOCIAL
            mISR1.CalculoReglamento113SinSubsEmp_(mSueldoMensual)

            ' A captured 51B replaces the whole calculation with Cap1, and no concept flags are
            ' checked.
            If mCONCEPTOS.Item("51B").Capturado Then
                mCONCEPTOS.Item("51B").Total = mCONCEPTOS.Item("51B").Cap1
            Else

                ' For 08A, the full Total is the taxable amount, and its tax goes into mISRTOTAL
                ' rather than mTotal. Both are summed at the end.
                If mCONCEPTOS.Item("08A").Reglamento = 86 Then
                    mSalarioGravadoPTU = mCONCEPTOS.Item("08A").Total
                    mPTU = ((mSalarioGravadoPTU / 365) * 30.4)

                    mSalarioMensual = mSueldoMensual + mPTU

                    mISR2.CalculoReglamento113SinSubsEmp_(mSalarioMensual)

                    mISRDIF = mISR2.ISPT - mISR1.ISPT

                    ' A zero amount has no share, so the rate is not computed and that concept
                    ' contributes 0 instead of dividing by zero.
                    If mPTU <> 0 Then
                        mISRBase = mISRDIF / mPTU
                        mISRTOTAL = mSalarioGravadoPTU * mISRBase
                    Else

                        mISRTOTAL = 0
                    End If
                Else
                    mISRTOTAL = 0
                End If


                'OTROS CONCEPTOS
                'Reglamento 86
                If mCONCEPTOS.Item("31").Reglamento = 86 Then
                    mSalarioMensual = 0
                    mPTU = 0
                    mISRPTU = 0

                    ' For 31, only the taxable part (Total minus exempt EX31) enters the
                    ' calculation.
                    mSalarioGravadoPTU = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total

                    mPTU = ((mSalarioGravadoPTU / 365) * 30.4)

                    mSalarioMensual = mSueldoMensual + mPTU

                    mISR2.CalculoReglamento113SinSubsEmp_(mSalarioMensual)

                    mISRDIF = mISR2.ISPT - mISR1.ISPT

                    If mPTU <> 0 Then
                        mISRBase = mISRDIF / mPTU
                        mISRPTU = mSalarioGravadoPTU * mISRBase
                    Else

                        mISRPTU = 0
                    End If

                    mTotal = mTotal + mISRPTU
                Else
                    mTotal = mTotal + 0
                End If
                'Reglamento 86
                If mCONCEPTOS.Item("31A").Reglamento = 86 Then
                    mSalarioMensual = 0
                    mPTU = 0
                    mISRPTU = 0

                    ' For 31A, the full Total is taken with no exempt part subtracted.
                    mSalarioGravadoPTU = mCONCEPTOS.Item("31A").Total

                    mPTU = ((mSalarioGravadoPTU / 365) * 30.4)

                    mSalarioMensual = mSueldoMensual + mPTU

                    mISR2.CalculoReglamento113SinSubsEmp_(mSalarioMensual)
                    mISRDIF = mISR2.ISPT - mISR1.ISPT


                    If mPTU <> 0 Then
                        mISRBase = mISRDIF / mPTU
                        mISRPTU = mSalarioGravadoPTU * mISRBase
                    Else

                        mISRPTU = 0
                    End If

                    mTotal = mTotal + mISRPTU
                Else
                    mTotal = mTotal + 0
                End If
                ' The sum of the three concept taxes becomes 51B and is floored at 0. A negative
                ' ISPT difference could otherwise produce a negative withholding.
                mCONCEPTOS.Item("51B").Total = mTotal + mISRTOTAL

                If mCONCEPTOS.Item("51B").Total < 0 Then
                    mCONCEPTOS.Item("51B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the whole ISR calculation to CalculaISRNominaSegunTabla with the same worker, period
    ''' and concepts. The method is Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Main ISR calculation. It builds a monthly taxable base from PGR1 and PSGR (current plus
    ''' month-to-date) and applies tax table 113 and credit table 115. IMP1 and CRED receive the
    ''' amounts for this run, and their net goes to 51 (to withhold) or 51A (negative, in the
    ''' worker's favor). A month-end block settles refunds, and captured 51 or 51A values override
    ''' everything last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------
        ' CALCULOS EXTRAS
        '--------------------------------------------------------------------

        Try
            Dim mTrabajadorCalc As CLS_TRABAJADORc
            Dim mPeriodoPago As CLS_PERIODO
            Dim mConceptos_Manuales As CLS_COLLECTION_CONCEPTOS
            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS
            mTrabajadorCalc = mTRABAJADOR
            mConceptosCalc = mCONCEPTOS
            mPeriodoPago = mPERIODO
            mConceptos_Manuales = mANUALES


            Dim mLIMITE_INFERIOR As Double
            Dim mCUOTA_FIJA As Double
            Dim mPORCENTAJE As Double

            Dim mTOTAL As Double

            Dim mTotalGravadoProyectado As Double
            Dim mSE_APLICA_ISPT As Double

            Dim mTablasImpuestos As CLS_TABLAS_IMPUESTOS
            Dim mTablasSubsidio As CLS_TABLAS_IMPUESTOS
            Dim mTablasCredito As CLS_TABLAS_IMPUESTOS
            '*****************************************************************************


            'DIAS DEL PERIODO DE CALCULO PARA PRORRATEO
            Dim mDiasPeriodo As Double
            ' DiasProyecta is the number of days that a mid-month base is projected to, and the
            ' divisor that brings the monthly tax back down to this run.
            mDiasPeriodo = gPARAMS02.DiasProyecta


            Dim mDiasDelPeriodo As Double

            ' Days in this run: DVIG + SEPD + DPEND + DVAC + DIASC, less DAUS.
            mDiasDelPeriodo = mConceptosCalc.Item("DVIG").Total + _
                            mConceptosCalc.Item("SEPD").Total + _
                            mConceptosCalc.Item("DPEND").Total + _
                            mConceptosCalc.Item("DVAC").Total

            mDiasDelPeriodo = mDiasDelPeriodo + mConceptosCalc.Item("DIASC").Total 'Dias cotizados
            mDiasDelPeriodo = mDiasDelPeriodo - mConceptosCalc.Item("DAUS").Total


            '******************************************************************************
            ' SALDOS DE CONCEPTOS MENSUALES
            '******************************************************************************

            Dim mDiasDelPeriodoMen As Double

            ' The same day count taken from the month-to-date accumulations. Mid-month it is added
            ' to this run's days to spread the combined taxable amount.
            mDiasDelPeriodoMen = mConceptos_Manuales.Item("DVIG").AcumuladoMensual + _
                            mConceptos_Manuales.Item("SEPD").AcumuladoMensual + _
                            mConceptos_Manuales.Item("DPEND").AcumuladoMensual + _
                            mConceptos_Manuales.Item("DVAC").AcumuladoMensual + _
                            mConceptos_Manuales.Item("DIASC").AcumuladoMensual
            mDiasDelPeriodoMen = mDiasDelPeriodoMen - mConceptos_Manuales.Item("DAUS").AcumuladoMensual

            ' Tax and credit are computed only when this run has taxable income in PGR1 or PSGR.
            ' Otherwise IMP1, SUBS and CRED are zeroed, and the net below becomes 0.
            If mConceptosCalc.Item("PGR1").Total + mConceptosCalc.Item("PSGR").Total > 0 Then
                ' At month end, the base is the actual month total (accumulated plus current) with
                ' no projection, as long as this run has positive days; otherwise it is 0.
                If mPeriodoPago.IsMesFin Then
                    mTotalGravadoProyectado = IIf(mDiasDelPeriodo > 0, (mConceptos_Manuales.Item("PGR1").AcumuladoMensual + mConceptosCalc.Item("PGR1").Total + mConceptos_Manuales.Item("PSGR").AcumuladoMensual + mConceptosCalc.Item("PSGR").Total) _
                                                                 , 0)
                Else
                    ' Mid-month, the month-to-date total is spread over the month's days so far and
                    ' stretched to DiasProyecta days. For example, 6,000 over 15 days with
                    ' DiasProyecta 30 projects 12,000. With zero or negative days the base is 0.
                    mTotalGravadoProyectado = IIf(mDiasDelPeriodo > 0, ((mConceptos_Manuales.Item("PGR1").AcumuladoMensual + mConceptosCalc.Item("PGR1").Total + mConceptos_Manuales.Item("PSGR").AcumuladoMensual + mConceptosCalc.Item("PSGR").Total) _
                                                                 / (mDiasDelPeriodo + mDiasDelPeriodoMen)) * mDiasPeriodo, 0)
                End If

                '***********************************************************************************************************
                If mConceptosCalc.Item("PGR1").Cap1 <> 0 Then
                    ' A captured PGR1 (first nonzero of Cap1 to Cap3) replaces both the PGR1 total
                    ' and the base itself. The captured figure is then taxed directly, with no
                    ' projection or accumulation.
                    mConceptosCalc.Item("PGR1").Total = mConceptosCalc.Item("PGR1").Cap1
                    mTotalGravadoProyectado = mConceptosCalc.Item("PGR1").Total
                ElseIf mConceptosCalc.Item("PGR1").Cap2 <> 0 Then
                    mConceptosCalc.Item("PGR1").Total = mConceptosCalc.Item("PGR1").Cap2
                    mTotalGravadoProyectado = mConceptosCalc.Item("PGR1").Total
                ElseIf mConceptosCalc.Item("PGR1").Cap3 <> 0 Then
                    mConceptosCalc.Item("PGR1").Total = mConceptosCalc.Item("PGR1").Cap3
                    mTotalGravadoProyectado = mConceptosCalc.Item("PGR1").Total
                End If

                ' Each table row is looked up by the projected base. Only the tax row and the
                ' credit row are read below.
                mTablasImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTotalGravadoProyectado)
                mTablasSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTotalGravadoProyectado)
                mTablasCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTotalGravadoProyectado)


                mLIMITE_INFERIOR = mTablasImpuestos.LimiteInferior
                mCUOTA_FIJA = mTablasImpuestos.CuotaFija
                mPORCENTAJE = mTablasImpuestos.Excedente / 100

                ' Tax = (base − lower limit) × marginal rate + fixed fee, where Excedente is a
                ' percentage. For example, a base of 12,000 with lower limit 10,000, rate 20 and
                ' fee 1,000 gives 2,000 × 0.20 + 1,000 = 1,400.
                mTOTAL = ((mTotalGravadoProyectado - mLIMITE_INFERIOR) * mPORCENTAJE) + mCUOTA_FIJA

                ' At month end, the month's tax minus IMP1 already charged this month leaves the
                ' difference owed now. Mid-month, the projected monthly tax is prorated to this
                ' run's days, for example 1,400 / 30 × 15 = 700.
                If mPeriodoPago.IsMesFin Then
                    mTOTAL = mTOTAL - mConceptos_Manuales.Item("IMP1").AcumuladoMensual
                Else
                    mTOTAL = (mTOTAL / mDiasPeriodo) * mDiasDelPeriodo
                End If

                mConceptosCalc.Item("IMP1").Total = mTOTAL

                ' A captured IMP1 replaces the computed tax with Cap1. It is applied before the
                ' net below, so it flows into 51 or 51A.
                If mConceptosCalc.Item("IMP1").Capturado Then
                    mConceptosCalc.Item("IMP1").Total = mConceptosCalc.Item("IMP1").Cap1
                End If
                ' SUBS is never computed in this method; it is only set to 0.
                mConceptosCalc.Item("SUBS").Total = 0

                '**************ABRIL 2016**************************************
                mTOTAL = mTablasCredito.CuotaFija

                ' At month end, the table credit minus credit already given this month is scaled
                ' by days in this run over the period's Dias. Mid-month, it is prorated like the
                ' tax. For example, 400 − 200 = 200, then 200 / 15 × 15 = 200.
                If mPeriodoPago.IsMesFin Then
                    mTOTAL = mTOTAL - mConceptos_Manuales.Item("CRED").AcumuladoMensual

                    mTOTAL = mTOTAL / mPeriodoPago.Dias * mDiasDelPeriodo
                Else
                    mTOTAL = (mTOTAL / mDiasPeriodo) * mDiasDelPeriodo

                End If

                ' A captured CRED replaces the computed credit with Cap1 before the net.
                mConceptosCalc.Item("CRED").Total = mTOTAL
                If mConceptosCalc.Item("CRED").Capturado Then
                    mConceptosCalc.Item("CRED").Total = mConceptosCalc.Item("CRED").Cap1
                End If
            Else
                mConceptosCalc.Item("IMP1").Total = 0
                mConceptosCalc.Item("SUBS").Total = 0
                mConceptosCalc.Item("CRED").Total = 0
            End If
            '******************************************************************
            mSE_APLICA_ISPT = mConceptosCalc.Item("IMP1").Total - mConceptosCalc.Item("CRED").Total

            ' A positive net is withheld through 51. A negative net is kept as a negative amount
            ' in 51A. A net of exactly 0 updates neither entry, so both keep their earlier values.
            If mSE_APLICA_ISPT > 0 Then
                mConceptosCalc.Item("51").Total = mSE_APLICA_ISPT
                mConceptosCalc.Item("51A").Total = 0
            ElseIf mSE_APLICA_ISPT < 0 Then
                mConceptosCalc.Item("51").Total = 0
                mConceptosCalc.Item("51A").Total = mSE_APLICA_ISPT

            End If
            '------------------------------------------------------------------------------------------
            '01_ Pago de Sueldos a la fecha de cierre
            '-------------------------------- -------------------------------------------------------------
            'Saldos ISPT, Subsidio, Credito, Dias, Percepciones Gravadas
            If mPeriodoPago.IsMesFin And mConceptosCalc.Item("PERC").Total > 0 Then
                ' Month-end settlement, only when this run has positive PERC. It counts the days
                ' actually worked in the month and then handles a negative IMP1 according to the
                ' worker's refund setting.
                Dim mDiasMes As Integer
                Dim mDiasAusentismosMen As Double
                'DIAS que tiene el mes de las fechas seleccionadas
                mDiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPeriodoPago.FechaInicial), _
                                                       DateAndTime.Month(mPeriodoPago.FechaInicial))

                mDiasAusentismosMen = 0
                ' Despite its name, this counts worked days: current plus month-to-date DVIG,
                ' SEPD, DPEND and DVAC, less DAUS and less DINCAP as a positive number whatever
                ' sign it is stored with. For example, 15 + 15 − (1 + 2) = 27.
                mDiasAusentismosMen = mDiasAusentismosMen + mConceptosCalc.Item("DVIG").Total + _
                                                           mConceptosCalc.Item("SEPD").Total + _
                                                           mConceptosCalc.Item("DPEND").Total + _
                                                           mConceptosCalc.Item("DVAC").Total

                mDiasAusentismosMen = mDiasAusentismosMen - _
                                        (mConceptosCalc.Item("DAUS").Total + _
                                         IIf(mConceptosCalc.Item("DINCAP").Total < 0, mConceptosCalc.Item("DINCAP").Total * -1, mConceptosCalc.Item("DINCAP").Total))

                mDiasAusentismosMen = mDiasAusentismosMen + _
                                         mConceptos_Manuales.Item("DVIG").AcumuladoMensual + _
                                         mConceptos_Manuales.Item("SEPD").AcumuladoMensual + _
                                         mConceptos_Manuales.Item("DPEND").AcumuladoMensual + _
                                         mConceptos_Manuales.Item("DVAC").AcumuladoMensual - _
                                        (mConceptos_Manuales.Item("DAUS").AcumuladoMensual + _
                                         IIf(mConceptos_Manuales.Item("DINCAP").AcumuladoMensual < 0, mConceptos_Manuales.Item("DINCAP").AcumuladoMensual * -1, mConceptos_Manuales.Item("DINCAP").AcumuladoMensual))

                'Devoluciones
                If mTrabajadorCalc.Aplica_Dev_ISR And mConceptosCalc.Item("IMP1").Total < 0 Then
                    ' When refunds are allowed and the month's tax came out negative, the refund
                    ' is stored as a positive amount in 800. 51A becomes the credit prorated over
                    ' worked days, made negative. For example, 400 / 30 × 27 = 360 gives −360.
                    mConceptosCalc.Item("800").Total = mConceptosCalc.Item("IMP1").Total * -1

                    'SALDO A FAVOR
                    mConceptosCalc.Item("51").Total = 0
                    mConceptosCalc.Item("51A").Total = (mConceptosCalc.Item("CRED").Total / mDiasMes) * mDiasAusentismosMen * -1

                    If mConceptosCalc.Item("PERC").Total <= 0 Then
                        mConceptosCalc.Item("IMP1").Total = 0
                        mConceptosCalc.Item("CRED").Total = 0
                        mConceptosCalc.Item("800").Total = 0
                    End If
                ElseIf mTrabajadorCalc.Aplica_Dev_ISR = False And mConceptosCalc.Item("IMP1").Total < 0 Then

                    ' Without refund permission, a negative monthly tax is dropped entirely: IMP1,
                    ' CRED, 51 and 51A are all cleared.
                    mConceptosCalc.Item("IMP1").Total = 0
                    mConceptosCalc.Item("CRED").Total = 0
                    mConceptosCalc.Item("51").Total = 0
                    mConceptosCalc.Item("51A").Total = 0
                End If
            End If

            '*************************************************************************
            'Por aparte para abonos a nomina
            '*****************************************************************
            If mConceptosCalc.Item("51").Capturado Then
                ' Captured 51 or 51A values override the calculation last. If both are captured,
                ' 51A wins because it runs second and zeroes 51.
                mConceptosCalc.Item("51").Total = mConceptosCalc.Item("51").Cap1
                mConceptosCalc.Item("51A").Total = 0
            End If

            If mConceptosCalc.Item("51A").Capturado Then
                mConceptosCalc.Item("51").Total = 0
                mConceptosCalc.Item("51A").Total = mConceptosCalc.Item("51A").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' ISR computed by projecting this run's PGR1 over the pay runs left in the month. The monthly
    ''' tax and credit, less what was already charged this month, are split evenly among those
    ''' remaining runs. PSGR is not part of this base.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            'declaraciones
            Dim mTrabajadorCalc As CLS_TRABAJADORc
            Dim mPeriodoPago As CLS_PERIODO
            Dim mConceptos_Manuales As CLS_COLLECTION_CONCEPTOS
            Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS

            'referencias
            mTrabajadorCalc = mTRABAJADOR
            mConceptosCalc = mCONCEPTOS
            mPeriodoPago = mPERIODO
            mConceptos_Manuales = mANUALES

            'declaraciones
            Dim mLIMITE_INFERIOR As Double
            Dim mCUOTA_FIJA As Double
            Dim mPORCENTAJE As Double

            Dim mTotalGravadoProyectado As Double

            Dim mTOTAL As Double
            Dim mSE_APLICA_ISPT As Double

            Dim mTablasImpuestos As CLS_TABLAS_IMPUESTOS
            Dim mTablasSubsidio As CLS_TABLAS_IMPUESTOS
            Dim mTablasCredito As CLS_TABLAS_IMPUESTOS

            Dim mPeriodoPagoProyecta As Integer

            ' Remaining runs including this one. For example, with 2 runs per month the first
            ' gives 2 − 1 + 1 = 2 and the second gives 1. Values at or below 0 become 1, so the
            ' later divisions never divide by zero.
            mPeriodoPagoProyecta = mPeriodoPago.SecuenciasMes - mPeriodoPago.SecuenciaActual + 1
            If mPeriodoPagoProyecta <= 0 Then mPeriodoPagoProyecta = 1
            'DIAS DEL PERIODO DE CALCULO PARA PRORRATEO

            If mConceptosCalc.Item("PGR1").Capturado Then
                ' A captured PGR1 uses Cap1 as both the PGR1 total and the whole monthly base.
                ' Otherwise, base = current PGR1 × remaining runs + month-to-date PGR1. For
                ' example, 5,000 × 2 + 0 = 10,000 on the first run and 5,000 × 1 + 5,000 = 10,000
                ' on the second.
                mConceptosCalc.Item("PGR1").Total = mConceptosCalc.Item("PGR1").Cap1
                mTotalGravadoProyectado = mConceptosCalc.Item("PGR1").Total
            Else
                mTotalGravadoProyectado = (mConceptosCalc.Item("PGR1").Total * mPeriodoPagoProyecta) + mConceptos_Manuales.Item("PGR1").AcumuladoMensual
            End If


            ' With no positive PGR1 in this run, IMP1, CRED and SUBS are zeroed and the net below
            ' is 0.
            If mConceptosCalc.Item("PGR1").Total > 0 Then

                mTablasImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTotalGravadoProyectado)
                mTablasSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTotalGravadoProyectado)
                mTablasCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTotalGravadoProyectado)

                'ISPT***********************************************************************************************************
                If mConceptosCalc.Item("IMP1").Capturado Then
                    ' A captured IMP1 takes Cap1. Otherwise the monthly tax from table 113 minus
                    ' IMP1 already charged this month is what remains to be charged.
                    mConceptosCalc.Item("IMP1").Total = mConceptosCalc.Item("IMP1").Cap1
                Else
                    mLIMITE_INFERIOR = mTablasImpuestos.LimiteInferior
                    mCUOTA_FIJA = mTablasImpuestos.CuotaFija
                    mPORCENTAJE = mTablasImpuestos.Excedente / 100

                    mTOTAL = ((mTotalGravadoProyectado - mLIMITE_INFERIOR) * mPORCENTAJE) + mCUOTA_FIJA

                    mConceptosCalc.Item("IMP1").Total = mTOTAL - mConceptos_Manuales.Item("IMP1").AcumuladoMensual
                End If

                'Credito Empleo**************************************************************************************************
                If mConceptosCalc.Item("CRED").Capturado Then
                    mConceptosCalc.Item("CRED").Total = mConceptosCalc.Item("CRED").Cap1
                Else
                    mTOTAL = mTablasCredito.CuotaFija
                    ' Without a capture, the remaining credit is the table 115 fixed amount less
                    ' credit already given this month.
                    mConceptosCalc.Item("CRED").Total = mTOTAL - mConceptos_Manuales.Item("CRED").AcumuladoMensual
                End If


                'PRORRATEO **************************************************************************************************
                mConceptosCalc.Item("IMP1").Total = mConceptosCalc.Item("IMP1").Total / mPeriodoPagoProyecta
                ' Together with the IMP1 division just above, this spreads the remaining tax and
                ' credit evenly over the remaining runs, and applies to captured values too. For
                ' example, a monthly tax of 1,400 gives 700 on the first of two runs, then (1,400
                ' − 700) / 1 = 700 on the second.
                mConceptosCalc.Item("CRED").Total = mConceptosCalc.Item("CRED").Total / mPeriodoPagoProyecta


            Else
                mConceptosCalc.Item("IMP1").Total = 0
                mConceptosCalc.Item("CRED").Total = 0
                mConceptosCalc.Item("SUBS").Total = 0
            End If

            ' Net of tax and credit: positive goes to 51, negative stays negative in 51A, and
            ' exactly 0 leaves both untouched.
            mSE_APLICA_ISPT = mConceptosCalc.Item("IMP1").Total - mConceptosCalc.Item("CRED").Total


            If mSE_APLICA_ISPT > 0 Then
                mConceptosCalc.Item("51").Total = mSE_APLICA_ISPT
                mConceptosCalc.Item("51A").Total = 0
            ElseIf mSE_APLICA_ISPT < 0 Then
                mConceptosCalc.Item("51").Total = 0
                mConceptosCalc.Item("51A").Total = mSE_APLICA_ISPT

            End If

            '***************************************************************
            If mConceptosCalc.Item("51").Capturado Then
                ' A captured 51 takes the first nonzero of Cap1 to Cap3. If all three are zero,
                ' the computed 51 stays, but 51A is still cleared.
                If mConceptosCalc.Item("51").Cap1 <> 0 Then
                    mConceptosCalc.Item("51").Total = mConceptosCalc.Item("51").Cap1
                ElseIf mConceptosCalc.Item("51").Cap2 <> 0 Then
                    mConceptosCalc.Item("51").Total = mConceptosCalc.Item("51").Cap2
                ElseIf mConceptosCalc.Item("51").Cap3 <> 0 Then
                    mConceptosCalc.Item("51").Total = mConceptosCalc.Item("51").Cap3
                End If
                mConceptosCalc.Item("51A").Total = 0
            End If

            If mConceptosCalc.Item("51A").Capturado Then
                ' A captured 51A is handled the same way and runs after 51, so when both are
                ' captured 51A wins and 51 is cleared.
                If mConceptosCalc.Item("51A").Cap1 <> 0 Then
                    mConceptosCalc.Item("51A").Total = mConceptosCalc.Item("51A").Cap1
                ElseIf mConceptosCalc.Item("51A").Cap2 <> 0 Then
                    mConceptosCalc.Item("51A").Total = mConceptosCalc.Item("51A").Cap2
                ElseIf mConceptosCalc.Item("51A").Cap3 <> 0 Then
                    mConceptosCalc.Item("51A").Total = mConceptosCalc.Item("51A").Cap3
                End If
                mConceptosCalc.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the calculation to CalculaISRNominaIncisoCMixto, passing the accumulations and the
    ''' Operacion text through unchanged. It is Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal Operacion As String)
        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

#End Region

End Class
