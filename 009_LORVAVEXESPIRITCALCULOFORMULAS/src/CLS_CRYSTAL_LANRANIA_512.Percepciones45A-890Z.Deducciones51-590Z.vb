' Formulas for payroll concepts, each reading and writing entries of a concept collection keyed by
' code strings ("45A", "46", "51", "PGR1", and so on) through their Cap1 to Cap3, Capturado,
' Total, Exento and Gravado values. Perception methods set a concept's Total from captured amounts
' or day-based prorating. Methods 50 and 56B also add their Total into "PGR1", which the ISR
' methods read as the taxable base, so those amounts count only if they run before the ISR
' calculation. The ISR methods take the monthly tax from bracket tables on current totals plus
' month-to-date accumulations held in a second collection. Every method catches its own
' exceptions, shows the message in a message box and returns without a value, so the calculation
' continues with whatever Totals were already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 45A either by prorating a captured monthly amount over payable days or,
    ''' when nothing is captured, for company "006" category "C", as 10% of daily salary per day
    ''' capped at the minimum base times days. For example, Cap1 3000, category "C" and 15 days give
    ''' 3000 / 30 * 15 = 1500, while another category in a 31-day month gives 3000 / 31 * 15 ≈
    ''' 1451.61.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPER As CLS_PERIODO = mPERIODO

                ' Reset first, so any company, branch or category combination that no block below
                ' matches ends with Total and Gravado at 0.
                .Item("45A").Total = 0
                T.LoadKardexBasico()

                Dim mDiasPeriodo As Double = 0
                Dim mDiasDelMes As Double = 0
                Dim mDiasPeriodoAcum As Double = 0
                Dim SALARIOMINIMO As Double


                ' Calendar length of the month holding the period start, for example 31 for a
                ' 31-day month; non-"C" categories divide by it instead of a fixed 30.
                mDiasDelMes = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPER.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPER.FechaInicial))

                ' Payable days are vigente, vacation, SEPD and DPEND days minus absences plus
                ' DIASO, all from the current period; for example 15 + 0 + 0 + 0 - 2 + 1 = 14.
                mDiasPeriodo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDiasPeriodo = mDiasPeriodo - .Item("DAUS").Total
                mDiasPeriodo = mDiasPeriodo + .Item("DIASO").Total

                mDiasPeriodoAcum = A.Item("DVIG").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual
                mDiasPeriodoAcum = mDiasPeriodoAcum - A.Item("DAUS").AcumuladoMensual
                mDiasPeriodoAcum = mDiasPeriodoAcum + A.Item("DIASO").AcumuladoMensual

                ' Chooses the daily UMA only when AplicaUma is exactly "SI", otherwise the
                ' SalarioMinimoDf parameter; IIf evaluates both parameter reads either way.
                SALARIOMINIMO = CType(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)


                SALARIOMINIMO = SALARIOMINIMO * mDiasPeriodo

                ' The company checks below are separate If blocks, not ElseIf, so the Total comes
                ' from whichever block matches; codes are compared after Trim, so padded keys
                ' still match.
                If .Item("45A").Capturado Then

                    If T.ClaveCompania.Trim = "001" Or T.ClaveCompania.Trim = "004" Then
                        If T.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDiasPeriodo
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / mDiasDelMes) * mDiasPeriodo
                        End If

                    End If

                    If T.ClaveCompania.Trim = "005" And T.ClaveSucursal.Trim = "005" Then
                        If T.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDiasPeriodo
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / mDiasDelMes) * mDiasPeriodo
                        End If

                    End If

                    If T.ClaveCompania.Trim = "005" And T.ClaveSucursal.Trim = "012" Then
                        If T.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDiasPeriodo
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / mDiasDelMes) * mDiasPeriodo
                        End If

                    End If

                    If T.ClaveCompania.Trim = "002" Or T.ClaveCompania.Trim = "003" Then
                        If T.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDiasPeriodo
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / mDiasDelMes) * mDiasPeriodo
                        End If

                    End If

                    ' For company "006" only category "S" is prorated from the capture; a captured
                    ' amount for any other category leaves Total at 0.
                    If T.ClaveCompania.Trim = "006" Then
                        If T.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / mDiasDelMes) * mDiasPeriodo
                        End If

                    End If
                Else
                    ' Without a capture only company "006" category "C" gets an amount. For
                    ' example, SueldoDiario 500 over 15 days gives 500 * 0.1 * 15 = 750, kept if
                    ' the rounded cap is higher; with a daily base of 40 the cap is 600 and Total
                    ' becomes 600.
                    If T.ClaveCompania.Trim = "006" Then
                        If T.CategoriaFactor.Trim = "C" Then
                            SALARIOMINIMO = CType(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                            SALARIOMINIMO = SALARIOMINIMO * mDiasPeriodo
                            ' Math.Round with no mode uses banker's rounding, so a cap of exactly
                            ' x.5 goes to the even integer.
                            SALARIOMINIMO = Math.Round(SALARIOMINIMO, 0)
                            .Item("45A").Total = T.SueldoDiario * 0.1 * mDiasPeriodo
                            If .Item("45A").Total > SALARIOMINIMO Then .Item("45A").Total = SALARIOMINIMO
                        End If

                    End If
                End If
                ' The whole 45A amount is taxable: Exento is forced to 0 so Gravado equals Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            ' An exception here leaves 45A at whatever it held when the error occurred, which is 0
            ' if the failure came after the reset.
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs only when the Subsidio_Incap parameter is nonzero. The first nonzero capture wins: Cap1
    ''' is days paid at 40% of daily salary, Cap2 days at the full daily salary, Cap3 a fixed
    ''' amount. For example, SueldoDiario 400 and Cap1 3 give 400 * 0.4 * 3 = 480. With all three at
    ''' 0, Total keeps its previous value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR

                If (gPARAMS02.Subsidio_Incap <> 0) Then

                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = T.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf (.Item("46").Cap2 <> 0) Then
                        .Item("46").Total = T.SueldoDiario * .Item("46").Cap2
                    ElseIf (.Item("46").Cap3 <> 0) Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Parameter value 1 makes the amount fully taxable and 2 fully exempt; any
                    ' other nonzero value sets Total but leaves Exento and Gravado untouched.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If

                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2, Cap3, and whatever Total then holds is added
    ''' into PGR1. Because the addition is cumulative, each extra call in one calculation adds the
    ''' amount again.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf (.Item("50").Cap2 <> 0) Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf (.Item("50").Cap3 <> 0) Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' Feeding PGR1 makes this adjustment part of the taxable base used by the d_51 ISR
                ' methods.
                .Item("PGR1").Total += .Item("50").Total


                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same capture-priority pattern as concept 50: first nonzero capture becomes Total, it is
    ''' accumulated into PGR1, and the amount is marked fully taxable. The extra collection
    ''' parameters are accepted but not read.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf (.Item("56B").Cap2 <> 0) Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf (.Item("56B").Cap3 <> 0) Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured 890Z changes anything, copying Cap1 into Total; otherwise Total keeps its
    ''' prior value, and Exento and Gravado are never set here.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Deduction counterpart of 890Z: when captured, Cap1 becomes the Total of 590Z, otherwise
    ''' nothing changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Computes ISR 51B for items flagged Reglamento 86 by an effective-rate method. It adds each
    ''' item's monthly share (amount / 365 * 30.4) to a monthly salary of SueldoDiario * 30, takes
    ''' the extra tax over the salary-only tax, divides it by the share for a rate, and applies that
    ''' rate to the whole item. For example, 3650 gives a 304 share; if the tax rises by 60.8, the
    ''' rate is 0.2 and the ISR is 730.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim ImpAntes As New CLS_IMPUESTOS
        Dim ImpDespues As New CLS_IMPUESTOS
        Dim mImp As New CLS_IMPUESTOS
        Try
            mCOL_CONCEPTOS = mCONCEPTOS

            Dim mDiasPeriodoAcum As Double = 0
            Dim mDiasDelMes As Double = 0
            Dim mPercepcionMensual As Double = 0

            Dim mLimiteInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mImporte As Double
            Dim mSubsidio As Double
            Dim mDiferenciaPtu As Double
            Dim mISRPTU As Double
            Dim mISRPerc As Double
            Dim mISRPerc_REG As Double
            Dim mISRPerc_PTU As Double
            Dim mISRTOTPTU_REG As Double
            Dim mISRTOTISR_REG As Double

            mDiasDelMes = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))
            mPercepcionMensual = mTRABAJADOR.SueldoDiario * 30
            mISRTOTPTU_REG = 0
            mISRTOTISR_REG = 0

            ' Baseline tax on salary alone. It is computed once, and each item below takes its
            ' difference against this same baseline, not against a base that already includes the
            ' other items.
            ImpAntes.CalculoReglamento113SinSubsEmp_(mPercepcionMensual)

            'Manual (51B)
            If mCOL_CONCEPTOS.Item("51B").Capturado Then
                mCOL_CONCEPTOS.Item("51B").Total = mCOL_CONCEPTOS.Item("51B").Cap1
            Else
                ' The 08A result is assigned to the PTU total, while 31 and 31A add into the
                ' separate ISR total; both are summed into 51B at the end.
                If mCOL_CONCEPTOS.Item("08A").Reglamento = 86 Then
                    mISRPerc_REG = mCOL_CONCEPTOS.Item("08A").Total
                    mISRPerc_PTU = (mISRPerc_REG / 365) * 30.4
                    mImporte = mPercepcionMensual + mISRPerc_PTU
                    ImpDespues.CalculoReglamento113SinSubsEmp_(mImporte)
                    mDiferenciaPtu = ImpDespues.ISPT - ImpAntes.ISPT
                    ' A zero monthly share would make the rate a division by zero, so that item
                    ' contributes 0.
                    If mISRPerc_PTU <> 0 Then
                        mImporte = mDiferenciaPtu / mISRPerc_PTU
                        mISRTOTPTU_REG = mISRPerc_REG * mImporte
                    Else
                        mISRTOTPTU_REG = 0
                    End If
                Else
                    mISRTOTPTU_REG = 0
                End If
                If mCOL_CONCEPTOS.Item("31").Reglamento = 86 Then
                    ' For concept 31 only the taxable part counts: the exempt amount in EX31 is
                    ' subtracted before prorating.
                    mISRPerc_REG = mCOL_CONCEPTOS.Item("31").Total - mCOL_CONCEPTOS.Item("EX31").Total
                    mISRPerc_PTU = (mISRPerc_REG / 365) * 30.4
                    mImporte = mPercepcionMensual + mISRPerc_PTU
                    ImpDespues.CalculoReglamento113SinSubsEmp_(mImporte)
                    mDiferenciaPtu = ImpDespues.ISPT - ImpAntes.ISPT
                    If mISRPerc_PTU <> 0 Then
                        mImporte = mDiferenciaPtu / mISRPerc_PTU
                        mISRTOTISR_REG += mISRPerc_REG * mImporte
                    Else
                        mISRTOTISR_REG += 0
                    End If
                Else
                    mISRTOTISR_REG += 0
                End If
                If mCOL_CONCEPTOS.Item("31A").Reglamento = 86 Then
                    mISRPerc_REG = mCOL_CONCEPTOS.Item("31A").Total
                    mISRPerc_PTU = (mISRPerc_REG / 365) * 30.4
                    mImporte = mPercepcionMensual + mISRPerc_PTU
                    ImpDespues.CalculoReglamento113SinSubsEmp_(mImporte)
                    mDiferenciaPtu = ImpDespues.ISPT - ImpAntes.ISPT
                    If mISRPerc_PTU <> 0 Then
                        mImporte = mDiferenciaPtu / mISRPerc_PTU
                        mISRTOTISR_REG += mISRPerc_REG * mImporte
                    Else
                        mISRTOTISR_REG += 0
                    End If
                Else
                    mISRTOTISR_REG += 0
                End If

                mCOL_CONCEPTOS.Item("51B").Total = mISRTOTISR_REG + mISRTOTPTU_REG
                ' A negative combined result is floored at 0, so 51B is never negative when
                ' calculated.
                If mCOL_CONCEPTOS.Item("51B").Total < 0 Then
                    mCOL_CONCEPTOS.Item("51B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Thin wrapper that lets a subclass override the table-based ISR while keeping the common
    ''' error message handling.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Monthly ISR with projection. The taxable income PGR1 + PSGR, actual at month end and
    ''' otherwise projected to DiasProyecta days, is taxed from bracket table 113. The tax is
    ''' reduced by what was already withheld this month or scaled to the current days, and
    ''' employment subsidy from table 115 is handled the same way. The net amount goes to 51 when
    ''' positive or to 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim T As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                T = mTRABAJADOR
                Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES


                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double
                Dim mImporte As Double

                Dim mImpuesto As Double

                Dim mSubsidioSalario As Double
                Dim mSubsPorEmpleo As Double
                Dim mSubsidio As Double
                Dim mISRDif As Double

                Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS
                Dim mTablaSubsidiosSalario As CLS_TABLAS_IMPUESTOS
                Dim mTablaSubsidiosEmpleo As CLS_TABLAS_IMPUESTOS
                Dim mPercepcionInsistente As Double


                Dim mDiasPeriodoAcum As Double = 0
                Dim mDiasPeriodoAcumAnual As Double = 0

                Dim mDiasProyecta As Double


                mDiasProyecta = gPARAMS02.DiasProyecta

                ' Current days are DVIG + SEPD + DPEND + DVAC + DIASC minus DAUS; the next two
                ' lines build the same count from month-to-date accumulations.
                mDiasPeriodoAcum = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                mDiasPeriodoAcum = mDiasPeriodoAcum - .Item("DAUS").Total

                mDiasPeriodoAcumAnual = A.Item("DVIG").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual + A.Item("DIASC").AcumuladoMensual
                mDiasPeriodoAcumAnual = mDiasPeriodoAcumAnual - A.Item("DAUS").AcumuladoMensual

                ' With no positive taxable income in the current period, IMP1, SUBS and CRED are
                ' all zeroed instead of calculated.
                If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then

                    If mPER.IsMesFin Then
                        ' At month end the base is the real month total, accumulated plus current;
                        ' it falls to 0 if the current day count is not positive.
                        mPercepcionInsistente = IIf(mDiasPeriodoAcum > 0, A.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + A.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                    Else
                        ' Outside month end the income is projected: month-to-date plus current
                        ' PGR1 and PSGR, divided by month-to-date plus current days, times DiasProyecta.
                        ' For example, 6000 over 15 days with DiasProyecta 30.4 gives 12160. With
                        ' zero or negative days the base is 0, which avoids dividing by zero.
                        mPercepcionInsistente = IIf(mDiasPeriodoAcum > 0, (A.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + A.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (mDiasPeriodoAcum + mDiasPeriodoAcumAnual) * mDiasProyecta, 0)
                    End If

                    ' A captured PGR1, first nonzero of Cap1 to Cap3, replaces both the PGR1 Total
                    ' and the tax base, so the projection above is discarded.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mPercepcionInsistente = .Item("PGR1").Total
                    ElseIf (.Item("PGR1").Cap2 <> 0) Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        mPercepcionInsistente = .Item("PGR1").Total
                    ElseIf (.Item("PGR1").Cap3 <> 0) Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        mPercepcionInsistente = .Item("PGR1").Total
                    End If


                    ' Each lookup picks the bracket whose range holds the base; only the 113 tax
                    ' bracket and the 115 subsidy bracket are read below.
                    mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepcionInsistente)
                    mTablaSubsidiosSalario = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepcionInsistente)
                    mTablaSubsidiosEmpleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepcionInsistente)

                    mLimiteInferior = mTablaImpuestos.LimiteInferior
                    mCuotaFija = mTablaImpuestos.CuotaFija
                    mExcedente = mTablaImpuestos.Excedente / 100
                    ' Tax is the excess over the lower limit times the marginal percentage, plus
                    ' the fixed fee. For example, base 12160, limit 10000, Excedente 21.36 and fee
                    ' 900 give 2160 * 0.2136 + 900 ≈ 1361.38.
                    mImporte = ((mPercepcionInsistente - mLimiteInferior) * mExcedente) + mCuotaFija

                    ' At month end the tax already recorded in IMP1 this month is subtracted, so
                    ' only the remainder is charged. Otherwise the monthly tax is prorated to the
                    ' current days, for example 1361.38 / 30.4 * 15 ≈ 671.73.
                    If mPER.IsMesFin Then
                        mImporte = mImporte - A.Item("IMP1").AcumuladoMensual
                    Else
                        mImporte = (mImporte / mDiasProyecta) * mDiasPeriodoAcum
                    End If

                    .Item("IMP1").Total = mImporte
                    ' A captured IMP1 replaces the calculated tax with Cap1.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0
                    ' Subsidy starts as the bracket's fixed amount. At month end the accumulated
                    ' CRED is removed and the remainder is prorated by period days; otherwise it
                    ' is prorated over DiasProyecta.
                    mSubsPorEmpleo = mTablaSubsidiosEmpleo.CuotaFija

                    If mPER.IsMesFin Then
                        mSubsPorEmpleo = mSubsPorEmpleo - A.Item("CRED").AcumuladoMensual
                        mSubsPorEmpleo = (mSubsPorEmpleo / mPER.Dias) * mDiasPeriodoAcum
                    Else
                        mSubsPorEmpleo = (mSubsPorEmpleo / mDiasProyecta) * mDiasPeriodoAcum
                    End If

                    '********************************************
                    '***** INICIO : CALCULO EN PROYECTADO *******
                    '********************************************


                    .Item("CRED").Total = mSubsPorEmpleo
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                    '********************************************
                    '***** FIN : CALCULO EN PROYECTADO **********
                    '********************************************
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' Positive net tax goes to 51 and negative goes to 51A, kept as a negative number.
                ' When the net is exactly 0, neither line runs and 51 and 51A keep their previous
                ' Totals.
                mISRDif = .Item("IMP1").Total - .Item("CRED").Total

                If mISRDif > 0 Then
                    .Item("51").Total = mISRDif
                    .Item("51A").Total = 0
                ElseIf mISRDif < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISRDif
                End If

                ' Month-end correction when there are perceptions. The day count combines current
                ' and accumulated days minus absences and incapacity; IIf takes DINCAP as its
                ' absolute value, so a negative value still reduces the count.
                If mPER.IsMesFin And .Item("PERC").Total > 0 Then
                    Dim mDiasDelMes01 As Integer = System.DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPER.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPER.FechaInicial))

                    Dim mDiasPeriodoSACR181004 As Double = 0

                    mDiasPeriodoSACR181004 += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    mDiasPeriodoSACR181004 = mDiasPeriodoSACR181004 - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                    mDiasPeriodoSACR181004 += A.Item("DVIG").AcumuladoMensual + A.Item("SEPD").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual
                    mDiasPeriodoSACR181004 = mDiasPeriodoSACR181004 - (A.Item("DAUS").AcumuladoMensual + IIf(A.Item("DINCAP").AcumuladoMensual < 0, A.Item("DINCAP").AcumuladoMensual * -1, A.Item("DINCAP").AcumuladoMensual))

                    ' For workers with Aplica_Dev_ISR and negative tax, the refund goes to 800 as
                    ' a positive amount. 51A becomes the subsidy prorated by days over the
                    ' calendar month and negated, for example CRED 300 with 31 days in a 31-day
                    ' month gives -300.
                    If T.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / mDiasDelMes01 * mDiasPeriodoSACR181004 * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf Not T.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captured net values override everything above; 51A is checked last, so if both
                ' are captured 51A wins and 51 ends at 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & T.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Spreads the monthly tax evenly over the payroll runs left in the month. Remaining runs are
    ''' SecuenciasMes - SecuenciaActual + 1, with a floor of 1; for example, 4 runs and the current
    ''' one being 2 give 3. The base assumes each remaining run pays the current PGR1: 5000 * 3 +
    ''' 5000 accumulated = 20000.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim T As CLS_TRABAJADORc
        Try
            With mCONCEPTOS
                T = mTRABAJADOR
                Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim SecuenciasRestantesPeriodo As Integer
                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double
                Dim mImporte As Double

                Dim mImpuesto As Double

                Dim mSubsidioSalario As Double
                Dim mSubsPorEmpleo As Double
                Dim mSubsidio As Double
                Dim mISRDif As Double

                Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS
                Dim mTablaSubsidiosSalario As CLS_TABLAS_IMPUESTOS
                Dim mTablaSubsidiosEmpleo As CLS_TABLAS_IMPUESTOS
                Dim mPercepcionInsistente As Double

                SecuenciasRestantesPeriodo = mPER.SecuenciasMes - mPER.SecuenciaActual + 1
                If SecuenciasRestantesPeriodo <= 0 Then SecuenciasRestantesPeriodo = 1

                'inicio insistencia de pgravado

                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mPercepcionInsistente = .Item("PGR1").Total
                Else
                    ' Without a capture the current PGR1 is projected onto every remaining run and
                    ' added to what was already paid this month.
                    mPercepcionInsistente = .Item("PGR1").Total * SecuenciasRestantesPeriodo + A.Item("PGR1").AcumuladoMensual
                End If

                ' The check uses PGR1 after any capture, so a captured zero or negative amount
                ' zeroes the tax lines.
                If .Item("PGR1").Total > 0 Then

                    mTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPercepcionInsistente)
                    mTablaSubsidiosSalario = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPercepcionInsistente)
                    mTablaSubsidiosEmpleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPercepcionInsistente)
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLimiteInferior = mTablaImpuestos.LimiteInferior
                        mCuotaFija = mTablaImpuestos.CuotaFija
                        mExcedente = mTablaImpuestos.Excedente / 100
                        mImporte = ((mPercepcionInsistente - mLimiteInferior) * mExcedente) + mCuotaFija

                        ' Subtracting the month's accumulated IMP1 leaves only the tax still owed
                        ' for the month.
                        .Item("IMP1").Total = mImporte - A.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        mSubsPorEmpleo = mTablaSubsidiosEmpleo.CuotaFija
                        .Item("CRED").Total = mSubsPorEmpleo - A.Item("CRED").AcumuladoMensual
                    End If

                    ' Both the remaining tax and the remaining subsidy, captured values included,
                    ' are divided among the runs left; for example, 900 still owed over 3 runs
                    ' charges 300 now.
                    .Item("IMP1").Total = .Item("IMP1").Total / SecuenciasRestantesPeriodo
                    .Item("CRED").Total = .Item("CRED").Total / SecuenciasRestantesPeriodo

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                mISRDif = .Item("IMP1").Total - .Item("CRED").Total

                If mISRDif > 0 Then
                    .Item("51").Total = mISRDif
                    .Item("51A").Total = 0
                ElseIf mISRDif < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISRDif
                End If

                ' Unlike d_51_ISPT_, a captured 51 or 51A here takes the first nonzero of Cap1 to
                ' Cap3. The 51A block runs last, so it wins when both are captured.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf (.Item("51").Cap2 <> 0) Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf (.Item("51").Cap3 <> 0) Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf (.Item("51A").Cap2 <> 0) Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf (.Item("51A").Cap3 <> 0) Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & T.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Delegates to the mixed subsidy calculation, passing Operacion through unchanged; it is
    ''' Overridable so a subclass can replace the method.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

End Class
End Namespace
