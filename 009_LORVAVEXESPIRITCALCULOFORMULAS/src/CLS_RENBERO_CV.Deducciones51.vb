' Computes the deduction concepts of the 51 family for one worker and period by reading and
' writing Total, Cap1 to Cap3, Capturado, Exento, Gravado and Saldo on entries of the shared
' mCONCEPTOS collection, keyed by concept code. Captured values usually replace a computed Total,
' with the first nonzero Cap winning, though several methods read only Cap1. The methods depend on
' one another through the collection. d_51F_IVA_RETENIDO_ reads 51J's Total, d_51x_REGLAMENTO_86_
' can zero totals that d_51_ISPT_SA_ writes, and d_51D_AjusteAnualIspt moves a captured 51D into
' 890Z or 590Z. Each method catches any exception, shows it in a message box with its own name,
' and returns without a value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.REGLAS.IMPUESTOS


Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes IMP1, SUBS, SUBN and CRED, then splits their net into 51 and 51A. It projects the
    ''' period's PGR1 total to a monthly figure, applies three rate tables, and scales each result
    ''' back down by BaseMes over DiasMes. Captured values override the result at several steps, so
    ''' later steps read the overridden totals.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

            Dim pm, pmB, pmA As CLS_TABLAS_IMPUESTOS
            Dim Impuesto As Double
            Dim pxm As Double
            Dim BaseMes As Double

            Dim DiasMes As Double = gPARAMS02.DiasProyecta

            ' This replaces the value read from gPARAMS02.DiasProyecta, so every scaling below
            ' uses 30.4166.
            DiasMes = 30.4166


#Region "IMPUESTO SOBRE LA RENTA"

            ' BaseMes, the sum of the DNOM and DPEND totals, is the period length measured against
            ' DiasMes. When it is zero, Double division makes pxm infinite or NaN instead of
            ' raising an error.
            BaseMes = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total


            ' pxm projects the period total to DiasMes. For example, PGR1 6000 with BaseMes 15
            ' gives 6000 / 15 * 30.4166 = 12166.64.
            pxm = (mCONCEPTOS.Item("PGR1").Total / BaseMes) * DiasMes

            ' A nonzero Cap1, then Cap2, then Cap3 replaces PGR1's own Total, with no Capturado
            ' check, and pxm is recomputed from it. The overwritten Total stays in the collection
            ' for any later reader.
            If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                pxm = (mCONCEPTOS.Item("PGR1").Total / BaseMes) * DiasMes
            ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                pxm = (mCONCEPTOS.Item("PGR1").Total / BaseMes) * DiasMes
            ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                pxm = (mCONCEPTOS.Item("PGR1").Total / BaseMes) * DiasMes
            End If

            'Tabla de Impuesto 
            pm = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pxm)

            'Tabla de Subsidio 
            pmA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pxm)

            'Tabla de Credito
            pmB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pxm)


            Dim liIMP As Double = pm.LimiteInferior
            Dim cfIMP As Double = pm.CuotaFija
            Dim ExIMP As Double = pm.Excedente / 100


            ' The table row chosen for pxm supplies a lower limit, a fixed fee and a percentage.
            ' With limit 10000, fee 1000 and 20 percent, pxm 12166.64 gives 2166.64 * 0.2 + 1000 =
            ' 1433.33.
            Impuesto = (pxm - liIMP) * ExIMP + cfIMP

            ' The monthly figure is scaled back to the period: 1433.33 / 30.4166 * 15 is about
            ' 706.85.
            mCONCEPTOS.Item("IMP1").Total = Impuesto / DiasMes * BaseMes

            ' Here the Cap override applies only when IMP1 is marked Capturado, unlike PGR1 above.
            If mCONCEPTOS.Item("IMP1").Capturado Then
                If mCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                ElseIf mCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
                ElseIf mCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                    mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
                End If
            End If


            '************************************************************************************************************************
            'SUBSIDIO
            Dim liSUB As Double = pmA.LimiteInferior
            Dim cfSUB As Double = pmA.CuotaFija
            Dim ExSUB As Double = pmA.Excedente / 100
            ' The amount above the subsidy table's lower limit is multiplied by both the tax table
            ' rate ExIMP and the subsidy table rate. The subsidy fixed fee is then added, and the
            ' whole is scaled by gPARAMS02.FactorSubcidio.
            Dim SUBSIDIOSUB As Double = ((pxm - liSUB) * ExIMP * ExSUB + cfSUB) * gPARAMS02.FactorSubcidio

            mCONCEPTOS.Item("SUBS").Total = SUBSIDIOSUB / DiasMes * BaseMes

            ' SUBN receives the part of that same unscaled amount that FactorSubcidio leaves out,
            ' prorated like SUBS. With a factor of 1 it is zero.
            mCONCEPTOS.Item("SUBN").Total = ((pxm - liSUB) * ExIMP * ExSUB + cfSUB - SUBSIDIOSUB) / DiasMes * BaseMes

            ' Only the fixed fee of the third table is used, prorated below into CRED.
            Dim DEDUCIR As Double = pmB.CuotaFija

            '************************************************************************************************************************


            '******************************************************************************
            'IMPUESTO SOBRE LA RENTA
            '******************************************************************************

            mCONCEPTOS.Item("CRED").Total = ((DEDUCIR) / DiasMes) * BaseMes

            If mCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
            ElseIf mCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap2
            ElseIf mCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap3
            End If

            ' The net uses IMP1, SUBS and CRED after their overrides, so captured values flow into
            ' 51 and 51A.
            Dim impCRED As Double = mCONCEPTOS.Item("IMP1").Total - (mCONCEPTOS.Item("SUBS").Total + mCONCEPTOS.Item("CRED").Total)

            ' A positive net goes to 51 and clears 51A; a zero or negative net goes to 51A with
            ' its sign and clears 51. For example, IMP1 700, SUBS 100 and CRED 50 give 550 in 51,
            ' while IMP1 300, SUBS 200 and CRED 150 give -50 in 51A.
            If impCRED > 0 Then
                mCONCEPTOS.Item("51").Total = impCRED
                mCONCEPTOS.Item("51A").Total = 0
            Else
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = impCRED
            End If


            ' The 51 override needs Capturado, while the 51A override below applies whenever any
            ' of its Caps is nonzero.
            If mCONCEPTOS.Item("51").Capturado Then
                If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                    mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                End If
            End If

            If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
            ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
            ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
            End If


#End Region

            End With
        Catch ex As Exception
            ' The message carries the worker's trimmed Clave. Totals written before the failure
            ' stay in the collection.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Applies one rule to each of concepts 30, 08A, 21 and 29 whose Reglamento is 86. The
    ''' concept's amount is prorated to 30 days of a 365-day year and added to a 30-day salary. The
    ''' tax increase this causes is then applied as a rate to the full amount. The four results are
    ''' summed into 51B unless 51B is captured.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        'Dim
        '------------------------------------------------------------------
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim AguinaldoExento, BaseMensual, BaseExtra, Factor, ImpuestoExtra, ImpuestoTotal, ISRVacacional, PTUExento As Double
        Dim BaseAdicional, ImpuestoAdicional, BaseTotal, ImpuestoProv, ISRGratificacion As Double
        Dim DiasBase As Integer

        Dim mISPTMENSUAL, mISPTANUALTMP, mISPTMENSUALTMP As New CLS_IMPUESTOS
        '------------------------------------------------------------------
        Try

            mCONC = mCONCEPTOS

            ImpuestoProv = 0
            PTUExento = 0
            ISRVacacional = 0
            DiasBase = 30

            ' The base salary is SueldoDiario times 30, and its tax in mISPTMENSUAL is the
            ' baseline subtracted in every section below.
            BaseMensual = mTRABAJADOR.SueldoDiario * DiasBase


            mISPTMENSUAL.CalculoReglamento113SinSubsEmp_(BaseMensual)


