' Computes payroll concept totals for one worker and one period: two perceptions (46 and 50), the
' 51 family of tax deductions, the 52 contribution from a dated rate table, and 53 union dues.
' Each function takes the worker, the period and the concept collection, reads captured amounts
' (Cap1 to Cap3) and other concepts' totals, and writes Total, and sometimes Exento, Gravado or
' Saldo, back into that same collection. The perception functions add into PGR1, which the 51 tax
' functions then read as their base, so the perceptions must run first. Wherever captures are read
' in order, the first nonzero of Cap1, Cap2 and Cap3 wins. Errors are shown in a message box, and
' the 51 table functions and 52 also rethrow them.
#Region "Option/Imports"
Option Explicit On
Option Strict Off

Imports System
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

#Region "FORMULAS"
    '******************************
    ' (46) SUBSIDIO POR INCAPACIDAD
    '******************************
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is taken as days paid at 40% of SueldoDiario, e.g. SueldoDiario 500 and
                ' Cap1 3 give 500 × 0.4 × 3 = 600. Cap2 and Cap3 are taken as amounts. If all
                ' three are zero, Total keeps whatever value it already had.
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If

                ' PGR1 is the running base that the 51 tax functions read, so this must run before
                ' them, and running it twice adds the amount twice.
                .Item("PGR1").Total += .Item("46").Total
                ' Exento is forced to zero, so the whole total ends up in Gravado.
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    '****************************
    ' (50) AJUSTE A 13 SUELDO NETOS
    '****************************
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same precedence as concept 46, but here Cap1 is an amount rather than days.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' Feeds the same PGR1 base as concept 46 does, with the same ordering rule.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ' versión Febrero 2009.
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the Catch can put the worker's Clave in the message.
        Dim mTRAB As CLS_TRABAJADORc = Nothing

        Try
            mTRAB = mTRABAJADOR

            With mCONCEPTOS
                Dim mBASE_CALCULO As Double
                Dim mCALCULO_ISPT As Double
                Dim mCALCULO_SUBSIDIO As Double
                Dim mCALCULO_DIFERENCIA As Double

                ' The base is whatever PGR1 holds after the perception functions have added into
                ' it.
                mBASE_CALCULO = .Item("PGR1").Total

                mCALCULO_ISPT = 0
                mCALCULO_SUBSIDIO = 0
                ' A zero or negative base skips both table lookups, so IMP1 and CRED both become
                ' zero.
                If mBASE_CALCULO > 0 Then
                    mCALCULO_ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE_CALCULO)
                    mCALCULO_SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE_CALCULO)
                End If

                .Item("IMP1").Total = mCALCULO_ISPT
                .Item("CRED").Total = mCALCULO_SUBSIDIO

                ' Example: IMP1 1200 and CRED 300 give 900, so 51 = 900 and 51A = 0. IMP1 200 and
                ' CRED 350 give −150, so 51 = 0 and 51A = −150, and the negative value is kept. A
                ' difference of exactly zero assigns neither concept, so both keep their earlier
                ' totals.
                mCALCULO_DIFERENCIA = .Item("IMP1").Total - .Item("CRED").Total

                If mCALCULO_DIFERENCIA > 0 Then
                    .Item("51").Total = mCALCULO_DIFERENCIA
                    .Item("51A").Total = 0
                ElseIf mCALCULO_DIFERENCIA < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mCALCULO_DIFERENCIA
                End If

                ' captura. 
                If .Item("51").Capturado Then
                    ' Capturing 51 clears 51A, and capturing 51A clears 51. The 51A block runs
                    ' second, so when both are flagged, 51 ends at zero. If a flagged concept has
                    ' all three captures at zero, its total keeps the computed value, or zero once
                    ' the other block has cleared it.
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
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRAB.Clave.Trim & "): " & ex.Message)
            ' Rethrowing after the message stops the caller's run, unlike the perception
            ' functions, which only show the error.
            Throw
        End Try
    End Function
    ' versiones Febrero 2008.
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc = Nothing

        Try
            mTRAB = mTRABAJADOR

            With mCONCEPTOS
                Dim mDIAS_CALCULO As Double
                Dim mDIAS_ANUALES As Double
                Dim mLIMITE_INFERIOR As Double
                Dim mCUOTA_FIJA As Double
                Dim mEXCEDENTE As Double
                Dim mCALCULO_ISPT As Double
                Dim mCALCULO_SUBSIDIO_A_EMPLEO As Double
                Dim mLIMITE_INFERIOR_A_EMPLEO As Double
                Dim mCUOTA_FIJA_A_EMPLEO As Double
                Dim mEXCEDENTE_A_EMPLEO As Double
                Dim mCALCULO_CREDITO_SALARIO As Double
                Dim mCALCULO_DIFERENCIA As Double
                Dim mBASE_CALCULO As Double

                ' A capture on 51 skips the whole calculation, so IMP1, CRED, SUBN and 51A are
                ' left exactly as they were.
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                Else ' Cuando no hay captura del percepcion gravada de impuestos.
                    ' Period days are DVIG + DIAS + DPEND. The monthly days are the same three
                    ' concepts' AcumuladoMensual, which are used later to rescale a negative
                    ' difference.
                    mDIAS_CALCULO = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                    mDIAS_ANUALES = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DIAS").AcumuladoMensual
                    ' In the first period of the month, the base is PGR1 projected to 30 days,
                    ' e.g. 7500 over 15 days gives 15000. In later periods, the base is this
                    ' period's PGR1 plus the PGR1 already accumulated this month, so the tax
                    ' covers the month to date.
                    If mPERIODO.IsMesInicio Then
                        If mDIAS_CALCULO > 0 Then
                            mBASE_CALCULO = (.Item("PGR1").Total / mDIAS_CALCULO) * 30
                        Else
                            mBASE_CALCULO = 0
                        End If
                    Else
                        mBASE_CALCULO = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' A PGR1 capture replaces the PGR1 total and always recomputes the base as a
                    ' 30-day projection, whatever IsMesInicio is. Zero days give a base of 0.
                    If .Item("PGR1").Capturado Then
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                        End If

                        If mDIAS_CALCULO > 0 Then
                            mBASE_CALCULO = (.Item("PGR1").Total / mDIAS_CALCULO) * 30
                        Else
                            mBASE_CALCULO = 0
                        End If
                    End If

                    ' Busqueda en tabla.
                    Dim RowImpuestos113 As CLS_TABLAS_IMPUESTOS
                    Dim RowImpuestos114 As CLS_TABLAS_IMPUESTOS
                    Dim RowImpuestos115 As CLS_TABLAS_IMPUESTOS
                    ' One row is looked up in each table for the same base. The 113 row drives the
                    ' tax, the 114 row drives SUBN, and only the fixed fee of the 115 row is used,
                    ' for CRED.
                    RowImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE_CALCULO)
                    RowImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE_CALCULO)
                    RowImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE_CALCULO)

                    ' Desde.
                    mLIMITE_INFERIOR = RowImpuestos113.LimiteInferior
                    ' Cuota fija.
                    mCUOTA_FIJA = RowImpuestos113.CuotaFija
                    ' Porcentaje.
                    mEXCEDENTE = RowImpuestos113.Excedente / 100
                    ' Calculo I.
                    mCALCULO_ISPT = ((mBASE_CALCULO - mLIMITE_INFERIOR) * mEXCEDENTE) + mCUOTA_FIJA
                    ' The first period prorates the monthly tax to its days, e.g. 2000 / 30 × 15 =
                    ' 1000. Later periods subtract the IMP1 already accumulated, so the month's
                    ' IMP1 adds up to the monthly tax. This can turn negative, which is handled
                    ' further down.
                    If mPERIODO.IsMesInicio Then
                        .Item("IMP1").Total = (mCALCULO_ISPT / 30) * mDIAS_CALCULO
                    Else
                        .Item("IMP1").Total = mCALCULO_ISPT - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    mLIMITE_INFERIOR_A_EMPLEO = RowImpuestos114.LimiteInferior
                    mCUOTA_FIJA_A_EMPLEO = RowImpuestos114.CuotaFija
                    mEXCEDENTE_A_EMPLEO = RowImpuestos114.Excedente / 100
                    ' The marginal amount is multiplied by both the 113 rate and the 114 rate,
                    ' then the 114 fee is added, and the result is scaled by
                    ' gPARAMS02.FactorSubcidio.
                    mCALCULO_SUBSIDIO_A_EMPLEO = ((((mBASE_CALCULO - mLIMITE_INFERIOR_A_EMPLEO) * mEXCEDENTE * mEXCEDENTE_A_EMPLEO) + mCUOTA_FIJA_A_EMPLEO) * gPARAMS02.FactorSubcidio)
                    If mPERIODO.IsMesInicio Then
                        ' SUBN is the unscaled amount minus the scaled one, i.e. amount × (1 −
                        ' FactorSubcidio). For example, 400 with a factor of 0.75 gives 400 − 300
                        ' = 100. It is then prorated or netted against the accumulated SUBN, in
                        ' the same way as IMP1.
                        .Item("SUBN").Total = ((((mBASE_CALCULO - mLIMITE_INFERIOR_A_EMPLEO) * mEXCEDENTE * mEXCEDENTE_A_EMPLEO) + mCUOTA_FIJA_A_EMPLEO) - mCALCULO_SUBSIDIO_A_EMPLEO) / 30 * mDIAS_CALCULO
                    Else
                        .Item("SUBN").Total = ((((mBASE_CALCULO - mLIMITE_INFERIOR_A_EMPLEO) * mEXCEDENTE * mEXCEDENTE_A_EMPLEO) + mCUOTA_FIJA_A_EMPLEO) - mCALCULO_SUBSIDIO_A_EMPLEO) - mANUALES.Item("SUBN").AcumuladoMensual
                    End If

                    mCALCULO_CREDITO_SALARIO = RowImpuestos115.CuotaFija
                    If mPERIODO.IsMesInicio Then
                        ' The credit from the 115 fixed fee is prorated in the first period, or
                        ' reduced by the CRED already accumulated this month.
                        .Item("CRED").Total = mCALCULO_CREDITO_SALARIO / 30 * mDIAS_CALCULO
                    Else
                        .Item("CRED").Total = mCALCULO_CREDITO_SALARIO - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' A CRED capture overrides the computed credit before the difference below is
                    ' taken.
                    If .Item("CRED").Capturado Then
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If
                    End If

                    ' SUBS is read as it already stands in the collection; this function never
                    ' writes SUBS.
                    mCALCULO_DIFERENCIA = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                    If mCALCULO_DIFERENCIA > 0 Then
                        .Item("51").Total = mCALCULO_DIFERENCIA
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                        ' When the difference is zero or negative: in the first period it goes
                        ' straight to 51A. Otherwise, if no 51 was accumulated and no PGR1 was
                        ' accumulated either, it is rescaled to all the month's days, e.g. −60 /
                        ' 30 × 20 = −40. If 51 was accumulated, 51 reverses it and 51A takes the
                        ' rest, e.g. a difference of −100 with 250 accumulated gives 51 = −250 and
                        ' 51A = −100 + 250 = 150.
                        If mPERIODO.IsMesInicio Then
                            .Item("51A").Total = mCALCULO_DIFERENCIA
                        Else
                            If mANUALES.Item("51").AcumuladoMensual = 0 Then
                                If mANUALES.Item("PGR1").AcumuladoMensual = 0 Then
                                    mCALCULO_DIFERENCIA = (mCALCULO_DIFERENCIA / 30) * (mDIAS_CALCULO + mDIAS_ANUALES)
                                End If

                                .Item("51A").Total = mCALCULO_DIFERENCIA
                            Else
                                .Item("51").Total = mANUALES.Item("51").AcumuladoMensual * -1
                                .Item("51A").Total = mCALCULO_DIFERENCIA - .Item("51").Total
                            End If
                        End If
                    End If

                    ' A negative IMP1 is moved, as a positive amount, into concept 800, and both
                    ' 51 and 51A are zeroed. This runs after the difference logic, so it overrides
                    ' that logic.
                    If .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                    ' The 51A capture is applied last, so it wins over everything computed above.
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
            Throw
        End Try
    End Function
    ' versión Noviembre/2010.
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim iSUELDO As Double
        Dim iPTU_DIAS As Double
        Dim iPTU_SUELDO As Double
        Dim iPTU_ISPT As Double
        Dim iPTU_RATIO As Double
        Dim iMONTO_30 As Double
        Dim iSUB_30 As Double
        Dim iMONTO_21 As Double
        Dim iSUB_21 As Double
        Dim iDIAS_MES As Integer
        Dim impuesto113 As New CLS_IMPUESTOS
        Dim impuesto113_30 As New CLS_IMPUESTOS
        Dim impuesto113_21 As New CLS_IMPUESTOS
        '
        Try
            mCON = mCONCEPTOS
            ' A fixed 30-day month is used here, while the later variants use the real number of
            ' days in FechaInicial's month.
            iDIAS_MES = 30
            iSUELDO = mTRABAJADOR.SueldoDiario * iDIAS_MES
            ' The tax on the salary alone is the reference. Subtracting it from the tax on salary
            ' plus share gives the tax caused by the share alone.
            impuesto113.CalculoReglamento113SinSubsEmp_(iSUELDO)
            '
            ' Sueldo 30.
            If mCON.Item("30").Reglamento = 86 Then
                If mCON.Item("51B").Capturado Then
                    iSUB_30 = mCON.Item("51B").Cap1
                Else
                    ' Example: a taxable 30 amount of 36500 gives a share of 36500 / 365 × 30 =
                    ' 3000. If that share adds 600 of tax, the ratio is 0.2, and 36500 × 0.2 =
                    ' 7300 goes into this part.
                    iMONTO_30 = mCON.Item("30").Total - mCON.Item("EX30").Total
                    iPTU_DIAS = (iMONTO_30 / 365) * iDIAS_MES
                    iPTU_SUELDO = iSUELDO + iPTU_DIAS
                    impuesto113_30.CalculoReglamento113SinSubsEmp_(iPTU_SUELDO)
                    iPTU_ISPT = impuesto113_30.ISPT - impuesto113.ISPT
                    ' A zero share, for example when the total equals its exempt part, gives zero
                    ' instead of dividing by zero.
                    If iPTU_DIAS <> 0 Then
                        iPTU_RATIO = iPTU_ISPT / iPTU_DIAS
                        iSUB_30 = iMONTO_30 * iPTU_RATIO
                    Else
                        iSUB_30 = 0
                    End If
                End If
            Else
                iSUB_30 = 0
            End If
            '
            ' Sueldo 21.
            If mCON.Item("21").Reglamento = 86 Then
                ' These are the same steps for concept 21, but without any capture check.
                iMONTO_21 = mCON.Item("21").Total - mCON.Item("EX21").Total
                iPTU_DIAS = (iMONTO_21 / 365) * iDIAS_MES
                iPTU_SUELDO = iSUELDO + iPTU_DIAS
                impuesto113_21.CalculoReglamento113SinSubsEmp_(iPTU_SUELDO)
                iPTU_ISPT = impuesto113_21.ISPT - impuesto113.ISPT
                If iPTU_DIAS <> 0 Then
                    iPTU_RATIO = iPTU_ISPT / iPTU_DIAS
                    iSUB_21 = iMONTO_21 * iPTU_RATIO
                Else
                    iSUB_21 = 0
                End If
            Else
                iSUB_21 = 0
            End If
            '
            mCON.Item("51B").Total = iSUB_30 + iSUB_21
            ' Periods flagged IsEspecial but not IsEspecial2 zero out 51, 51A, IMP1 and CRED, so
            ' 51B is the only tax left for them.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCON.Item("51A").Total = 0
                mCON.Item("51").Total = 0
                mCON.Item("IMP1").Total = 0
                mCON.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    '
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim iSUELDO As Double
        Dim iPTU_DIAS As Double
        Dim iPTU_SUELDO As Double
        Dim iPTU_ISPT As Double
        Dim iPTU_RATIO As Double
        Dim iMONTO_30 As Double
        Dim iSUB_30 As Double
        Dim iDIAS_MES As Integer
        Dim impuesto113 As New CLS_IMPUESTOS
        Dim impuesto113_30 As New CLS_IMPUESTOS
        Dim impuesto113_40 As New CLS_IMPUESTOS
        '
        Try
            mCON = mCONCEPTOS
            ' The salary uses the real number of days in the month, but the share below is scaled
            ' by 30.4, not by those days.
            iDIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            iSUELDO = mTRABAJADOR.SueldoDiario * iDIAS_MES
            impuesto113.CalculoReglamento113SinSubsEmp_(iSUELDO)
            '
            ' Sueldo 30.
            If mCON.Item("25").Reglamento = 86 Then
                ' Concept 25's whole total is used with no exempt part subtracted, and the result
                ' replaces 51B outright.
                iMONTO_30 = mCON.Item("25").Total
                iPTU_DIAS = (iMONTO_30 / 365) * 30.4
                iPTU_SUELDO = iSUELDO + iPTU_DIAS
                impuesto113_30.CalculoReglamento113SinSubsEmp_(iPTU_SUELDO)
                iPTU_ISPT = impuesto113_30.ISPT - impuesto113.ISPT
                If iPTU_DIAS <> 0 Then
                    iPTU_RATIO = iPTU_ISPT / iPTU_DIAS
                    iSUB_30 = iMONTO_30 * iPTU_RATIO
                Else
                    iSUB_30 = 0
                End If
            Else
                iSUB_30 = 0
            End If
            mCON.Item("51B").Total = iSUB_30

        Catch ex As Exception
            MessageBox.Show("CLS_BRISAVAN.d_51x_REGLAMENTO_86_PTU : " & ex.Message)
        End Try
    End Function
    '****************************
    ' (51) REGLAMENTO 79
    '****************************
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSUELDO_MENSUAL As Double
        Dim mDIAS_MES As Integer

        Dim mTASA As Double = 0
        Dim mCALCULO As Double

        Dim regla_79 As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                ' Rate = tax on the monthly salary ÷ monthly salary, applied to PGR3. Example:
                ' salary 30000 with tax 4500 gives 0.15, so a PGR3 of 10000 puts 1500 into 51C.
                mDIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mSUELDO_MENSUAL = mTRABAJADOR.SueldoDiario * mDIAS_MES

                regla_79.CalculoReglamento113_(mSUELDO_MENSUAL)
                mTASA = regla_79.ISPT / mSUELDO_MENSUAL

                mCALCULO = .Item("PGR3").Total * mTASA

                .Item("51C").Total = mCALCULO
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    '
    ' Ajuste a ISPT Anual. 18-Ene-2016.
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oConcepto As CLS_CONCEPTO

            ' Without a 51D capture nothing changes. With one, Cap1 replaces 51B and the 51D total
            ' is cleared, so this has to run after any function that writes 51B.
            oConcepto = mCONCEPTOS.Item("51D")

            If oConcepto.Capturado Then
                mCONCEPTOS.Item("51B").Total = oConcepto.Cap1
                oConcepto.Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ' versión 14.01.2013.
    Public Function d_51B_REGLAMENTO_86(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim iSUELDO As Double
        Dim iPTU_DIAS As Double
        Dim iPTU_SUELDO As Double
        Dim iPTU_ISPT As Double
        Dim iPTU_RATIO As Double
        Dim iMONTO_30 As Double
        Dim iSUB_30 As Double
        Dim iMONTO_21 As Double
        Dim iSUB_21 As Double
        Dim iDIAS_MES As Integer
        Dim impuesto113 As New CLS_IMPUESTOS
        Dim impuesto113_30 As New CLS_IMPUESTOS
        Dim impuesto113_21 As New CLS_IMPUESTOS

        Try
            With mTRABAJADOR
                mCON = mCONCEPTOS
                mPER = mPERIODO
                ' Unlike the variant above, this one checks no Reglamento and no capture. It
                ' always computes the parts for 30 and 21 with the 30.4 scaling and overwrites
                ' 51B.
                iDIAS_MES = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                iSUELDO = .SueldoDiario * iDIAS_MES
                impuesto113.CalculoReglamento113_(iSUELDO)

                iMONTO_30 = mCON.Item("30").Total - mCON.Item("EX30").Total
                iPTU_DIAS = (iMONTO_30 / 365) * 30.4
                iPTU_SUELDO = iSUELDO + iPTU_DIAS
                impuesto113_30.CalculoReglamento113_(iPTU_SUELDO)
                iPTU_ISPT = impuesto113_30.ISPT - impuesto113.ISPT
                If iPTU_DIAS <> 0 Then
                    iPTU_RATIO = iPTU_ISPT / iPTU_DIAS
                    iSUB_30 = iMONTO_30 * iPTU_RATIO
                Else
                    iSUB_30 = 0
                End If

                iMONTO_21 = mCON.Item("21").Total - mCON.Item("EX21").Total
                iPTU_DIAS = (iMONTO_21 / 365) * 30.4
                iPTU_SUELDO = iSUELDO + iPTU_DIAS
                impuesto113_21.CalculoReglamento113_(iPTU_SUELDO)
                iPTU_ISPT = impuesto113_21.ISPT - impuesto113.ISPT
                If iPTU_DIAS <> 0 Then
                    iPTU_RATIO = iPTU_ISPT / iPTU_DIAS
                    iSUB_21 = iMONTO_21 * iPTU_RATIO
                Else
                    iSUB_21 = 0
                End If
                mCON.Item("51B").Total = iSUB_30 + iSUB_21
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_PALLADIUM.d_51B_REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function
    '
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mSALDO As CLS_SALDOS
        Dim mMONTO_INTERES As Double

        Try
            ' Only Cap1 counts when 51C is captured; Cap2 and Cap3 are ignored.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' Each 51C balance deducts its Descuento while the Saldo exceeds it, otherwise
                ' whatever Saldo remains. Example: Saldo 500 and Descuento 200 add 200 and leave
                ' 300; Saldo 150 adds 150 and leaves 0. With several matches, the totals add up
                ' but Saldo keeps only the last match's remainder.
                mCONCEPTOS.Item("51C").Total = 0
                If (Not mSALDOS Is Nothing) Then
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            mMONTO_INTERES = mSALDO.Saldo - mSALDO.Descuento
                            mCONCEPTOS.Item("51C").Total += IIf(mMONTO_INTERES > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(mMONTO_INTERES > 0, mMONTO_INTERES, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    '
    Public Function d_51C_ISR_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADOR
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim iDIAS_MES As Integer
        Dim iSUELDO_MENSUAL As Double
        Dim iTASA As Double
        Dim iCALCULO As Double
        Dim impuesto113A As New CLS_IMPUESTOS

        Try
            mTRAB = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO

            ' This uses the same average-rate method as the 79 function above, applied to PGR3 and
            ' written into 51C.
            iDIAS_MES = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            iSUELDO_MENSUAL = mTRAB.SueldoDiario * iDIAS_MES

            impuesto113A.CalculoReglamento113_(iSUELDO_MENSUAL)
            iTASA = impuesto113A.ISPT / iSUELDO_MENSUAL
            iCALCULO = mCON.Item("PGR3").Total * iTASA

            mCON.Item("51C").Total = iCALCULO

        Catch ex As Exception
            MessageBox.Show("CLS_PALLADIUM.d_51C_REGLAMENTO_79 : " & ex.Message)
        End Try
    End Function
    '****************************
    ' (52) IMSS SEGUN TABLA
    '****************************
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim iFACTOR_EXCEDENTE As Double
        Dim iFACTOR_PDT As Double
        Dim iFACTOR_CPT As Double
        Dim iFACTOR_IVT As Double
        Dim iFACTOR_CVT As Double
        Dim iSMD_DF As Double
        Dim iFACTOR_IVST As Integer
        Dim iFACTOR_CVST As Integer
        '
        Dim ROW As DataRow()
        Dim SAL As DataRow
        '
        Dim cCVE As Double
        '
        Dim eSUELDO As Double
        Dim pDTEE As Double
        Dim cFijaEE As Double
        Dim Cesant_JVEE As Double

        Try
            mCON = mCONCEPTOS
            mPER = mPERIODO
            mTRAB = mTRABAJADOR
            ' The general minimum wage comes from parameters, and the zone minimum from
            ' GetSalarioMinimo_ for this worker and period.
            iSMD_DF = gPARAMS02.SalarioMinimoDf
            '
            'LEO SALARIO MINIMO SEGUN TABLA
            '
            Dim iSMD_ZONA As Double = GetSalarioMinimo_(mTRAB, mPER)
            '
            'LEO EL REGISTRO DE LA TABLA 
            '
            If mCON.Item("52").Cap1 <> 0 Then
                mCON.Item("52").Total = mCON.Item("52").Cap1
            ElseIf mCON.Item("52").Cap2 <> 0 Then
                mCON.Item("52").Total = mCON.Item("52").Cap2
            ElseIf mCON.Item("52").Cap3 <> 0 Then
                mCON.Item("52").Total = mCON.Item("52").Cap3
            Else
                ' Workers at or below the zone minimum wage get 0, and 52A is left untouched in
                ' that case.
                If mTRAB.SueldoDiario <= iSMD_ZONA Then
                    mCON.Item("52").Total = 0
                Else
                    Dim BONOS As Double
                    BONOS = (mCON.Item("DIAS").Total * mCON.Item("21").Total + mCON.Item("30").Total) / 365
                    Dim eGRATIFICACION As Double
                    eGRATIFICACION = (mCON.Item("10").Total + mCON.Item("19").Total + mCON.Item("18").Total + mCON.Item("17").Total + mCON.Item("45").Total) / mTRAB.DiasTrabajados
                    Dim eSUELDO_INTEGRADO As Double = mTRAB.SueldoIntegrado

                    ' Takes the newest rate row dated up to now. The cpt column feeds the excess
                    ' rate and crpt feeds iFACTOR_CPT. The ivst and cvst ceilings are Integer, so
                    ' fractional values are rounded. If no row is found, every factor stays 0 and
                    ' the total becomes 0.
                    ROW = dbPORCIMSS.Select("FECHA <='" & Now & "'", "FECHA DESC")
                    If ROW.Length > 0 Then
                        SAL = ROW(0)
                        iFACTOR_EXCEDENTE = IIf(Not IsDBNull(SAL("cpt")), SAL("cpt"), 0)
                        iFACTOR_PDT = IIf(Not IsDBNull(SAL("pdt")), SAL("pdt"), 0)
                        iFACTOR_CPT = IIf(Not IsDBNull(SAL("crpt")), SAL("crpt"), 0)
                        iFACTOR_IVT = IIf(Not IsDBNull(SAL("ivt")), SAL("ivt"), 0)
                        iFACTOR_CVT = IIf(Not IsDBNull(SAL("cvt")), SAL("cvt"), 0)
                        iFACTOR_CVST = IIf(Not IsDBNull(SAL("cvst")), SAL("cvst"), 0)
                        iFACTOR_IVST = IIf(Not IsDBNull(SAL("ivst")), SAL("ivst"), 0)
                    End If

                    Dim mDIAS As Integer
                    ' At month end, for periods whose Dias isn't 15 and workers whose type starts
                    ' with "C", the days are adjusted by 15 − Dias. Dias 13 removes 2 days, and
                    ' Dias 16 adds 1.
                    If mPER.IsMesFin And mPER.Dias <> 15 And Mid(mTRAB.TipoTrabajador, 1, 1) = "C" Then
                        mDIAS = mCON.Item("DVIG").Total + mCON.Item("DPEND").Total + mCON.Item("DIAS").Total - (15 - mPER.Dias)
                    Else
                        mDIAS = mCON.Item("DVIG").Total + mCON.Item("DPEND").Total + mCON.Item("DIAS").Total
                    End If
                    Dim mDIAS_AUSENCIAS As Integer = mCON.Item("DAUS").Total
                    Dim mDIAS_INCAPACIDADES As Integer = mCON.Item("DINCAP").Total
                    '
                    'CALCULO ENFERMEDAD Y MATERNIDAD EN ESPECIFI
                    '
                    pDTEE = (eSUELDO_INTEGRADO - (iSMD_DF * 3)) * (iFACTOR_EXCEDENTE / 100) * (mDIAS + mDIAS_AUSENCIAS)
                    If pDTEE < 0 Then pDTEE = 0
                    '
                    'CALCULO DE PRESTACIONES EN DINERO
                    '
                    eSUELDO = eSUELDO_INTEGRADO * (iFACTOR_PDT / 100) * (mDIAS + mDIAS_AUSENCIAS)
                    ' Both of these use the full integrated wage over days plus absences.
                    Cesant_JVEE = eSUELDO_INTEGRADO * (iFACTOR_CPT / 100) * (mDIAS + mDIAS_AUSENCIAS)
                    '
                    'CALCULO GASTOS MEDICOS PENSIONADOS
                    '
                    If mTRAB.SueldoIntegrado >= iSMD_DF * iFACTOR_IVST Then
                        cFijaEE = iSMD_DF * iFACTOR_IVST * (iFACTOR_IVT / 100) * mDIAS
                    Else
                        cFijaEE = mTRAB.SueldoIntegrado * (iFACTOR_IVT / 100) * mDIAS
                    End If
                    If mTRAB.SueldoIntegrado >= iSMD_DF * iFACTOR_CVST Then
                        cCVE = iSMD_DF * iFACTOR_CVST * (iFACTOR_CVT / 100) * mDIAS
                    Else
                        cCVE = mTRAB.SueldoIntegrado * (iFACTOR_CVT / 100) * mDIAS
                    End If

                    If pDTEE < 0 Then pDTEE = 0
                    '
                    mCON.Item("52").Total = (pDTEE + eSUELDO + Cesant_JVEE + cFijaEE + cCVE)
                    mCON.Item("52A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            Throw
        End Try
    End Function
    '****************************
    ' (53) CUOTA SINDICAL
    '****************************
    Public Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Cap1 counts, and a zero Cap1 with the flag set gives zero.
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                    Else
                        .Item("53").Total = 0
                    End If
                Else
                    ' Workers whose trimmed type starts with "S" get the fixed CuotaSindicalMonto,
                    ' and everyone else keeps their earlier total.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        .Item("53").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    '
    Public Function d_53_CUOTA_SINDICAL_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This variant always gives zero unless 53 is captured, whatever the worker's
                ' type.
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                    Else
                        .Item("53").Total = 0
                    End If
                Else
                    .Item("53").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
