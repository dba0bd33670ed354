' Deduction formulas for payroll: each method reads and writes entries in the shared
' CLS_COLLECTION_CONCEPTOS, keyed by codes such as "51B" or "52". A method uses manually captured
' values (Capturado, Cap1 to Cap3) when they are present and a computed value otherwise. Some
' methods depend on totals left by others in the same collection, so call order matters: 01A must
' be set before 51G and 51J, 51J before 51F, and 45 before an uncaptured 53; d_52_Imss rewrites
' 52A whenever it computes 52 itself. d_52_Imss does most of the arithmetic, combining day counts,
' a daily base from gPARAMS02 and dated rate rows from MOD_TABLAS.dbPORCIMSS. Every method traps
' its own exceptions, shows the message in a MessageBox and returns Nothing, keeping whatever it
' wrote before the failure.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MODELO.FUNCIONES


Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

#Region "DeducciOnes"


    ''' <summary>
    ''' Moves a captured annual adjustment into one of two other concepts by the sign of Cap1, then
    ''' empties 51D. Example: Cap1 = -250 sets 890Z.Total to 250; Cap1 = 400 sets 590Z.Total to 400.
    ''' The target Total is overwritten, not added to. Cap2 and Cap3 are ignored. An uncaptured 51D
    ''' exits at once and is left untouched.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCTO As CLS_CONCEPTO = mCONCEPTOS("51D")

            ''SI EL AJUSTE ANUAL ISPT ES ( + ) SE PASA AL CONCEPTO 590Z 

            If Not mCTO.Capturado Then Exit Function
            ' A zero Cap1 writes to neither 590Z nor 890Z, but 51D is still cleared below.
            If mCTO.Cap1 <> 0 Then
                If mCTO.Cap1 < 0 Then
                    ' Negating the amount stores the adjustment in 890Z as a positive figure.
                    mCONCEPTOS("890Z").Total = (mCTO.Cap1 * -1)
                ElseIf mCTO.Cap1 > 0 Then

                    mCONCEPTOS("590Z").Total = mCTO.Cap1
                End If
            End If

            ''LIMPIAR EL CONCEPTO 51D

            mCONCEPTOS("51D").Cap1 = 0
            mCONCEPTOS("51D").Cap2 = 0
            mCONCEPTOS("51D").Cap3 = 0
            mCONCEPTOS("51D").Total = 0
            mCONCEPTOS("51D").Exento = 0
            ' Resetting Capturado makes 51D look uncaptured to any method that runs later in the
            ' same pass. For example, d_51D_ISR_AJUSTE_ANUAL_ would then leave Total at the 0 set
            ' here instead of copying Cap1.
            mCONCEPTOS("51D").Capturado = False

        Catch ex As Exception
            ' The error is only displayed; the caller gets Nothing either way and cannot tell that
            ' the call failed.
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)


        End Try

    End Function



    ''' <summary>
    ''' Sets the 51B total from the first non-zero capture field, checked in the order Cap1, Cap2,
    ''' Cap3. Example: Cap1 = 0, Cap2 = 120, Cap3 = 80 gives 120. When all three are zero, Total
    ''' keeps its previous value. Capturado is not checked.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' For a captured 51C, Total is Cap1, or 0 when Cap1 is zero. Otherwise the method draws the
    ''' amount from the worker's 51C balance records, but only when a balance collection was passed.
    ''' With mSALDOS Nothing and 51C uncaptured, nothing changes.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then 'EN LA CAPTURA
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then

                Dim mSLD As CLS_SALDOS
                Dim mSDO As Double

                ' Every balance row for 51C adds to the same Total, so several rows accumulate.
                ' Saldo, however, keeps only the remainder of the last matching row.
                For Each mSLD In mSALDOS
                    If mSLD.ClaveConcepto = "51C" Then
                        'restar el pago final menos los saldos a favor

                        mSDO = mSLD.Saldo - mSLD.Descuento

                        ' Takes the scheduled discount when the balance covers it, otherwise
                        ' whatever balance remains. Example: Saldo 300 and Descuento 100 give mSDO
                        ' 200, so Total grows by 100 and Saldo becomes 200. Saldo 80 and Descuento
                        ' 100 give mSDO -20, so Total grows by 80 and Saldo becomes 0.
                        mCONCEPTOS("51C").Total += IIf(mSDO > 0, mSLD.Descuento, mSLD.Saldo)


                        mCONCEPTOS("51C").Saldo = IIf(mSDO > 0, mSDO, 0)
                    End If
                Next

            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-non-zero rule as the 51B adjustment, over Cap1, Cap2 and Cap3 of 51E.
    ''' Total is left as it was when all three are zero.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Copies Cap1 into Total only when 51B is captured; otherwise the existing total stays. Exento
    ''' and Gravado are zeroed in every case, so this deduction never carries an exempt or taxable
    ''' split.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Follows the same pattern for 51C: a captured Cap1 becomes the total, and the exempt and
    ''' taxable parts are always cleared.
    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Applies the capture-or-keep rule to 51D. If d_51D_AjusteAnualIspt ran first, 51D is already
    ''' uncaptured and zeroed, so this leaves it at 0.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Applies the capture-or-keep rule to 51E; the other 51E method writes its total from the
    ''' first non-zero capture field instead.
    ''' </summary>
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Always recomputed as ten percent of the 01A total, whether or not 51G was captured. Example:
    ''' 01A = 10000 gives 51G = 1000. 01A must already hold its final value for the period.
    ''' </summary>
    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mhon As Double

                mhon = mCONCEPTOS("01A").Total * 0.1

                .Item("51G").Total = mhon

            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the capture-or-keep rule to 51H, with Exento and Gravado forced to zero.
    ''' </summary>
    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Applies the capture-or-keep rule to 51I, with Exento and Gravado forced to zero.
    ''' </summary>
    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
    ''' Without a capture, the total is sixteen percent of 01A stored as a negative amount. Example:
    ''' 01A = 10000 gives 51J = -1600. The 51F formula reads this total, so 51J must be computed
    ''' first.
    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
                    ' The sign is negative here, while the 51G honorarium amount from the same
                    ' base stays positive.
                    .Item("51J").Total = (mCONCEPTOS("01A").Total * 0.16) * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Without a capture, the total is two thirds of 51J with the sign flipped. Example: 51J =
    ''' -1600 gives (-1600 / 3) * 2 = -1066.67, which becomes 1066.67. If 51J has not been computed
    ''' yet, the result comes from a stale or zero total.
    ''' </summary>
    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
                    .Item("51F").Total = ((.Item("51J").Total / 3) * 2) * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Computes the worker's IMSS deduction into 52, and its invalidity and old-age portion into
    ''' 52A. It builds day counts from the current concepts and last month's accumulators in
    ''' mANUALES. A captured 52 short-circuits the computation. Otherwise the dated rate row is
    ''' applied to the integrated daily salary, in five terms.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
               ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim mCliente As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPeriodoActual As CLS_PERIODO = mPERIODO
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

                'Dias IMSS
                Dim mDIM As Integer
                ' Days worked this period: vigencia, pending, SEPD and vacation days from the
                ' concept totals.
                Dim mDI As Integer


                ' The daily base is the UMA when 52 is flagged AplicaUma = "SI" (an exact,
                ' case-sensitive text match), otherwise the minimum wage. All cap and threshold
                ' terms below scale with it.
                Dim SMD As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mUMA As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                ' Holds the number of days in the month of the period start, not in the year. It
                ' is compared with 31 for the adjustment day below.
                Dim mDiasdelAño As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                'Dias IMSS-Dias en Mes anterior
                Dim valor As Integer


                'Dias ausentismo del mes anterior con base en la empresa consultada
                valor = CInt(mANUAL("DAUS").AcumuladoMensual)
                'Valor -las incapacidades del mes anterior

                valor = valor - (mANUAL("DINCAP").AcumuladoMensual + mANUAL("DIASM").AcumuladoMensual + mANUAL("DIAST").AcumuladoMensual)
                'restamos los 7 dias eso se debe a cuestiones de la tabla del imss y los reportes que se entregan
                If mDIM >= 7 Then
                    valor = valor - 7
                Else
                    valor = 0
                End If

                'Dias ausentismo del mes ACTUAL con base en la empresa consultada ***************************************************
                Dim valor2 As Integer
                ' Current-month absence net of incapacity, maternity (DIASM) and DIAST days. It is
                ' subtracted again from the invalidity and old-age day counts.
                valor2 = CInt(mCONCEPTOS("DAUS").Total)
                'Valor -las incapacidades del mes ACTUAL
                valor2 = valor2 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)


                ' Sums the previous-month and current-month net absence, clamped below at zero.
                mDIM = CInt(valor + valor2)
                'para quitar error de dias superiores entre los meses con ausentismo <=0
                mDIM = IIf(mDIM < 0, 0, mDIM)


                'Dias IMSS-DIAS LABORADOS 14/09/2018 A
                mDI = CInt(mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAC").Total)

                ' An extra day added to every day count, 0 by default.
                Dim mVarADP As Integer = 0

                'EL ERROR EL SISTEMA CALICULAMOS 15 DIAS   Y CRSYSTAL PULL 16
                If mDiasdelAño = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mCliente.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    ' Set to 1 only for a 31-day month in a Q category period that closes the
                    ' month, for a worker whose type starts with C, when PagoConfianza is on.
                    ' Example: 15 days in force then count as 16.
                    mVarADP = 1
                End If

                Dim cto = mCONCEPTOS("52")


                '<< Modificacion 3.2.5.1 > 

                Dim mINDdesc As Integer = mDI - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + mVarADP

                ' mINDdesc, mINDEdes and mINDPD are the same figure: days in force minus the three
                ' incapacity kinds plus the adjustment day. They weight the excess-salary term,
                ' the Crpt term and the Pdt term respectively.
                Dim mINDEdes As Integer = mDI - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + mVarADP
                Dim mINDPD As Integer = mDI - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + mVarADP
                ' < / Modificacion 3.2.5.1 > 


                ''dias de Invalidez y Vida descontando el ausentismo del mes ACTUAL
                Dim mINV_VID_T As Integer = mDI - valor2 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + mVarADP

                ''dias de Cesantia y Vejez descontando el ausentismo del mes ACTUAL
                Dim mCV_T As Integer = mDI - valor2 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + mVarADP

                ' Clamping keeps a period with more incapacity than days in force from producing a
                ' negative charge. Example: 10 days with 12 incapacity days gives -2, which
                ' becomes 0.
                mINDdesc = IIf(mINDdesc < 0, 0, mINDdesc)
                mINDEdes = IIf(mINDEdes < 0, 0, mINDEdes)
                mINDPD = IIf(mINDPD < 0, 0, mINDPD)
                mINV_VID_T = IIf(mINV_VID_T < 0, 0, mINV_VID_T)
                mCV_T = IIf(mCV_T < 0, 0, mCV_T)

                ' A captured 52 takes the first non-zero of Cap1, Cap2, Cap3, or 0. Only a Cap1
                ' value is also added to the DNOM total, so repeating the call adds it to DNOM
                ' again.
                If cto.Capturado Then
                    If cto.Cap1 <> 0 Then

                        cto.Total = cto.Cap1
                        mCONCEPTOS("DNOM").Total += cto.Cap1

                    ElseIf cto.Cap2 <> 0 Then
                        cto.Total = cto.Cap2
                    ElseIf cto.Cap3 <> 0 Then
                        cto.Total = cto.Cap3
                    Else
                        cto.Total = 0
                    End If
                Else

                    ' Below this multiple of the minimum wage the deduction is zero and the method
                    ' returns at once, before 52A is touched. For example, a minimum wage of 100
                    ' would put the threshold at 104.52. This check uses SalarioMinimoDf even when
                    ' the UMA was chosen above.
                    If mCliente.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        .Item("52").Total = 0
                        Exit Function
                    End If

                    Dim vAguinaldo As Double
                    vAguinaldo = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365


                    Dim totvar As Double 'Variables
                    Dim variables As Double
                    totvar = .Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total

                    variables = totvar / (mDI)

                    Dim mSB As Double = mCliente.SueldoIntegrado

                    Dim PCO_mPDovGuve As Double
                    Dim CUO_mPDovGuve As Double
                    Dim PCO_mRCVInfonavit As Double
                    Dim DI_mEXISTTE As Double
                    Dim CUO_mCesantiaVejez As Double

                    'SUELDO INTEGRADO

                    'TABLA PERSONA FÍSICA VARIABLES (PORCENTAJE DE CUOTAS)
                    Dim rv() = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    Dim rw As DataRow

                    Dim Cpt As Double 'Varable que guarda el porcentaje cuota patronal tomado en la fecha final del periodo
                    Dim Pdt As Double 'Varable que guarda el porcentaje IV tomado en la fecha final del periodo
                    Dim Crpt As Double 'Varable que guarda el porcentaje Cuota rename patronal tomado en la fecha final del periodo
                    Dim Ivt As Double 'Varable que guarda el porcentaje Rename tomado en la fecha final del periodo
                    Dim Cvt As Double 'Varable que guarda el porcentaje CV tomado en la fecha final del periodo

                    Dim Cvst As Integer 'Variable que guarda el porcetaje CV ST tomado en la fecha final del periodo
                    Dim Ivst As Integer 'Variable que guarda el porcentaje IV ST tomado en la fecha final del periodo

                    ' The rows are filtered to FECHA on or before the period end and sorted newest
                    ' first, so rv(0) is the rate set in force at FechaFinal. With no row, all
                    ' rates stay zero and every term of 52 comes out 0. A null column reads as
                    ' zero.
                    If rv.Length > 0 Then 'obtenemos el registro de porcentajes
                        rw = rv(0)

                        Cpt = IIf(Not IsDBNull(rw("cpt")), rw("cpt"), 0)
                        Pdt = IIf(Not IsDBNull(rw("pdt")), rw("pdt"), 0)
                        Crpt = IIf(Not IsDBNull(rw("crpt")), rw("crpt"), 0)
                        Ivt = IIf(Not IsDBNull(rw("ivt")), rw("ivt"), 0)
                        Cvt = IIf(Not IsDBNull(rw("cvt")), rw("cvt"), 0)

                        Cvst = IIf(Not IsDBNull(rw("cvst")), rw("cvst"), 0)
                        Ivst = IIf(Not IsDBNull(rw("ivst")), rw("ivst"), 0)
                    End If

                    Dim DI_mRCNOM As Integer = .Item("DNOM").Total
                    Dim DI_mICAP As Integer = .Item("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total
                    ' For quincenal periods with 15 or more incapacity days, the nominal day count
                    ' drops by the adjustment day. Note the exact text match on "QUINCENAL",
                    ' unlike the first-letter test used above.
                    If mPeriodoActual.Categoria = "QUINCENAL" And DI_mICAP >= 15 Then
                        DI_mRCNOM = DI_mRCNOM - mVarADP
                    End If


                    Dim DI_mDAus As Integer = .Item("DAUS").Total - DI_mICAP

                    DI_mRCNOM = IIf(DI_mRCNOM <= 0, 0, DI_mRCNOM)
                    DI_mICAP = IIf(DI_mICAP <= 0, 0, DI_mICAP)
                    DI_mDAus = IIf(DI_mDAus <= 0, 0, DI_mDAus)

                    ' When nominal days do not cover incapacity plus absence, the incapacity count
                    ' is reset to zero.
                    If DI_mRCNOM < (DI_mICAP + DI_mDAus) Then
                        DI_mICAP = 0
                    End If

                    '  < Adaptacion 3.2.4 > 
                    PCO_mPDovGuve = ((mSB - (SMD * 3)) * (Cpt / 100)) * mINDdesc
                    ' Applies Cpt only to the part of the daily salary above three times the base,
                    ' per day. Example: mSB 500, SMD 100, Cpt 1.1 and 15 days give (500 - 300) *
                    ' 0.011 * 15 = 33. A salary under three times the base would go negative, so
                    ' it is set to 0.
                    If PCO_mPDovGuve < 0 Then
                        PCO_mPDovGuve = 0
                    End If


                    ' Charges Pdt percent of the full integrated salary for each day in force,
                    ' with no cap.
                    CUO_mPDovGuve = (mSB * (Pdt / 100)) * mINDPD

                    ' Charges Crpt percent of the full integrated salary for each day in force,
                    ' with no cap.
                    PCO_mRCVInfonavit = ((mSB) * (Crpt / 100)) * mINDEdes


                    ' < Adaptacion 3.2.4 > 


                    'Logica de IV
                    If mCliente.SueldoIntegrado >= Ivst * SMD Then

                        ' At or above Ivst times the base, the salary is capped at that ceiling.
                        ' Example: Ivst 25 and SMD 100 give a 2500 ceiling, so a 3000 salary is
                        ' charged on 2500 * Ivt / 100 per invalidity day. Ivst comes from the rate
                        ' row as an Integer.
                        DI_mEXISTTE = ((SMD * Ivst) * (Ivt / 100)) * (mINV_VID_T)


                    Else

                        ' Below the ceiling, the actual integrated salary is charged, using the
                        ' invalidity day count that excludes current absence.
                        DI_mEXISTTE = (mCliente.SueldoIntegrado * (Ivt / 100)) * (mINV_VID_T)


                    End If

                    'Logica CV
                    If mCliente.SueldoIntegrado >= Cvst * SMD Then

                        ' Caps the old-age base in the same way, at Cvst times the base, weighted
                        ' by mCV_T. With Cvst 0 from a missing rate row, any salary passes the
                        ' test and the term is 0.
                        CUO_mCesantiaVejez = ((SMD * Cvst) * (Cvt / 100)) * mCV_T
                    Else

                        CUO_mCesantiaVejez = (mCliente.SueldoIntegrado * (Cvt / 100)) * mCV_T

                    End If


                    ' Sums the five terms into 52. 52A then receives only the invalidity plus
                    ' old-age part, which replaces any value d_52A_IMSS_CESENTIA_VEJEZ_ had set
                    ' when 52 is calculated rather than captured.
                    If PCO_mPDovGuve < 0 Then

                        PCO_mPDovGuve = 0

                    End If


                    'Cadena que define los calculos
                    .Item("52").Total = (PCO_mPDovGuve) + (CUO_mPDovGuve) +
                                        PCO_mRCVInfonavit + DI_mEXISTTE +
                                            (CUO_mCesantiaVejez)

                    'Invalidez y Vida mas Cesantia y Vejez
                    .Item("52A").Total = DI_mEXISTTE + CUO_mCesantiaVejez

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the 52A total; otherwise the 52A value set by d_52_Imss stays. The
    ''' exempt and taxable parts are cleared either way.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Applies the capture-or-keep rule to the 52D refund, with Exento and Gravado forced to zero.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Keeps 53 and 45 equal. A captured 53 writes Cap1 into both totals. An uncaptured 53 copies
    ''' the 45 total, so 45 must already be computed.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    '27/09/2018 UNIFICACION CON EL 45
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