#Region "ISR PTU"

            If mCONC.Item("30").Reglamento = 86 Then


                ' When 51B is captured, its Cap1 is taken and no calculation runs for concept 30.
                If mCONC.Item("51B").Capturado Then
                    PTUExento = mCONC.Item("51B").Cap1
                Else

                    ' Only the part of concept 30 beyond EX30 is used. ImpuestoExtra holds the
                    ' prorated base rather than a tax, and AguinaldoExento holds the salary plus
                    ' that prorated base.
                    BaseExtra = mCONC.Item("30").Total - mCONC.Item("EX30").Total

                    ImpuestoExtra = (BaseExtra / 365) * DiasBase

                    AguinaldoExento = BaseMensual + ImpuestoExtra

                    mISPTANUALTMP.CalculoReglamento113SinSubsEmp_(AguinaldoExento)
                    ImpuestoTotal = (mISPTANUALTMP.ISPT - mISPTMENSUAL.ISPT)

                    ' A zero prorated base would divide by zero, so the result is set to 0
                    ' instead.
                    If ImpuestoExtra <> 0 Then

                        ' Worked through: SueldoDiario 300 gives 9000, and BaseExtra 7300 prorates
                        ' to 7300 / 365 * 30 = 600. If the tax on 9600 exceeds the tax on 9000 by
                        ' 120, Factor is 0.2 and PTUExento is 7300 * 0.2 = 1460.
                        Factor = ImpuestoTotal / ImpuestoExtra

                        PTUExento = BaseExtra * Factor

                    Else
                        PTUExento = 0

                    End If

                    ' The concept 30 amount is cancelled when either 890Z or 590Z is captured and
                    ' either has a nonzero Cap1. Values held only in Cap2 or Cap3 do not count.
                    If (CBool(mCONC.Item("890Z").Capturado) Or CBool(mCONC.Item("590Z").Capturado)) And (CBool(mCONC.Item("890Z").Cap1 <> 0) Or CBool(mCONC.Item("590Z").Cap1 <> 0)) Then
                        PTUExento = 0
                    End If
                End If
            Else
                PTUExento = 0
            End If

