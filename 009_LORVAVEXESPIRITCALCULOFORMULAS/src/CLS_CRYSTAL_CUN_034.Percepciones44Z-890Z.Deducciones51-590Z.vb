' Computes a set of payroll concepts for one worker and period by reading and writing items of the
' shared concept collection, keyed by concept code such as "44Z", "45", "51" and the day counters.
' The methods return no value. Their results land in the Total, Exento and Gravado of items in
' mCONCEPTOS, while the month-accumulated values in mANUALES drive proration and month-end logic.
' Several methods add into the "PGR1" and "PSGR" totals that d_51_ISPT_ later reads to build its
' tax base, so they must run before it. Errors are caught per method and shown in a message box,
' and the run then continues with whatever items were already updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO

    ''' <summary>
    ''' Folds concepts "44", "44A" and "28" into "44Z". A captured value wins, taking the first
    ''' nonzero of Cap1, Cap2 and Cap3; otherwise the three totals are summed. If the item is
    ''' captured but all three captures are zero, the previous 44Z total is kept.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source concepts are zeroed after folding so their amounts are carried only
                ' once, through 44Z. The order matters: resetting them first would make the sum on
                ' the uncaptured path zero.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' 44Z is left with no exempt or taxed split; only its Total is set here.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With


        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes meal-voucher concept "45" and its exempt part, capped twice. The first cap is a
    ''' daily rate times (15 + DPEND days); the second is a monthly exempt room of 30 daily rates
    ''' minus what EX49 has already accumulated this month. Example: rate 100, DPEND 0 and EX49
    ''' accumulated 2000 give caps of 1500 and 1000, so a computed 3100 becomes Total 1500 and
    ''' Exento 1000, and 500 is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim pTrabajador As CLS_TRABAJADORc

        Try

            Dim pPeriodo As CLS_PERIODO = mPERIODO
            pTrabajador = mTRABAJADOR
            Dim pConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The two rates are chosen by different flags: AplicaUma = "SI" sets the cap rate, and
            ' Exento_UMA = True sets the rate for the exempt room. Each falls back to
            ' SalarioMinimoDf.
            Dim mSalarioUMA As Double = IIf(pConcepto.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSalarioUMAGlobal As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim pVALEDESPENSA_UMA As Double = mSalarioUMA * (15 + pConcepto.Item("DPEND").Total)
            Dim pSMGL As Double = mSalarioUMAGlobal * 30 'Monto USAR PARA VALES DETACTADO EXENTO LIMITE DEL 40% UMA

            Dim pBASE40 As Double
            Dim pBASE40POR As Double
            Dim pDiasMes As Integer
            Dim pMontoExacto As Double
            Dim pExacto As Double

            'DETERMINA LA DIFERENCIA SI EL TRABAJADOR RECIBE POR INFONABAL UN 40% IMPORTE EXENTO POR LEY, Y DEBE SER DETRAIDO EXENTO VALES
            pBASE40 = pSMGL - pAnuales.Item("EX49").AcumuladoMensual
            pBASE40 = IIf(pBASE40 <= 0, 0, pBASE40)

            ' A captured Cap1 is taken as the amount without the (15 + DPEND) cap; only its exempt
            ' part is limited by the remaining room.
            If pConcepto.Item("45").Capturado = True Then
                pMontoExacto = pConcepto.Item("45").Cap1
                If pMontoExacto > pBASE40 Then : pExacto = pBASE40
                Else : pExacto = pMontoExacto
                End If
            Else

                ' Paid days for the proration. Subtracting (DAUS − DIASO) removes DAUS and adds
                ' DIASO back.
                pBASE40POR = pConcepto.Item("DVIG").Total + pConcepto.Item("DVAC").Total + pConcepto.Item("SEPD").Total + pConcepto.Item("DPEND").Total
                pBASE40POR -= pConcepto.Item("DAUS").Total - pConcepto.Item("DIASO").Total
                ' A worker-specific voucher value is prorated by the calendar days of the period's
                ' starting month when Vales_Mes is 0, and by a fixed 30 when it is 1. For example,
                ' 3100 over a 31-day month for 31 paid days gives 3100.
                If pTrabajador.Vales_Valor <> 0 Then
                    If pTrabajador.Vales_Mes = 0 Then : pDiasMes = DateTime.DaysInMonth(Year(pPeriodo.FechaInicial), Month(pPeriodo.FechaInicial))
                    End If
                    If pTrabajador.Vales_Mes = 1 Then
                        pDiasMes = 30
                    End If
                    pMontoExacto = pTrabajador.Vales_Valor / pDiasMes * pBASE40POR
                Else
                    ' Without a worker value the global amount is used: category "S" takes
                    ' ValesDespensaSc over calendar days, and any other category takes
                    ' ValesDespensaCc over 30 days.
                    Dim pValesDespensaSc As Double
                    If pTrabajador.CategoriaFactor.Trim = "S" Then
                        pValesDespensaSc = gPARAMS02.ValesDespensaSc
                        pDiasMes = DateTime.DaysInMonth(Year(pPeriodo.FechaInicial), Month(pPeriodo.FechaInicial))
                    Else
                        pValesDespensaSc = gPARAMS02.ValesDespensaCc
                        pDiasMes = 30
                    End If
                    pMontoExacto = pValesDespensaSc / pDiasMes * pBASE40POR
                End If
                If pMontoExacto > pVALEDESPENSA_UMA Then : pMontoExacto = pVALEDESPENSA_UMA
                End If
                If pMontoExacto > pBASE40 Then : pExacto = pBASE40
                Else : pExacto = pMontoExacto
                End If
            End If

            ' Nothing is written when the amount is zero or negative, so 45, 49 and EX49 keep
            ' their previous values. Otherwise the exempt amount is mirrored into 49 and EX49, and
            ' only the taxed remainder goes into PSGR.
            If pMontoExacto > 0 Then

                pConcepto.Item("45").Total = pMontoExacto
                pConcepto.Item("45").Exento = pExacto
                pConcepto.Item("49").Total = pExacto
                pConcepto.Item("EX49").Total = pExacto
                pConcepto.Item("PSGR").Total += (pConcepto.Item("45").Total - pConcepto.Item("45").Exento)

            End If

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_45_VALES_DESPENSA_ (" & pTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes complement concept "45A" as fully taxed. A captured Cap1 is treated as a monthly
    ''' amount and prorated by paid days, dividing by 30 for category "C" and by the calendar days
    ''' of the period's month otherwise. When nothing is captured, only company "006" category "C"
    ''' gets an amount: 10% of daily salary per paid day, capped by the daily rate times paid days.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                Dim pAnuales As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim pPeriodo As CLS_PERIODO = mPERIODO

                Dim ValorUMAGlobal As Double

                ' Reset first so any company, branch or category combination not matched below
                ' ends with a zero total instead of a stale one.
                .Item("45A").Total = 0

                pTrabajador.LoadKardexBasico()

                Dim pdiasMes As Double = DateTime.DaysInMonth(Year(pPeriodo.FechaInicial), Month(pPeriodo.FechaInicial))

                Dim pdiasen01 As Double
                Dim pdiasen02 As Double
                ' Paid days for this period are DVIG + DVAC + SEPD + DPEND − DAUS + DIASO; for
                ' example 15 + 0 + 0 + 0 − 1 + 0 = 14.
                pdiasen01 = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                pdiasen01 -= .Item("DAUS").Total
                pdiasen01 += .Item("DIASO").Total

                pdiasen02 = pAnuales.Item("DVIG").AcumuladoMensual + pAnuales.Item("DVAC").AcumuladoMensual + pAnuales.Item("SEPD").AcumuladoMensual + pAnuales.Item("DPEND").AcumuladoMensual
                pdiasen02 -= pAnuales.Item("DAUS").AcumuladoMensual
                pdiasen02 += pAnuales.Item("DIASO").AcumuladoMensual

                ValorUMAGlobal = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * pdiasen01

                If .Item("45A").Capturado = True Then

                    ' The branches for companies "001"/"004", "002"/"003", and "005" with branch
                    ' "005" or "012" all apply the same rule. For example, Cap1 600, category "C"
                    ' and 14 days give 600 / 30 × 14 = 280.
                    If pTrabajador.ClaveCompania.Trim = "001" Or pTrabajador.ClaveCompania.Trim = "004" Then
                        If pTrabajador.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * pdiasen01
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / pdiasmes * pdiasen01
                        End If
                    End If

                    If pTrabajador.ClaveCompania.Trim = "005" And pTrabajador.ClaveSucursal.Trim = "005" Then
                        If pTrabajador.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * pdiasen01
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / pdiasmes * pdiasen01
                        End If
                    End If

                    If pTrabajador.ClaveCompania.Trim = "005" And pTrabajador.ClaveSucursal.Trim = "012" Then
                        If pTrabajador.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * pdiasen01
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / pdiasmes * pdiasen01
                        End If
                    End If

                    If pTrabajador.ClaveCompania.Trim = "002" Or pTrabajador.ClaveCompania.Trim = "003" Then
                        If pTrabajador.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = .Item("45A").Cap1 / 30 * pdiasen01
                        Else
                            .Item("45A").Total = .Item("45A").Cap1 / pdiasmes * pdiasen01
                        End If
                    End If

                    ' Company "006" prorates a captured value only for category "S"; other
                    ' categories of that company keep the zero set above.
                    If pTrabajador.ClaveCompania.Trim = "006" Then
                        If pTrabajador.CategoriaFactor.Trim = "S" Then

                            .Item("45A").Total = .Item("45A").Cap1 / pdiasmes * pdiasen01


                        End If
                    End If

                Else
                    If pTrabajador.ClaveCompania.Trim = "006" Then

                        If pTrabajador.CategoriaFactor.Trim = "C" Then

                            ValorUMAGlobal = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * pdiasen01
                            ' Example: daily salary 500 and 14 days give 700. With a daily rate of
                            ' 100 the cap is 1400, so 700 stands.
                            .Item("45A").Total = pTrabajador.SueldoDiario * 0.1 * pdiasen01
                            If .Item("45A").Total > ValorUMAGlobal Then : .Item("45A").Total = ValorUMAGlobal
                            End If
                        End If
                    End If

                End If

                ' No part is exempt, so Gravado always equals Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes incapacity subsidy "46", but only when the global Subsidio_Incap setting is
    ''' nonzero. The first nonzero capture picks the formula: Cap1 days at 40% of daily salary, Cap2
    ''' days at full daily salary, or Cap3 as a fixed amount. For example, daily salary 500 and Cap1
    ''' 3 give 600. With no capture the previous total remains.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR


                If gPARAMS02.Subsidio_Incap <> 0 Then

                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = (pTrabajador.SueldoDiario * 0.4) * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = pTrabajador.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Setting 1 makes the amount fully taxed and setting 2 fully exempt; any other
                    ' nonzero setting leaves Exento and Gravado as they were.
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


        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Net-salary adjustment "50" takes the first nonzero capture and adds its total into PGR1, the
    ''' taxed base read by d_51_ISPT_. Calling it twice in one run would add the amount twice.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' With no nonzero capture the total is not reassigned, so whatever value the item
                ' already holds is what gets added.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same capture rule and PGR1 accumulation as concept 50 to "56B", which is also
    ''' fully taxed.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS


                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the 890Z total; without a capture the item is left untouched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If

            End With


        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction counterpart of p_890Z_AJUSTE_: a captured Cap1 sets 590Z, otherwise nothing
    ''' changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If

            End With


        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes deduction "51B" for amounts whose concept has Reglamento 86, using an incremental
    ''' method. A monthly share of each amount (amount / 365 × 30.4) is added to a monthly salary
    ''' base of SueldoDiario × 30. The tax on that sum minus the tax on the base alone, divided by
    ''' the share, gives a rate, which is applied to the full amount. Example: amount 3650 gives a
    ''' share of 304; if the tax rises by 30.4, the rate is 0.1 and 365 is withheld.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' pIMP holds the tax on the base alone and is computed once. pIMPP is reused for each
        ' amount and its ISPT is read right after each call, so every difference is measured
        ' against the same base.
        Dim pIMP As New CLS_IMPUESTOS
        Dim pIMPT As New CLS_IMPUESTOS
        Dim pIMPP As New CLS_IMPUESTOS

        Try

            Dim pConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iDiasMes As Integer
            iDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim mBASE01 As Double
            mBASE01 = (mTRABAJADOR.SueldoDiario * 30)
            Dim pPREV01 As Double
            Dim pPREV02 As Double
            pPREV01 = 0
            pPREV02 = 0

            pIMP.CalculoReglamento113SinSubsEmp_(mBASE01)
            With pConcepto

                ' A captured Cap1 replaces the whole computation.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    ' Concept 08A feeds pPREV02, while concepts 31 and 31A both accumulate into
                    ' pPREV01.
                    If .Item("08A").Reglamento = 86 Then
                        Dim pMontoPTU As Double
                        Dim pTotalDiasMes As Double
                        Dim pTasadeInterez As Double
                        Dim pMontoMensual As Double
                        pMontoPTU = .Item("08A").Total
                        pTotalDiasMes = pMontoPTU / 365 * 30.4
                        pMontoMensual = mBASE01 + pTotalDiasMes

                        pIMPP.CalculoReglamento113SinSubsEmp_(pMontoMensual)
                        pTasadeInterez = pIMPP.ISPT - pIMP.ISPT
                        ' The zero check avoids dividing by a zero share when the amount is zero.
                        If pTotalDiasMes <> 0 Then : pPREV02 = (pTasadeInterez / pTotalDiasMes)
                            pPREV02 = pMontoPTU * pPREV02
                        Else : pPREV02 = 0
                        End If
                    Else
                        pPREV02 = 0
                    End If

                    If pConcepto.Item("31").Reglamento = 86 Then
                        Dim pMontoPTU As Double
                        Dim pTotalDiasMes As Double
                        Dim pTasadeInterez As Double
                        Dim pMontoMensual As Double
                        ' For 31 only the part above EX31 is used, so the EX31 portion is excluded
                        ' both from the share and from the amount the rate is applied to.
                        pMontoPTU = pConcepto.Item("31").Total - pConcepto.Item("EX31").Total
                        pTotalDiasMes = pMontoPTU / 365 * 30.4
                        pMontoMensual = mBASE01 + pTotalDiasMes
                        pIMPP.CalculoReglamento113SinSubsEmp_(pMontoMensual)
                        pTasadeInterez = pIMPP.ISPT - pIMP.ISPT
                        ' pPREV01 is still zero here, so the two steps yield amount times rate,
                        ' which 31A then adds to.
                        If pTotalDiasMes <> 0 Then : pPREV01 += (pTasadeInterez / pTotalDiasMes)
                            pPREV01 = pMontoPTU * pPREV01
                        Else : pPREV01 += 0
                        End If
                    Else
                        pPREV01 += 0
                    End If

                    If pConcepto.Item("31A").Reglamento = 86 Then
                        Dim pMontoPTU As Double
                        Dim pTotalDiasMes As Double
                        Dim pTasadeInterez As Double
                        Dim pMontoMensual As Double
                        Dim pFactor As Double
                        pMontoPTU = pConcepto.Item("31A").Total
                        pTotalDiasMes = pMontoPTU / 365 * 30.4
                        pMontoMensual = mBASE01 + pTotalDiasMes
                        pIMPP.CalculoReglamento113SinSubsEmp_(pMontoMensual)
                        pTasadeInterez = pIMPP.ISPT - pIMP.ISPT
                        If pTotalDiasMes <> 0 Then : pFactor = (pTasadeInterez / pTotalDiasMes)
                            pPREV01 += pMontoPTU * pFactor
                        Else : pPREV01 += 0
                        End If
                    Else
                        pPREV01 += 0
                    End If

                    ' The sum is floored at zero so 51B is never negative.
                    .Item("51B").Total = (pPREV01 + pPREV02)
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If

                End If

            End With

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable entry point that hands the whole tax computation to CalculaISRNominaSegunTabla
    ''' with the same worker, period and concepts; a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes tax concept IMP1, credit CRED, and the resulting deduction 51 or negative balance
    ''' 51A. When the period is not month end, the period's taxed income is projected to
    ''' DiasProyecta days, taxed by table 113, and scaled back to the period's days. At month end
    ''' the whole month's income is taxed and the tax already accumulated is subtracted. Results
    ''' depend on PGR1 and PSGR already holding the period's taxed perceptions.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim pTrabajador As CLS_TRABAJADORc
        Try

            pTrabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim pANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim pPeriodo As CLS_PERIODO = mPERIODO
                Dim dBase As Double
                Dim dLitIzq As Double
                Dim dCuotaFija As Double
                Dim dPorExced As Double
                Dim dLimExcede As Double
                Dim dISPT As Double
                Dim dCreditoSal As Double
                Dim dSubSidio As Double

                Dim pDiasDelMes As Double
                Dim pDiasPerProyectado As Double
                pDiasPerProyectado = gPARAMS02.DiasProyecta
                ' Counts the days in this period (DVIG + SEPD + DPEND + DVAC + DIASC − DAUS) and
                ' the same count accumulated earlier in the month; together they form the divisor
                ' of the projection.
                pDiasDelMes = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                pDiasDelMes -= .Item("DAUS").Total
                Dim pDiasDelMesAcumulado As Double
                pDiasDelMesAcumulado = pANUALES.Item("DVIG").AcumuladoMensual + pANUALES.Item("SEPD").AcumuladoMensual + pANUALES.Item("DPEND").AcumuladoMensual + pANUALES.Item("DVAC").AcumuladoMensual + pANUALES.Item("DIASC").AcumuladoMensual
                pDiasDelMesAcumulado -= pANUALES.Item("DAUS").AcumuladoMensual
                ' With no taxed income, IMP1, SUBS and CRED are all zeroed below.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                    If pPeriodo.IsMesFin = True Then

                        dBase = IIf(pDiasDelMes > 0, (((pANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total) + (pANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total))), 0)
                    Else

                        ' Projection example: 6000 of combined PGR1 and PSGR over 15 days with
                        ' DiasProyecta 30.4 gives a base of 6000 / 15 × 30.4 = 12160. In both
                        ' branches, a period with no positive days gets a zero base.
                        dBase = IIf(pDiasDelMes > 0, (((pANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total) + (pANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total)) / (pDiasDelMes + pDiasDelMesAcumulado) * pDiasPerProyectado), 0)
                    End If


                    ' A captured PGR1 replaces both the stored total and the base directly, with
                    ' no projection.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        dBase = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        dBase = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        dBase = .Item("PGR1").Total
                    End If


                    Dim pTablaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dBase)
                    Dim MYTABLA19 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dBase)
                    Dim pTablaCreditoSal As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dBase)

                    ' Table formula: (base − lower limit) × excess percent + fixed fee. For
                    ' example, base 12160, limit 10000, 20% and fee 1000 give 1432, which before
                    ' month end becomes 1432 / 30.4 × 15 ≈ 706.58.
                    dLitIzq = pTablaImpuestos.LimiteInferior
                    dCuotaFija = pTablaImpuestos.CuotaFija
                    dPorExced = pTablaImpuestos.Excedente / 100
                    dLimExcede = dBase - dLitIzq
                    dISPT = dLimExcede * dPorExced
                    dISPT += dCuotaFija
                    If pPeriodo.IsMesFin = True Then
                        ' At month end, the monthly tax minus what IMP1 already accumulated gives
                        ' this period's part, which can be negative.
                        dISPT = dISPT - pANUALES.Item("IMP1").AcumuladoMensual

                    Else
                        dISPT = dISPT / pDiasPerProyectado * pDiasDelMes
                    End If
                    .Item("IMP1").Total = dISPT
                    ' A captured Cap1 overrides the computed tax.
                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If


                    .Item("SUBS").Total = 0


                    ' The credit comes from table 115's fixed fee. At month end it is reduced by
                    ' credit already accumulated and then scaled by period days over
                    ' pPeriodo.Dias; otherwise it is scaled like the tax, from projected to actual
                    ' days.
                    dCreditoSal = pTablaCreditoSal.CuotaFija


                    If pPeriodo.IsMesFin = True Then
                        dCreditoSal = dCreditoSal - pANUALES.Item("CRED").AcumuladoMensual
                        dCreditoSal = dCreditoSal / pPeriodo.Dias * pDiasDelMes
                    Else
                        dCreditoSal = dCreditoSal / pDiasPerProyectado * pDiasDelMes
                    End If
                    .Item("CRED").Total = dCreditoSal
                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                Dim dRESULT As Double
                Dim dDBase As Double
                dDBase = .Item("IMP1").Total
                ' A positive difference goes to 51 and a negative one to 51A; an exact zero leaves
                ' both items as they were.
                dRESULT = dDBase - .Item("CRED").Total

                If dRESULT > 0 Then
                    .Item("51").Total = dRESULT
                    .Item("51A").Total = 0
                Else
                    If dRESULT < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = dRESULT
                    End If
                End If

                ' At month end with perceptions, pDiasVIGENTES counts paid days of the whole
                ' month, subtracting incapacity days as an absolute value whether DINCAP is stored
                ' positive or negative.
                If pPeriodo.IsMesFin = True And .Item("PERC").Total > 0 Then
                    Dim pDiasMes As Integer
                    pDiasMes = DateTime.DaysInMonth(Year(pPeriodo.FechaInicial), Month(pPeriodo.FechaInicial))
                    Dim pDiasVIGENTES As Double = 0
                    pDiasVIGENTES += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    pDiasVIGENTES -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
                    pDiasVIGENTES += pANUALES.Item("DVIG").AcumuladoMensual + pANUALES.Item("SEPD").AcumuladoMensual + pANUALES.Item("DPEND").AcumuladoMensual + pANUALES.Item("DVAC").AcumuladoMensual
                    pDiasVIGENTES -= pANUALES.Item("DAUS").AcumuladoMensual + IIf(pANUALES.Item("DINCAP").AcumuladoMensual < 0, pANUALES.Item("DINCAP").AcumuladoMensual * -1, pANUALES.Item("DINCAP").AcumuladoMensual)


                    ' When the worker allows ISR refunds and the month's tax is negative, the
                    ' excess moves to concept 800 as a positive amount. 51A then becomes the
                    ' credit prorated by pDiasVIGENTES over calendar days; for example, credit
                    ' 300, a 31-day month and 29 days give −280.65.
                    If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (((.Item("CRED").Total / pDiasMes) * pDiasVIGENTES)) * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If


                End If
                ' Captured 51 and 51A override everything above. 51A is checked last, so if both
                ' are captured 51A wins and 51 ends at zero.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With

        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISR_ (" & pTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
