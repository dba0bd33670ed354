' Computes one worker's payroll deduction concepts (income tax adjustments, IVA on fees, social
' security and food vouchers) by reading and rewriting entries of a shared concept collection
' keyed by concept code. Most methods follow one pattern: when an entry was captured by hand, a
' captured value becomes its Total and Exento/Gravado are zeroed. Several derive a concept from
' another one: 51G and 51J from 01A, 51F from 51J, 53 from 45 (or 45 from 53), and d_52_Imss also
' writes 52A, so the order of calls decides which value wins. Three methods write the 51C Total,
' d_51D_AjusteAnualIspt consumes and clears the 51D capture, and d_52_Imss is the only one that
' rethrows after showing its error.
Imports LORVAVEX.EXCEPCIONES
Imports LORVAVEX.DATOS

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'Incapacidad Riesgo de trabajo
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim pPLANTILLA_NUEVA As Boolean = False
        Dim mIMPUESTOS As New CLS_IMPUESTOS
        Try
            ' Although the method name is generic, its result lands in concept 51C, and on the
            ' negative path it also writes concept 800.
            Dim mConc As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' A manual capture wins: the first nonzero of Cap1, Cap2, Cap3 becomes the Total, e.g.
            ' Cap1 0, Cap2 25, Cap3 40 gives 25; all three zero gives 0.
            If mConc.Capturado Then
                If mConc.Cap1 <> 0 Then
                    mConc.Total = mConc.Cap1
                ElseIf mConc.Cap2 <> 0 Then
                    mConc.Total = mConc.Cap2
                ElseIf mConc.Cap3 <> 0 Then
                    mConc.Total = mConc.Cap3
                Else
                    mConc.Total = 0
                End If
            Else
                ' The monthly base always uses the length of the month the period starts in,
                ' whatever the period length, e.g. a daily salary of 200 in a 30-day month gives
                ' 6000.
                Dim pNumDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim pBaseMensual As Double = mTRABAJADOR.SueldoDiario * pNumDiasMes

                ' Fills mIMPUESTOS.ISPT with the tax for that monthly base, which is read right
                ' after.
                mIMPUESTOS.CalculoReglamento113SinSubsEmp_(pBaseMensual)

                Dim mIMPUESTO As Double = 0
                ' Turns the monthly tax into an effective rate, e.g. ISPT 600 on a base of 6000
                ' gives 0.10, which then scales the PGR3 amount (1500 × 0.10 = 150).
                mIMPUESTO = mIMPUESTOS.ISPT / pBaseMensual

                ' **************************
                ' ENTRADA DE INCAPACIDADES
                ' **************************

                Dim pTOTAL As Double = mCONCEPTOS("PGR3").Total * mIMPUESTO

                ' A negative result is not kept in 51C: its magnitude moves to concept 800 and 51C
                ' is set to 0, e.g. -150 gives 800 = 150 and 51C = 0.
                If pTOTAL < 0 Then
                    mCONCEPTOS("800").Total = pTOTAL * -1

                    mConc.Total = 0

                Else

                    mConc.Total = pTOTAL
                End If

            End If


        Catch ex As Exception
            ' Errors are only shown in a message box and swallowed, so the caller carries on with
            ' whatever totals were already written.
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'AJUSTE Impuesto ISPT anual
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim pPLANTILLA_NUEVA As Boolean = False
            Dim mConc As CLS_CONCEPTO = mCONCEPTOS("51D")
            ' A captured 51D amount is routed by sign: negative goes as a positive amount to 890Z,
            ' positive goes to 590Z, and zero moves nothing.
            If mConc.Capturado Then
                If mConc.Cap1 <> 0 Then
                    If mConc.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mConc.Cap1 * -1
                    ElseIf mConc.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mConc.Cap1
                    End If


                End If
                ' The 51D entry is then wiped, Capturado included, so the capture is consumed
                ' once; any later method that checks 51D.Capturado, such as
                ' d_51D_ISR_AJUSTE_ANUAL_, finds it not captured and leaves its Total at 0.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False


            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'AJUSTE ISPT
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Capturado is not checked here, and when Cap1, Cap2 and Cap3 are all zero the 51B
                ' Total keeps whatever value it already had.
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'AJUSTE CreditoAl Salario
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            ' With a capture only Cap1 counts (Cap2 and Cap3 are ignored); without one, the amount
            ' comes from the outstanding balances instead.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            Else
                ' A missing balance collection leaves the 51C Total untouched.
                If Not mSALDOS Is Nothing Then

                    For Each mSAL As CLS_SALDOS In mSALDOS

                        If mSAL.ClaveConcepto = "51C" Then
                            ' The amount taken is the installment, capped at the remaining
                            ' balance: Saldo 500 and Descuento 200 add 200 and leave 300; Saldo
                            ' 150 and Descuento 200 add 150 and leave 0.
                            Dim pSaldo As Double = mSAL.Saldo - mSAL.Descuento
                            ' The Total accumulates with += over every matching balance and over
                            ' any value already in 51C, while Saldo is overwritten, so with
                            ' several 51C balances it reflects only the last one.
                            mCONCEPTOS("51C").Total += IIf(pSaldo > 0, mSAL.Descuento, mSAL.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(pSaldo > 0, pSaldo, 0)
                        End If
                    Next
                End If
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'datos variables salidas
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' As in d_51B_AJUSTE_ISPT_, Capturado is ignored and all-zero captures leave the
                ' existing 51E Total in place.
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If


            End With



        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'ISR Retenido Art.142 - Art.174 / RLISR art 118
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS
                ' Without a capture the 51B Total is left as computed elsewhere; Exento and
                ' Gravado are reset either way.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                ' A deduction carries no exempt or taxable split, so both are forced to 0 on every
                ' call.
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'ISR INDEMNIZACIONES
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS
                ' Same capture-only rule for 51C, so a Cap1 capture here overrides what
                ' d_51xx_REGLAMENTO_79_ or d_51C_AJUSTE_CREDITO_ put in the 51C Total.
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'ISR DEL AJUSTE ANUAL
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS
                ' If d_51D_AjusteAnualIspt ran first it has already cleared Capturado and Cap1, so
                ' this branch is skipped.
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'Ajuste mensual Subsidio para el ALO Art 118 - Ajuste mensual Subsidio de mes anterior Art.167
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS

                ' Captured 51E takes Cap1 only; otherwise the Total from
                ' d_51E_ComplementoSubsidioEmpleo or earlier steps stands.
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'ISR Por Honorarios
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                ' Always recomputed as 10% of the 01A Total, with no capture override, e.g. 01A
                ' 10000 gives 51G 1000.
                Dim pImptoRetenido As Double = .Item("01A").Total * 0.1
                .Item("51G").Total = pImptoRetenido

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'ISR por retencion por honorarios asimilables a salarios 174
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS
                ' Capture-only rule: an uncaptured 51H keeps its existing Total.
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    ' '51I_Ajuste_mensual_Subsidio_Empleo_Efectivamente_Pagado
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS
                ' Capture-only rule: an uncaptured 51I keeps its existing Total.
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    ' '51 IVA causado Honorarios
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS
                ' Without a capture, 51J is 16% of 01A stored as a negative amount, e.g. 01A 10000
                ' gives -1600.
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function


    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    ' '51 IVA RETENIDO
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Derived from the 51J Total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first;
                    ' two thirds with the sign flipped, e.g. 51J -1600 gives 51F 1066.67.
                    mCONCEPTOS("51F").Total = mCONCEPTOS("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function


    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'IMSS
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                             , ByVal operacion As String)
        Try

            With mCONCEPTOS
                Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' The daily reference (UMA or minimum wage, chosen by the 52 entry's AplicaUma
                ' flag) sets the 3× threshold and the IVST/CVST caps below.
                Dim mSalarioMinimo_DF_o_Uma As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim pNumDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim pFalta As Integer = 0
                Dim pAntiguedad As Integer
                Dim pDiasCPT As Integer
                Dim pDiasPDT As Integer
                Dim pDiasCRPT As Integer
                Dim pDiasIVT As Integer
                Dim pDiasCVT As Integer

                ' Absence days come from the month's accumulated DAUS, less accumulated
                ' incapacity, DIASM and DIAST days.
                pFalta = mANUAL("DAUS").AcumuladoMensual
                pFalta = pFalta - (mANUAL("DINCAP").AcumuladoMensual + mANUAL("DIASM").AcumuladoMensual + mANUAL("DIAST").AcumuladoMensual)

                'EValida si la antiguedad es menor 7 dias
                If pAntiguedad >= 7 Then
                    pFalta = pFalta - 7
                Else
                    pFalta = 0
                End If

                ' The same absence count for the current period, taken from this run's totals
                ' instead of the monthly accumulation.
                Dim pFaltaPerAct As Integer = mCONCEPTOS("DAUS").Total

                pFaltaPerAct = pFaltaPerAct - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

                Dim pFaltaTotalDes As Integer = pFalta + pFaltaPerAct
                pFaltaTotalDes = IIf(pFaltaTotalDes < 0, 0, pFaltaTotalDes)

                ' Contribution days start from the period's DVIG plus DPEND totals.
                Dim pDiasVigentes As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total

                Dim pAplicaPrima As Integer = 0

                ' One extra day is added only when every condition holds: a 31-day month, a period
                ' category starting with Q or M, a month-end period, a worker factor of C,
                ' PagoConfianza enabled and operation N.
                If pNumDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                    pAplicaPrima = 1
                End If

                Dim mCONC As CLS_CONCEPTO = mCONCEPTOS("52")

                ' Example: DVIG 15, DPEND 0 and the extra day give 16 days.
                pDiasVigentes = pDiasVigentes + pAplicaPrima

                ' The first three branches exclude incapacity, DIASM and DIAST days; e.g. 16 days
                ' with 2 incapacity days gives 14.
                pDiasCPT = pDiasVigentes - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                pDiasPDT = pDiasVigentes - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                pDiasCRPT = pDiasVigentes - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' The last two branches also drop the current period's absences, e.g. 14 days less
                ' 1 absence gives 13.
                pDiasIVT = pDiasVigentes - pFaltaPerAct - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                pDiasCVT = pDiasVigentes - pFaltaPerAct - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' Each day count is floored at 0, so no branch can yield a negative contribution.
                pDiasCPT = IIf(pDiasCPT < 0, 0, pDiasCPT)
                pDiasPDT = IIf(pDiasPDT < 0, 0, pDiasPDT)
                pDiasCRPT = IIf(pDiasCRPT < 0, 0, pDiasCRPT)
                pDiasIVT = IIf(pDiasIVT < 0, 0, pDiasIVT)
                pDiasCVT = IIf(pDiasCVT < 0, 0, pDiasCVT)

                Dim pCPT As Double
                Dim pPDT As Double
                Dim pCRPT As Double
                Dim pIVT As Double
                Dim pCVT As Double
                Dim pCVST As Integer
                Dim pIVST As Integer
                Dim pSBC_Trabajador As Double
                Dim pSBC_Patron As Double
                Dim pCVT_Trabajador As Double
                Dim pIVT_Patron As Double
                Dim pCVT_Patron As Double

                ' With a capture, only a Cap1 amount is also added to DNOM; Cap2 or Cap3 set the
                ' Total without touching DNOM.
                If mCONC.Capturado Then
                    If mCONC.Cap1 <> 0 Then
                        mCONC.Total = mCONC.Cap1
                        mCONCEPTOS("DNOM").Total += mCONC.Cap1
                    ElseIf mCONC.Cap2 <> 0 Then
                        mCONC.Total = mCONC.Cap2
                    ElseIf mCONC.Cap3 <> 0 Then
                        mCONC.Total = mCONC.Cap3
                    Else
                        mCONC.Total = 0
                    End If
                ElseIf mTRABAJ.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    .Item("52").Total = 0
                Else
                    Dim PROPORCION_VACACIONES As Double = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                    Dim pPromedioPercepciones As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / pDiasVigentes

                    Dim SueldoSbcTrabajador As Double = mTRABAJ.SueldoIntegrado

                    ' Calculo de Porcentajes
                    Dim mFilas() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    ' This takes the most recent rate row dated up to the period's end. With no row,
                    ' every rate stays 0 and all computed parts come out as zero.
                    If mFilas.Length > 0 Then
                        ' Null columns in the rate row count as 0, and cvst and ivst land in
                        ' Integer variables, so they act as whole multiples of the daily
                        ' reference.
                        Dim mREGISTRO As DataRow = mFilas(0)
                        pCPT = IIf(Not IsDBNull(mREGISTRO("cpt")), mREGISTRO("cpt"), 0)
                        pPDT = IIf(Not IsDBNull(mREGISTRO("pdt")), mREGISTRO("pdt"), 0)
                        pCRPT = IIf(Not IsDBNull(mREGISTRO("crpt")), mREGISTRO("crpt"), 0)
                        pIVT = IIf(Not IsDBNull(mREGISTRO("ivt")), mREGISTRO("ivt"), 0)
                        pCVT = IIf(Not IsDBNull(mREGISTRO("cvt")), mREGISTRO("cvt"), 0)
                        pCVST = IIf(Not IsDBNull(mREGISTRO("cvst")), mREGISTRO("cvst"), 0)
                        pIVST = IIf(Not IsDBNull(mREGISTRO("ivst")), mREGISTRO("ivst"), 0)
                    End If

                    ' Only the salary above three daily references pays this part, e.g. SBC 500,
                    ' reference 100, rate 0.4 and 14 days gives 200 × 0.004 × 14 = 11.2; a salary
                    ' below the threshold is clamped to 0.
                    pSBC_Trabajador = (SueldoSbcTrabajador - mSalarioMinimo_DF_o_Uma * 3) * (pCPT / 100) * pDiasCPT

                    If pSBC_Trabajador < 0 Then pSBC_Trabajador = 0


                    ' These two parts apply their rates to the whole integrated salary over their
                    ' own day counts, with no threshold or cap.
                    pSBC_Patron = SueldoSbcTrabajador * (pPDT / 100) * pDiasPDT

                    pCVT_Trabajador = SueldoSbcTrabajador * (pCRPT / 100) * pDiasCRPT


                    ' The base is capped at pIVST daily references, e.g. pIVST 25 with reference
                    ' 100 caps it at 2500, so an SBC of 3000 is charged on 2500.
                    If mTRABAJ.SueldoIntegrado >= (pIVST * mSalarioMinimo_DF_o_Uma) Then
                        pIVT_Patron = ((mSalarioMinimo_DF_o_Uma * pIVST) * (pIVT / 100) * pDiasIVT)
                    Else
                        pIVT_Patron = (mTRABAJ.SueldoIntegrado * (pIVT / 100) * pDiasIVT)
                    End If

                    ' Same cap for this branch, using pCVST and its own day count.
                    If mTRABAJ.SueldoIntegrado >= (pCVST * mSalarioMinimo_DF_o_Uma) Then
                        pCVT_Patron = ((mSalarioMinimo_DF_o_Uma * pCVST) * (pCVT / 100) * pDiasCVT)
                    Else
                        pCVT_Patron = (mTRABAJ.SueldoIntegrado * (pCVT / 100) * pDiasCVT)
                    End If

                    If pSBC_Trabajador < 0 Then pSBC_Trabajador = 0

                    ' 52 is the sum of all five parts, while 52A gets only the two capped parts;
                    ' d_52A_IMSS_CESENTIA_VEJEZ_ replaces 52A only when it was captured.
                    .Item("52").Total = pSBC_Trabajador + pSBC_Patron + pCVT_Trabajador + pIVT_Patron + pCVT_Patron
                    .Item("52A").Total = pIVT_Patron + pCVT_Patron
                End If

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            ' After showing the message the exception propagates, so a failure here stops the
            ' caller's calculation.
            Throw
        End Try
    End Function


    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'IMSS CESENTIA VEJEZ
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS
                ' Capture-only rule: an uncaptured 52A keeps the value d_52_Imss wrote.
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'Devolucion por IMSS
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try


            With mCONCEPTOS
                ' Capture-only rule: an uncaptured 52D keeps its existing Total.
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    'VALES DESPENSA PARA LA RECEPCION
    '^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                ' A captured voucher amount also overwrites concept 45, keeping the two concepts
                ' equal.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    ' Without a capture 53 mirrors the 45 Total, so 45 must already be computed.
                    .Item("53").Total = .Item("45").Total
                End If

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

End Class