#End Region

#Region "ISR GRATIFICACION"

            ' Concept 08A uses its whole Total, with no exempt part subtracted.
            If mCONC.Item("08A").Reglamento = 86 Then
                BaseAdicional = mCONC.Item("08A").Total

                ImpuestoAdicional = (BaseAdicional / 365) * DiasBase

                BaseTotal = BaseMensual + ImpuestoAdicional

                ' mISPTMENSUALTMP is shared by the 08A, 21 and 29 sections, and each reads ISPT
                ' right after its own call with its own base.
                mISPTMENSUALTMP.CalculoReglamento113SinSubsEmp_(BaseTotal)
                ImpuestoTotal = (mISPTMENSUALTMP.ISPT - mISPTMENSUAL.ISPT)

                If ImpuestoAdicional <> 0 Then

                    Factor = ImpuestoTotal / ImpuestoAdicional

                    ISRGratificacion = BaseAdicional * Factor

                Else
                    ISRGratificacion = 0

                End If
            Else
                ISRGratificacion = 0
            End If

#End Region

#Region "ISR VACACIONES"

            If mCONC.Item("21").Reglamento = 86 Then
                ' Concept 21 subtracts its EX21 exempt part before prorating, as concept 30 does.
                BaseAdicional = mCONC.Item("21").Total - mCONC.Item("EX21").Total

                ImpuestoAdicional = (BaseAdicional / 365) * DiasBase

                BaseTotal = BaseMensual + ImpuestoAdicional

                mISPTMENSUALTMP.CalculoReglamento113SinSubsEmp_(BaseTotal)
                ImpuestoTotal = (mISPTMENSUALTMP.ISPT - mISPTMENSUAL.ISPT)

                If ImpuestoAdicional <> 0 Then

                    Factor = ImpuestoTotal / ImpuestoAdicional

                    ISRVacacional = BaseAdicional * Factor

                Else
                    ISRVacacional = 0

                End If

            Else
                ISRVacacional = 0
            End If

#End Region

