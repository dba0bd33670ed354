' Computes the deduction concepts of the 51 family (tax, subsidy, credit, adjustments and VAT on
' fees) for one worker and one period. Every method reads and writes CLS_CONCEPTO entries in a
' concepts collection keyed by code, and values pass between methods only through that collection.
' For example, d_51J_IVA_CAUSADO_HONORARIOS_ writes 51J, which d_51F_IVA_RETENIDO_ reads, and
' d_51x_REGLAMENTO_86_ can zero what d_51_ISPT_SA_ wrote, so call order changes results. The
' recurring rule is that captured values Cap1, Cap2 and Cap3 replace a computed Total, with the
' first nonzero one winning. Each method catches its own errors and shows them in a message box,
' keeping any writes made before the failure.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_B2B : Implements I_FORMULARIO

    ''' <summary>
    ''' Works out the period tax on the taxable base PGR1. It scales the base to a monthly amount,
    ''' looks up three tables with it, and turns each monthly result back into the period's days. It
    ''' then writes IMP1, SUBS, SUBN and CRED, and nets them into either 51 (tax owed) or 51A
    ''' (subsidy, kept as a negative or zero value). Captured values override several of these
    ''' totals along the way.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim PeriodosPorEjercico As Double
                PeriodosPorEjercico = gPARAMS02.DiasProyecta

                ' This factor is used both to scale the period base up to a month and to scale the
                ' monthly results back down, so the two steps cancel for a flat rate.
                PeriodosPorEjercico = 30.4166

                Dim DiasNomina As Double
                ' The day count is paid days plus pending days, and every period amount below is
                ' proportional to it.
                DiasNomina = .Item("DNOM").Total + .Item("DPEND").Total

                Dim MontoGravadoPeriodo As Double
                ' The taxable amount is scaled to a monthly base so the monthly tables apply.
                ' For example, 1,000 over 15 days gives 1000 / 15 * 30.4166 ≈ 2,027.77. A day
                ' total of zero gives a monthly base of zero before the table lookups, so the
                ' period amounts come out as zero.
                MontoGravadoPeriodo = .Item("PGR1").Total / DiasNomina * PeriodosPorEjercico
                ' The first nonzero capture on PGR1 replaces its Total, without checking
                ' Capturado, and the base is recomputed from it. Because Total is written back,
                ' later readers of PGR1 also see the captured amount.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    MontoGravadoPeriodo = .Item("PGR1").Total / DiasNomina * PeriodosPorEjercico
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    MontoGravadoPeriodo = .Item("PGR1").Total / DiasNomina * PeriodosPorEjercico
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    MontoGravadoPeriodo = .Item("PGR1").Total / DiasNomina * PeriodosPorEjercico
                End If
                ' Floating-point division by zero does not throw; it yields Infinity or NaN, and
                ' this line replaces that result before the table lookups use it.
                If DiasNomina = 0 Then MontoGravadoPeriodo = 0

                Dim TABLAISR As CLS_TABLAS_IMPUESTOS
                ' All three tables are searched with the same monthly base. Each returned row
                ' supplies LimiteInferior, CuotaFija and an Excedente percentage, which is divided
                ' by 100 below.
                TABLAISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(MontoGravadoPeriodo)
                Dim TABLASUBS As CLS_TABLAS_IMPUESTOS
                TABLASUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(MontoGravadoPeriodo)
                Dim TABLACRED As CLS_TABLAS_IMPUESTOS
                TABLACRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(MontoGravadoPeriodo)

                Dim mLimiteInferior As Double
                Dim mCuotaFija As Double
                Dim mExcedente As Double

                Dim IsrMensual As Double

                Dim mLimiteInferior2 As Double
                Dim mCuotaFija2 As Double
                Dim mExcedente2 As Double

                Dim SubsMensual As Double

                Dim mCuotaFija3 As Double

                Dim CredMensual As Double

                mLimiteInferior = TABLAISR.LimiteInferior
                mCuotaFija = TABLAISR.CuotaFija
                mExcedente = TABLAISR.Excedente / 100

                ' Tax is the excess over the row's lower limit times the rate, plus the fixed fee.
                ' For example, with a base of 2,027.77 and a row of 1,000 / 50 / 10%, the result
                ' is 1,027.77 × 0.10 + 50 ≈ 152.78.
                IsrMensual = (MontoGravadoPeriodo - mLimiteInferior) * mExcedente + mCuotaFija

                ' Turns the monthly tax back into the period's share. Continuing the example,
                ' 152.78 / 30.4166 × 15 ≈ 75.34.
                .Item("IMP1").Total = IsrMensual / PeriodosPorEjercico * DiasNomina
                ' Unlike PGR1 and CRED, IMP1 is overridden only when its Capturado flag is set.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If
                ' Se obtinen los datos para beneficios de subsidio
                mLimiteInferior2 = TABLASUBS.LimiteInferior
                mCuotaFija2 = TABLASUBS.CuotaFija
                mExcedente2 = TABLASUBS.Excedente / 100

                ' The subsidy formula multiplies the excess by both the tax-table rate mExcedente
                ' and the subsidy-table rate. The result is then scaled by
                ' gPARAMS02.FactorSubcidio.
                SubsMensual = ((MontoGravadoPeriodo - mLimiteInferior2) * mExcedente * mExcedente2 + mCuotaFija2) * gPARAMS02.FactorSubcidio

                .Item("SUBS").Total = SubsMensual / PeriodosPorEjercico * DiasNomina
                ' SUBN gets the part of the unscaled subsidy amount that the factor removed. With
                ' a factor of 0.8, SUBS takes 80% and SUBN the remaining 20%, both in period days.
                .Item("SUBN").Total = ((MontoGravadoPeriodo - mLimiteInferior2) * mExcedente * mExcedente2 + mCuotaFija2 - SubsMensual) / PeriodosPorEjercico * DiasNomina

                ' The credit uses only the fixed fee of its table row; the lower limit and rate
                ' are not applied.
                mCuotaFija3 = TABLACRED.CuotaFija
                CredMensual = mCuotaFija3

                .Item("CRED").Total = CredMensual / PeriodosPorEjercico * DiasNomina
                ' CRED captures override without checking Capturado, and they are applied before
                ' the net is taken, so they feed into 51 and 51A.
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                Dim ISPTNETO As Double
                ' The net uses the Totals as they stand after overrides. For example, IMP1 75.34
                ' with SUBS 20 and CRED 100 gives −44.66.
                ISPTNETO = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' Only a strictly positive net goes to 51. A zero or negative net goes to 51A
                ' unchanged in sign, so in the example 51A becomes −44.66 and 51 becomes 0.
                If ISPTNETO > 0 Then
                    .Item("51").Total = ISPTNETO ' ISPT
                    .Item("51A").Total = 0 ' SUBSIDIO
                Else
                    .Item("51").Total = 0 ' ISPT
                    .Item("51A").Total = ISPTNETO ' SUBSIDIO
                End If

                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                '1180 GRAL ISR AJUSTE MEN SUB ART. 96
                '------------------------------------
                If .Item("51A").Cap1 <> 0 Then
                    ' 51A captures are applied regardless of Capturado, after the net split, so
                    ' they win over the computed subsidy.
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If
            End With

        Catch ex As Exception
            ' The message includes the worker's Clave. Concepts already written before the
            ' exception keep their new values.
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51B, the tax on concepts 30, 21 and 29 when their Reglamento is 86. Each uses a
    ''' marginal rate: the tax on salary plus the monthly share of the extra income, minus the tax
    ''' on salary alone, divided by that monthly share, applied to the whole extra amount. It also
    ''' clears the regular tax concepts in certain special periods.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        ' Calculo del ISR de las Percepciones "normales"
        '
        Dim CpoImpuesto As New CLS_IMPUESTOS
        ' Separate CLS_IMPUESTOS instances keep each ISPT result apart from the salary-only
        ' baseline in CpoImpuesto. CpoImpuesto21 is reused for concept 29 after concept 21's
        ' component has already been taken from it.
        Dim CpoImpuestoAgui As New CLS_IMPUESTOS
        Dim CpoImpuesto21 As New CLS_IMPUESTOS
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mIsrComponent As Double = 0
            Dim mIsrComponent21 As Double = 0
            Dim mIsrComponent29 As Double = 0

            ' A fixed 30-day month is used here, whereas d_51xx_REGLAMENTO_79_ uses the real
            ' length of the period's month.
            Dim mDiasMes As Integer = 30
            Dim mSueldoMes As Double
            ' The extra income is spread over 365 days before the monthly share is taken.
            Const mDiasAgui As Integer = 365

            Dim mBaseParaOtrosIngresos As Double

            Dim mBaseDos As Double
            Dim mBaseMes As Double
            Dim mIsrMensual As Double

            Dim mBaseParaOtrosIngresos21 As Double
            Dim mBaseDos21 As Double
            Dim mBaseMes21 As Double

            Dim mTasaIsrOtrosIng As Double

            mSueldoMes = mTRABAJADOR.SueldoDiario * mDiasMes

            ' Baseline tax on salary alone; every marginal difference below is measured against
            ' this ISPT.
            CpoImpuesto.CalculoReglamento113SinSubsEmp_(mSueldoMes)

            If C.Item("30").Reglamento = 86 Then
                ' When 51B is captured, its Cap1 becomes the component for concept 30 and that
                ' calculation is skipped. Concepts 21 and 29 are still computed but are discarded
                ' at the end.
                If C.Item("51B").Capturado Then
                    mIsrComponent = C.Item("51B").Cap1
                Else
                    ' Only the taxable part of concept 30 counts. For example, with a total of
                    ' 6,000, an exempt part of 1,000 and a daily salary of 300: 5,000 / 365 × 30 ≈
                    ' 410.96, and the base is 9,000 + 410.96. If the tax rises by 45, the rate is
                    ' 45 / 410.96 ≈ 0.1095 and the component is ≈ 547.5.
                    mBaseParaOtrosIngresos = C.Item("30").Total - C.Item("EX30").Total
                    mBaseDos = (mBaseParaOtrosIngresos / mDiasAgui * mDiasMes)
                    mBaseMes = mSueldoMes + mBaseDos
                    CpoImpuestoAgui.CalculoReglamento113SinSubsEmp_(mBaseMes)
                    mIsrMensual = (CpoImpuestoAgui.ISPT - CpoImpuesto.ISPT)
                    ' A zero monthly share, for example when the whole of concept 30 is exempt,
                    ' would divide by zero, so the component is set to zero instead.
                    If mBaseDos <> 0 Then
                        mTasaIsrOtrosIng = mIsrMensual / mBaseDos
                        mIsrComponent = mBaseParaOtrosIngresos * mTasaIsrOtrosIng
                    Else
                        mIsrComponent = 0
                    End If

                    ' A nonzero captured Cap1 on 890Z or 590Z drops the concept 30 component.
                    ' Totals written to those concepts by d_51D_AjusteAnualIspt do not count here,
                    ' because only Capturado and Cap1 are tested.
                    If (C.Item("890Z").Capturado Or C.Item("590Z").Capturado) And (C.Item("890Z").Cap1 <> 0 Or C.Item("590Z").Cap1 <> 0) Then
                        mIsrComponent = 0
                    End If

                End If
            Else
                mIsrComponent = 0
            End If


            ' Concept 21 follows the same steps, with EX21 removed as the exempt part.
            If C.Item("21").Reglamento = 86 Then
                mBaseParaOtrosIngresos21 = C.Item("21").Total - C.Item("EX21").Total
                mBaseDos21 = (mBaseParaOtrosIngresos21 / mDiasAgui * mDiasMes)
                mBaseMes21 = mSueldoMes + mBaseDos21
                CpoImpuesto21.CalculoReglamento113SinSubsEmp_(mBaseMes21)
                mIsrMensual = (CpoImpuesto21.ISPT - CpoImpuesto.ISPT)
                If mBaseDos21 <> 0 Then
                    mTasaIsrOtrosIng = mIsrMensual / mBaseDos21
                    mIsrComponent21 = mBaseParaOtrosIngresos21 * mTasaIsrOtrosIng
                Else
                    mIsrComponent21 = 0
                End If

            Else
                mIsrComponent21 = 0
            End If

            ' Concept 29 takes its whole Total as the extra income, with no exempt amount
            ' subtracted.
            If C.Item("29").Reglamento = 86 Then
                mBaseParaOtrosIngresos21 = C.Item("29").Total
                mBaseDos21 = (mBaseParaOtrosIngresos21 / mDiasAgui * mDiasMes)
                mBaseMes21 = mSueldoMes + mBaseDos21
                CpoImpuesto21.CalculoReglamento113SinSubsEmp_(mBaseMes21)
                mIsrMensual = (CpoImpuesto21.ISPT - CpoImpuesto.ISPT)
                If mBaseDos21 <> 0 Then
                    mTasaIsrOtrosIng = mIsrMensual / mBaseDos21
                    mIsrComponent29 = mBaseParaOtrosIngresos21 * mTasaIsrOtrosIng
                Else
                    mIsrComponent29 = 0
                End If
            Else
                mIsrComponent29 = 0
            End If

            ' A captured 51B keeps its Cap1 only. Otherwise the three components are summed and
            ' any negative sum is raised to zero.
            If C.Item("51B").Capturado Then
                C.Item("51B").Total = C.Item("51B").Cap1
            Else

                C.Item("51B").Total = 0
                C.Item("51B").Total = mIsrComponent + mIsrComponent21 + mIsrComponent29

                If C.Item("51B").Total < 0 Then C.Item("51B").Total = 0
            End If

            ' In periods flagged IsEspecial but not IsEspecial2, the regular tax results are
            ' cleared. This only affects what d_51_ISPT_SA_ produced if that method ran earlier.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                C.Item("51A").Total = 0
                C.Item("51").Total = 0
                C.Item("IMP1").Total = 0
                C.Item("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C from the taxable base PGR3 times the effective monthly tax rate of the worker's
    ''' salary, unless 51C is captured. A negative result is moved, as a positive amount, to concept
    ''' 800.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mTasaMes As Double = 0
        Dim CpoImpuesto As New CLS_IMPUESTOS
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS.Item("51C")

            Dim mDiasMes As Integer

            '
            ' Esta formula aplica unicamente a auxiliares cuando se calcula el mes completo
            '
            If C.Capturado Then
                ' The first nonzero capture wins; if all three are zero, the Total becomes zero
                ' rather than being left as it was.
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, so a period starting in a
                ' 31-day month uses 31 days.
                mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim mSueldoMes As Double
                mSueldoMes = mTRABAJADOR.SueldoDiario * mDiasMes

                CpoImpuesto.CalculoReglamento113SinSubsEmp_(mSueldoMes)

                ' The effective monthly rate is the tax on a full month of salary divided by
                ' that salary. A daily salary of zero leaves the rate at zero.
                If mSueldoMes <> 0 Then mTasaMes = CpoImpuesto.ISPT / mSueldoMes

                Dim mIsr As Double
                ' For example, a daily salary of 300 over 31 days gives 9,300. A tax of 930 gives
                ' a rate of 0.10, so a PGR3 of 2,000 yields 200.
                mIsr = mCONCEPTOS.Item("PGR3").Total * mTasaMes

                ' Concept 800 is written only in the negative case; otherwise it keeps whatever
                ' value it already had.
                If mIsr < 0 Then
                    mCONCEPTOS.Item("800").Total = mIsr * -1
                    C.Total = 0
                Else
                    C.Total = mIsr
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Turns a captured 51D amount into a refund or charge. A negative Cap1 goes to 890Z as a
    ''' positive amount, and a positive Cap1 goes to 590Z. 51D is then emptied and uncaptured, so a
    ''' later run moves nothing and 890Z or 590Z keep their values.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS.Item("51D")

            'PGR2, 51, 51D, 890Z, 590Z

            '--- Total "Devoluciones" de ISPT
            If C.Capturado Then

                ' Only Cap1 is moved; Cap2 and Cap3 are cleared below without being used.
                If C.Cap1 <> 0.0 Then
                    If C.Cap1 < 0.0 Then
                        mCONCEPTOS.Item("890Z").Total = C.Cap1 * -1
                    ElseIf C.Cap1 > 0.0 Then
                        mCONCEPTOS.Item("590Z").Total = C.Cap1
                    End If
                End If

                mCONCEPTOS.Item("51D").Cap1 = 0.0
                mCONCEPTOS.Item("51D").Cap2 = 0.0
                mCONCEPTOS.Item("51D").Cap3 = 0.0
                mCONCEPTOS.Item("51D").Total = 0.0
                mCONCEPTOS.Item("51D").Exento = 0.0
                mCONCEPTOS.Item("51D").Capturado = False

            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the first nonzero 51B capture regardless of Capturado. When all three are zero, the
    ''' existing Total, for example from d_51x_REGLAMENTO_86_, is kept.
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
    ''' Sets 51C from a manual capture, or else draws it from the worker's 51C balances. For each
    ''' matching balance, the full discount is taken when the balance exceeds it; otherwise the
    ''' whole balance is taken and the remainder becomes zero.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim I As CLS_SALDOS
        Dim R1 As Double
        Try
            '
            ' La captura manual siempre se respetara y no se volvera a calcular
            '
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' With no balances, 51C is left untouched. The Total is added to rather than
                ' reset, so it starts from whatever value 51C already holds.
                If mSALDOS IsNot Nothing Then
                    For Each I In mSALDOS
                        If I.ClaveConcepto = "51C" Then
                            R1 = I.Saldo - I.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' For example, a balance of 500 with a discount of 200 adds 200
                                ' and leaves 300. A balance of 150 adds 150 and leaves 0, as does
                                ' a remainder of exactly zero. With several matching entries the
                                ' Total accumulates, while Saldo reflects only the last one.
                                .Total += IIf(R1 > 0, I.Descuento, I.Saldo)
                                mCONCEPTOS("51C").Saldo = IIf(R1 > 0, R1, 0)
                            End With
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same override rule as d_51B_AJUSTE_ISPT_, applied to 51E: the first nonzero capture wins,
    ''' and otherwise the Total is kept.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' A captured 51B takes Cap1 only. Exento and Gravado are cleared on every call, so 51B never
    ''' carries an exempt or taxable split.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same capture-then-clear rule applied to 51C, which d_51C_AJUSTE_CREDITO_ and
    ''' d_51xx_REGLAMENTO_79_ also write; the last one called decides the Total.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same rule for 51D. If d_51D_AjusteAnualIspt already ran, the capture flag is off and the
    ''' Total stays at the zero it set.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same capture-then-clear rule, applied to 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Always sets 51G to 10% of 01A, for example 10,000 gives 1,000. No capture is applied, and
    ''' Exento and Gravado are left unchanged.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim DEDU As Double
                DEDU = .Item("01A").Total * 0.1
                .Item("51G").Total = DEDU
            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-then-clear rule, applied to 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                  ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same capture-then-clear rule, applied to 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Without a capture, 51J is 16% of 01A stored as a negative, for example 10,000 gives −1,600.
    ''' d_51F_IVA_RETENIDO_ derives its value from this Total.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Without a capture, 51F is two thirds of 51J with the sign flipped, so −1,600 gives
    ''' +1,066.67. It reads 51J as it stands, so it depends on d_51J_IVA_CAUSADO_HONORARIOS_ having
    ''' run first.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
