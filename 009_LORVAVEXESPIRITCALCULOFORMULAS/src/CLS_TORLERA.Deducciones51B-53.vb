' Computes the deduction concepts keyed 51B through 53 for one worker's payroll period by reading
' and overwriting entries in the shared concept collection mCONCEPTOS. That collection is how
' every function here passes on its results, and none of them returns a value. Most formulas
' follow one pattern: a captured amount (Cap1, or the first non-zero of Cap1 to Cap3) becomes
' Total, and Exento and Gravado are reset to zero. Several formulas read totals written by others,
' so call order matters: 51F reads 51J, 51G and 51J read 01A, and d_52_Imss writes 52A. Each
' function catches any exception, shows it in a message box and returns, leaving any totals it
' already changed in place.
Imports LORVAVEX.ESPIRIT.CALCULO.LOGIC
Imports System.Windows.Forms
Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

#Region "Formulas XIV Quincena - C - D3 3074"

    ''' <summary>
    ''' Moves a captured 51D amount into one of two other concepts by sign, then empties 51D. For
    ''' example, Cap1 = -250 sets 890Z.Total to 250, and Cap1 = 400 sets 590Z.Total to 400. The
    ''' target total is assigned, not added to, so any earlier value in 890Z or 590Z is replaced.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mIspt As CLS_CONCEPTO
            mIspt = mCONCEPTOS.Item(("51D"))
            ' Nothing happens unless 51D was captured; an uncaptured 51D keeps whatever Total it
            ' already has.
            If mIspt.Capturado = True Then
                If mIspt.Cap1 <> 0.0# Then
                    If mIspt.Cap1 < 0.0# Then
                        mCONCEPTOS.Item("890Z").Total = mIspt.Cap1 * -1.0#
                    ElseIf mIspt.Cap1 > 0.0# Then
                        mCONCEPTOS.Item("590Z").Total = mIspt.Cap1
                    End If
                End If
                ' The reset runs whenever 51D was captured, even when Cap1 was zero and nothing
                ' was moved.
                mCONCEPTOS.Item(("51D")).Cap1 = 0.0#
                mCONCEPTOS.Item(("51D")).Cap2 = 0.0#
                mCONCEPTOS.Item(("51D")).Cap3 = 0.0#
                mCONCEPTOS.Item(("51D")).Total = 0.0#
                mCONCEPTOS.Item(("51D")).Exento = 0.0#
                ' Clearing Capturado means a second call in the same run finds nothing to move, so
                ' the amount cannot be transferred twice.
                mCONCEPTOS.Item(("51D")).Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero capture in the order Cap1, Cap2, Cap3 as the 51B total. It does not
    ''' check Capturado. If all three are zero, Total is left as it was rather than set to zero.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A captured 51C uses Cap1 alone, or zero. Otherwise the total is built from the worker's 51C
    ''' balances: each matching balance pays out its scheduled Descuento, or only what is left when
    ''' the balance is smaller.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim mSDO As CLS_SALDOS
            Dim saldoneto As Double

            ' In the captured case, Cap2 and Cap3 are ignored, unlike in d_51B_AJUSTE_ISPT_.
            If mCONCEPTOS.Item(("51C")).Capturado = True Then
                If mCONCEPTOS.Item(("51C")).Cap1 <> 0 Then
                    mCONCEPTOS.Item(("51C")).Total = mCONCEPTOS.Item(("51C")).Cap1
                Else
                    mCONCEPTOS.Item(("51C")).Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then
                For Each mSDO In mSALDOS
                    If mSDO.ClaveConcepto = "51C" Then
                        ' Worked example: Saldo 500 and Descuento 200 give saldoneto 300, so 200
                        ' is added to Total and 300 remains. Saldo 150 and Descuento 200 give -50,
                        ' so the whole 150 is added and the remaining balance becomes 0.
                        saldoneto = mSDO.Saldo - mSDO.Descuento
                        With mCONCEPTOS.Item(("51C"))
                            ' Total is increased, not assigned, so it builds on any value 51C held
                            ' before the call and sums across several matching balances.
                            .Total += IIf(saldoneto > 0.0#, mSDO.Descuento, mSDO.Saldo)
                            ' When more than one balance matches 51C, each pass overwrites Saldo,
                            ' so only the last matching balance's remainder is kept.
                            mCONCEPTOS.Item(("51C")).Saldo = IIf(saldoneto > 0.0#, saldoneto, 0)
                        End With
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same first-non-zero capture rule as d_51B_AJUSTE_ISPT_, applied to 51E. It ignores
    ''' Capturado and leaves Total unchanged when every capture is zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
#End Region