#Region "ISR PROVISION"

            If mCONC.Item("29").Reglamento = 86 Then
                ' Concept 29 is taken whole, as 08A is.
                BaseAdicional = mCONC.Item("29").Total

                ImpuestoAdicional = (BaseAdicional / 365) * DiasBase

                BaseTotal = BaseMensual + ImpuestoAdicional

                mISPTMENSUALTMP.CalculoReglamento113SinSubsEmp_(BaseTotal)
                ImpuestoTotal = (mISPTMENSUALTMP.ISPT - mISPTMENSUAL.ISPT)

                If ImpuestoAdicional <> 0 Then

                    Factor = ImpuestoTotal / ImpuestoAdicional

                    ImpuestoProv = BaseAdicional * Factor

                Else
                    ImpuestoProv = 0

                End If

            Else
                ImpuestoProv = 0
            End If

#End Region

            '----------------------------------------------------------------------

            If mCONC.Item("51B").Capturado Then
                mCONC.Item("51B").Total = mCONC.Item("51B").Cap1
            Else
                ' The sections are summed with their signs, and only the sum is floored at 0.
                mCONC.Item("51B").Total = PTUExento + ISRVacacional + ImpuestoProv + ISRGratificacion
                If mCONC.Item("51B").Total < 0 Then
                    mCONC.Item("51B").Total = 0
                End If
            End If

            ' For periods flagged IsEspecial but not IsEspecial2, 51, 51A, IMP1 and CRED are
            ' zeroed. If d_51_ISPT_SA_ runs after this method, it writes them again.
            If (mPERIODO.IsEspecial = True) And (mPERIODO.IsEspecial2 = False) Then
                mCONC.Item("51A").Total = 0
                mCONC.Item("51").Total = 0
                mCONC.Item("IMP1").Total = 0
                mCONC.Item("CRED").Total = 0
            End If


            '----------------------------------------------------------------------

        Catch ex As Exception
            MessageBox.Show("CLS_RENBERO_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from its captures, taking the first nonzero Cap or 0 when all are zero. Otherwise
    ''' it computes 51C as PGR3 times the effective rate of the monthly tax on a full-month salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Dim DiasDelMes As Integer
        Dim SueldoDelMes As Double
        Dim Tasa As Double = 0
        Dim Resultado As Double
        Dim mISPTMENSUAL As New CLS_IMPUESTOS

        Try


            With mCONCEPTOS.Item("51C")


                If (.Capturado) Then

                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' The month length comes from the period's FechaInicial, so a period starting
                    ' in a 31-day month uses 31 days.
                    DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    SueldoDelMes = mTRABAJADOR.SueldoDiario * DiasDelMes

                    mISPTMENSUAL.CalculoReglamento113SinSubsEmp_(SueldoDelMes)

                    ' Tasa is tax over salary. SueldoDiario 400 in a 31-day month gives 12400, a
                    ' tax of 1240 gives 0.1, and PGR3 5000 then gives 500. A zero salary makes
                    ' Tasa NaN or infinite under Double division.
                    Tasa = mISPTMENSUAL.ISPT / SueldoDelMes

                    Resultado = mCONCEPTOS.Item("PGR3").Total * Tasa

                    ' A negative result is moved to concept 800 as a positive amount and 51C is
                    ' set to 0. Concept 800 is written only on this path.
                    If (Resultado < 0) Then
                        mCONCEPTOS.Item("800").Total = Resultado * -1
                        .Total = 0
                    Else
                        .Total = Resultado
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 51D value moves into 890Z as a positive amount when negative, or into 590Z when
    ''' positive. The method then wipes 51D's captures, Total and Exento and clears Capturado, so a
    ''' second call or a later d_51D_ISR_AJUSTE_ANUAL_ finds nothing captured.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

#Region "Dentro Periodo"
            With mCONCEPTOS.Item("51D")

                If (.Capturado) Then
                    If (.Cap1 <> 0) Then
                        If (.Cap1 < 0) Then
                            ' Only the Total of 890Z and 590Z is set here, not the Capturado or
                            ' Cap1 fields that d_51x_REGLAMENTO_86_ tests.
                            mCONCEPTOS("890Z").Total = .Cap1 * -1
                        ElseIf (.Cap1 > 0) Then
                            mCONCEPTOS("590Z").Total = .Cap1
                        End If
                    End If

                    ' The reset runs whenever 51D is captured, even with Cap1 zero, so values in
                    ' Cap2 or Cap3 are discarded unused.
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False

                End If

            End With

#End Region


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Replaces 51B's Total with its first nonzero capture, Cap1 then Cap2 then Cap3, whether or
    ''' not Capturado is set. With all three zero, the Total is left as it was.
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
    ''' Sets 51C from Cap1 when captured, and otherwise draws it from the matching balance records.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mSALDO As CLS_SALDOS

        Dim ResSaldo As Double

        Try


            '-----------------------------------------------------------------------------
            'Bit
            '-----------------------------------------------------------------------------
            If (mCONCEPTOS.Item("51C").Capturado) Then


                If (mCONCEPTOS.Item("51C").Cap1 <> 0) Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    ' When captured with Cap1 zero, 51C becomes 0; Cap2 and Cap3 are not read.
                    mCONCEPTOS.Item("51C").Total = 0

                End If

            Else

                ' With no balance collection, nothing is written and 51C keeps its incoming Total.
                If (mSALDOS IsNot Nothing) Then
                    For Each mSALDO In mSALDOS

                        If (mSALDO.ClaveConcepto = "51C") Then

                            ' Each 51C balance gives its full Descuento while enough remains,
                            ' otherwise whatever is left. Saldo 1000 with Descuento 300 adds 300
                            ' and leaves 700, while Saldo 200 with Descuento 300 adds 200 and
                            ' leaves 0.
                            ResSaldo = mSALDO.Saldo - mSALDO.Descuento

                            ' The amount is added to the Total present on entry, so several 51C
                            ' records accumulate. The Saldo field keeps only the last record's
                            ' remainder.
                            mCONCEPTOS.Item("51C").Total += IIf((ResSaldo > 0), mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf((ResSaldo > 0), ResSaldo, 0)

                        End If

                    Next
                End If
            End If
            '-----------------------------------------------------------------------------

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero-capture replacement as d_51B_AJUSTE_ISPT_ to 51E, again with
    ''' no Capturado check.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try



            With mCONCEPTOS

                If .Item("51E").Cap1 <> 0 Then

                    .Item("51E").Total = .Item("51E").Cap1

                ElseIf .Item("51E").Cap2 <> 0 Then

                    .Item("51E").Total = .Item("51E").Cap2

                ElseIf .Item("51E").Cap3 <> 0 Then

                    .Item("51E").Total = .Item("51E").Cap3


                End If


            End With


        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51B is captured, Cap1 is copied into its Total; otherwise the incoming Total is kept.
    ''' Either way, Exento and Gravado are zeroed. The methods below for 51C, 51D, 51E, 51H and 51I
    ''' repeat this on their own concept.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("51B").Capturado Then

                    .Item("51B").Total = .Item("51B").Cap1

                End If


                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern on 51C; when captured with Cap1 zero, the Total becomes 0.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("51C").Capturado Then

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
    ''' Same pattern on 51D. After d_51D_AjusteAnualIspt has cleared Capturado, only the zeroing of
    ''' Exento and Gravado takes effect.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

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
    ''' Same pattern on 51E, replacing whatever d_51E_ComplementoSubsidioEmpleo set when 51E is
    ''' captured.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("51E").Capturado Then

                    .Item("51E").Total = .Item("51E").Cap1

                End If


                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' 51G is always 10 percent of 01A's Total, with no capture check; for example, 10000 gives
    ''' 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                Dim Rgr As Double = .Item("01A").Total * 0.1

                .Item("51G").Total = Rgr


            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern on 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("51H").Capturado Then

                    .Item("51H").Total = .Item("51H").Cap1

                End If


                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern on 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("51I").Capturado Then

                    .Item("51I").Total = .Item("51I").Cap1

                End If


                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, 51J is 16 percent of 01A's Total with the sign reversed, so 10000 gives
    ''' -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("51J").Capturado Then

                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If


                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, 51F is two thirds of 51J with the sign reversed, so a 51J of -1600 gives
    ''' about 1066.67. d_51J_IVA_CAUSADO_HONORARIOS_ must run first for 51F to reflect the current
    ''' 01A.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                If .Item("51F").Capturado Then

                    .Item("51F").Total = .Item("51F").Cap1

                Else

                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1


                End If


                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function


End Class