#Region "Formulas Pagos Aguinaldo, Finiquito, Prima Dominical y/o Rescision - D4 3075"

    ''' <summary>
    ''' Second formula for 51B: Cap1 replaces Total only when captured. Exento and Gravado are
    ''' zeroed in every case, so 51B never carries an exempt or taxable split after this runs.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                ' The resets sit outside the Capturado test on purpose, so they also clear values
                ' left by an uncaptured concept.
                .Item(("51B")).Exento = 0.0#
                .Item(("51B")).Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-reset pattern as d_51B_ISR_RLISR_ART_148142_, for 51C. Unlike
    ''' d_51C_AJUSTE_CREDITO_, it never reads balances.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item(("51C")).Exento = 0.0#
                .Item(("51C")).Gravado = 0.0#

            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-reset pattern for 51D. It does not move amounts into 890Z or 590Z the way
    ''' d_51D_AjusteAnualIspt does.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item(("51D")).Exento = 0.0#
                .Item(("51D")).Gravado = 0.0#

            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-reset pattern, for 51E; Cap2 and Cap3 are not consulted here.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item(("51E")).Exento = 0.0#
                .Item(("51E")).Gravado = 0.0#

            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always computes 51G as one tenth of the 01A total, regardless of any capture on 51G. For
    ''' example, 01A = 5000 gives 51G = 500. Exento and Gravado on 51G are not touched.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ISR_HONORARIOS As Double
            With mCONCEPTOS
                ' 01A must already hold its final total for this period, or the amount is computed
                ' from a stale value.
                ISR_HONORARIOS = .Item("01A").Total * 0.1
                .Item("51G").Total = ISR_HONORARIOS
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-reset pattern, for 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item(("51H")).Exento = 0.0#
                .Item(("51H")).Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-reset pattern, for 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item(("51I")).Exento = 0.0#
                .Item(("51I")).Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51J uses Cap1. Otherwise 51J is derived from 01A as a negative amount: 01A = 5000
    ''' gives 5000 * 0.16 * -1 = -800.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim IVA_CAUSADO As Double
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    IVA_CAUSADO = .Item("01A").Total * 0.16 * -1
                    .Item("51J").Total = IVA_CAUSADO
                End If
                .Item(("51J")).Exento = 0.0#
                .Item(("51J")).Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51F uses Cap1. Otherwise 51F is two thirds of the 51J total with its sign
    ''' flipped. This reads 51J, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim IVA_RETENIDO As Double
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Worked example: 51J = -800 gives -800 / 3 * 2 * -1 = 533.33. Because 51J is
                    ' normally negative, 51F comes out positive.
                    IVA_RETENIDO = .Item("51J").Total / 3 * 2 * -1
                    .Item("51F").Total = IVA_RETENIDO
                End If
                .Item(("51F")).Exento = 0.0#
                .Item(("51F")).Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulas IMSS CESENTIA y VEJEZ - D6 3087 y Devolucion de otros ejercicios - D6 3090 "

    ''' <summary>
    ''' Computes the 52 total for the period, either from a captured amount or from the worker's
    ''' integrated wage (SueldoIntegrado), a reference daily amount, contribution rates from the
    ''' newest dbPORCIMSS row and several day counts. In the computed case it also writes the part
    ''' from the last two components into 52A.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mIMSS As CLS_CONCEPTO
            Dim mTRABAJADOR_BASE As CLS_TRABAJADORc
            Dim mPERIODO_BASE As CLS_PERIODO
            Dim mCONCEPTOS_BASE As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES_BASE As CLS_COLLECTION_CONCEPTOS
            Dim myRows() As DataRow
            Dim myRow As DataRow
            Dim mPormRT As Double
            Dim mPormEEPD As Double
            Dim mPormGMPD As Double
            Dim mPormIVDPD As Double
            Dim mPormGMPDEXC As Double
            Dim mLimGMPDExc As Integer
            Dim mLimIVDExc2 As Integer
            Dim mRT As Double
            Dim mEEPD As Double
            Dim mGMPD As Double
            Dim mGMPDExc As Double
            Dim mIVDPDExc As Double
            Dim UMA As Double
            Dim Diario_UMA As Double
            Dim vDiasVac, vPArada, vdifdiasauh, vDiasCotIMSSMes, vAguinaldo, vDiasSubsidioCausadoPeriodo As Integer
            Dim vdiasdescsubsiio As Integer
            Dim vConjunto As Integer
            Dim v1 As Integer
            Dim v2 As Integer
            Dim v3 As Integer
            Dim v4 As Integer
            Dim v5 As Integer
            With mCONCEPTOS

                mTRABAJADOR_BASE = mTRABAJADOR
                mPERIODO_BASE = mPERIODO
                mCONCEPTOS_BASE = mCONCEPTOS
                mANUALES_BASE = mANUALES
                ' Both reference amounts use the daily UMA parameter when concept 52 has AplicaUma
                ' = "SI", and the daily minimum wage otherwise.
                Diario_UMA = IIf(mCONCEPTOS.Item(("52")).AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                UMA = IIf(mCONCEPTOS.Item(("52")).AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Number of days in the month where the period starts; only the 31-day case
                ' affects the result below.
                Dim index As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                vdifdiasauh = mANUALES.Item("DAUS").AcumuladoMensual
                vdifdiasauh = vdifdiasauh - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                vPArada = 0
                If vPArada >= 7 Then vdifdiasauh = vdifdiasauh - 7 Else vdifdiasauh = 0
                ' Days recorded under DAUS minus the three absence/incapacity day counts; this is
                ' subtracted from the day factors v4 and v5.
                Dim vdiasAguinaldoMes As Integer = .Item("DAUS").Total
                vdiasAguinaldoMes = vdiasAguinaldoMes - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                vAguinaldo = vdifdiasauh + vdiasAguinaldoMes
                vAguinaldo = IIf(vAguinaldo < 0, 0, vAguinaldo)
                ' Base count of days for the contribution, taken as the sum of four day concepts
                ' for this period.
                vDiasCotIMSSMes = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total + .Item("DVAC").Total

                vDiasSubsidioCausadoPeriodo = 0
                ' One extra day is added when the month has 31 days, the period category starts
                ' with "Q", the period ends the month, the worker type starts with "C" and the
                ' PagoConfianza parameter is on. In every other case the adjustment stays 0.
                If index = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    vDiasSubsidioCausadoPeriodo = 1
                End If

                mIMSS = mCONCEPTOS.Item(("52"))
                ' v1 to v3 are the base days minus DINCAP, DIASM and DIAST days, plus the extra
                ' day. v4 and v5 also subtract the DAUS-based days. Example: 15 base days, DINCAP
                ' 2, DAUS 3 and the extra day give v1 = 15 - 2 + 1 = 14 and v4 = 15 - 1 - 2 + 1 =
                ' 13.
                v1 = vDiasCotIMSSMes - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + vDiasSubsidioCausadoPeriodo
                v2 = vDiasCotIMSSMes - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + vDiasSubsidioCausadoPeriodo
                v3 = vDiasCotIMSSMes - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + vDiasSubsidioCausadoPeriodo
                v4 = vDiasCotIMSSMes - vdiasAguinaldoMes - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + vDiasSubsidioCausadoPeriodo
                v5 = vDiasCotIMSSMes - vdiasAguinaldoMes - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) + vDiasSubsidioCausadoPeriodo
                ' Negative day counts are floored at zero so that no component can turn into a
                ' credit.
                v1 = IIf(v1 < 0, 0, v1)
                v2 = IIf(v2 < 0, 0, v2)
                v3 = IIf(v3 < 0, 0, v3)
                v4 = IIf(v4 < 0, 0, v4)
                v5 = IIf(v5 < 0, 0, v5)

                ' Captured values take the first non-zero of Cap1, Cap2, Cap3. Only the Cap1 route
                ' also adds the amount to the DNOM total, and 52A is not written on any captured
                ' route.
                If mIMSS.Capturado = True Then
                    If mIMSS.Cap1 <> 0.0# Then
                        mIMSS.Total = mIMSS.Cap1
                        mCONCEPTOS.Item(("DNOM")).Total += mIMSS.Cap1
                    ElseIf mIMSS.Cap2 <> 0.0# Then
                        mIMSS.Total = mIMSS.Cap2
                    ElseIf mIMSS.Cap3 <> 0.0# Then
                        mIMSS.Total = mIMSS.Cap3
                    Else
                        mIMSS.Total = 0.0#
                    End If
                Else
                    ' Workers whose integrated wage is below 1.0452 times the daily minimum wage
                    ' get a zero total. The function then exits before 52A is written, so 52A
                    ' keeps its previous value.
                    If mTRABAJADOR_BASE.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                        .Item(("52")).Total = 0.0#
                        Exit Function
                    End If
                    'Monto total de las ptu, vacaciones
                    Dim vPTUVacSalario As Double
                    vPTUVacSalario = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                    'Dia de salario mensual
                    Dim vSalarioDiaMensual As Double
                    vSalarioDiaMensual = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / vDiasCotIMSSMes
                    'Integrado del trabajador
                    Dim vIntegrado As Double
                    vIntegrado = mTRABAJADOR_BASE.SueldoIntegrado


                    ' Selects rows dated on or before now, newest first, and uses only the first
                    ' one. If the table has no such row, every rate and limit stays zero, so all
                    ' computed components are zero.
                    myRows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If myRows.Length > 0 Then
                        myRow = myRows(0)
                        mPormRT = IIf(Not IsDBNull(myRow("cpt")), myRow("cpt"), 0)
                        mPormEEPD = IIf(Not IsDBNull(myRow("pdt")), myRow("pdt"), 0)
                        mPormGMPD = IIf(Not IsDBNull(myRow("crpt")), myRow("crpt"), 0)
                        mPormIVDPD = IIf(Not IsDBNull(myRow("ivt")), myRow("ivt"), 0)
                        mPormGMPDEXC = IIf(Not IsDBNull(myRow("cvt")), myRow("cvt"), 0)
                        ' The two limits are Integer multiples of the reference amount that cap
                        ' the wage base of the last two components.
                        mLimGMPDExc = IIf(Not IsDBNull(myRow("cvst")), myRow("cvst"), 0)
                        mLimIVDExc2 = IIf(Not IsDBNull(myRow("ivst")), myRow("ivst"), 0)
                    End If

                    'IMSS Enfermedad General
                    vDiasVac = mCONCEPTOS_BASE.Item("DNOM").Total
                    vconjunto = mCONCEPTOS_BASE.Item("DINCAP").Total _
                                + mCONCEPTOS_BASE.Item("DIASM").Total _
                                + mCONCEPTOS_BASE.Item("DIAST").Total
                    If mPERIODO_BASE.Categoria = "QUINCENAL" And vconjunto >= 15 Then vDiasVac = vDiasVac - vDiasSubsidioCausadoPeriodo
                    vdiasdescsubsiio = mCONCEPTOS_BASE.Item("DAUS").Total - vconjunto
                    vDiasVac = IIf(vDiasVac <= 0, 0, vDiasVac)
                    vconjunto = IIf(vconjunto <= 0, 0, vconjunto)
                    vdiasdescsubsiio = IIf(vdiasdescsubsiio <= 0, 0, vdiasdescsubsiio)
                    If vDiasVac < (vconjunto + vdiasdescsubsiio) Then vconjunto = 0


                    ' Only the wage above three times the reference amount is charged. Example:
                    ' wage 600, reference 100, rate 1.1, v1 14 gives (600 - 300) * 0.011 * 14 =
                    ' 46.2. A wage below that threshold would go negative, so it is floored at
                    ' zero.
                    mRT = (vIntegrado - ((UMA * 3))) * (mPormRT / 100) * v1

                    If mRT < 0 Then mRT = 0

                    ' These two components apply their rates to the full integrated wage, with no
                    ' threshold and no cap.
                    mEEPD = vIntegrado * (mPormEEPD / 100) * v2
                    mGMPD = vIntegrado * (mPormGMPD / 100) * v3

                    ' The wage base is capped at the limit times the reference amount. Example:
                    ' limit 25 and reference 100 cap the base at 2500, so a wage of 3000 is
                    ' charged on 2500 while a wage of 2000 is charged on 2000.
                    If mTRABAJADOR.SueldoIntegrado >= (mLimIVDExc2 * UMA) Then
                        mIVDPDExc = UMA * mLimIVDExc2 * (mPormIVDPD / 100) * v4
                    Else
                        mIVDPDExc = mTRABAJADOR.SueldoIntegrado * (mPormIVDPD / 100) * v4
                    End If

                    If mTRABAJADOR.SueldoIntegrado >= (mLimGMPDExc * UMA) Then
                        mGMPDExc = UMA * mLimGMPDExc * (mPormGMPDEXC / 100) * v5
                    Else
                        mGMPDExc = mTRABAJADOR_BASE.SueldoIntegrado * (mPormGMPDEXC / 100) * v5
                    End If
                    If mRT < 0.0# Then mRT = 0.0#
                    ' Total is the sum of all five components. 52A keeps the share from the two
                    ' capped components so that it can be reported on its own.
                    mIMSS.Total = mRT + mEEPD + mGMPD + mIVDPDExc + mGMPDExc
                    mCONCEPTOS.Item(("52A")).Total = mIVDPDExc + mGMPDExc

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-reset pattern for 52A. When 52A is captured and this runs after d_52_Imss,
    ''' Cap1 replaces the share that d_52_Imss computed.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item(("52A")).Exento = 0.0#
                .Item(("52A")).Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-then-reset pattern, for 52D.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item(("52D")).Exento = 0.0#
                .Item(("52D")).Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Formulas Vales de Despensa Imss - D7 3096"

    ''' <summary>
    ''' When 53 is captured, Cap1 is written to both 53 and 45, overwriting 45. Otherwise 53 copies
    ''' the current 45 total, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
