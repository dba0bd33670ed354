' Calculates payroll deduction concepts 51C through 55 for one worker and period by reading and
' writing Total, Exento and Gravado on the concept collection passed in. Most concepts only copy a
' captured amount (Cap1) into Total. A few derive Total from other concepts, so those concepts
' must already hold their current Total when the function runs: 51G and 51J read 01A, 51F reads
' 51J, 53 reads 45, 54 reads 42, and 55 reads 52, 51, 51A, PERC and NOGR. d_52 computes the social
' security contribution from rate rows in dbPORCIMSS and also writes 52A, which d_52A can then
' overwrite with a captured value. Every function catches any exception, shows the function name
' and message in a message box, and returns no value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MINETRA.APPSCORE.VB

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO
    ''' <summary>
    ''' When 51C is captured, its Total becomes Cap1; otherwise Total keeps whatever value it had on
    ''' entry. Exento and Gravado are zeroed in both cases, so none of this concept counts as exempt
    ''' or taxable income.
    ''' </summary>
    Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same captured-only pattern as d_51C_ISR_INDEM_, applied to concept 51D.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same captured-only pattern, applied to concept 51E; nothing is computed when it is not
    ''' captured.
    ''' </summary>
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Ignores the Capturado flag and always overwrites 51G with 10% of 01A's current Total, for
    ''' example 01A = 1000 gives 100. Exento and Gravado are left untouched here, unlike the
    ''' neighbouring concepts.
    ''' </summary>
    Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mt51g As Double
            With mCONCEPTOS
                mt51g = .Item("01A").Total * 0.1
                .Item("51G").Total = mt51g
            End With


        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same captured-only pattern, applied to concept 51H.
    ''' </summary>
    Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same captured-only pattern, applied to concept 51I.
    ''' </summary>
    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' A captured 51J uses Cap1; otherwise it is derived from 01A, so 01A must be calculated first.
    ''' d_51F_IVA_RETENIDO_ reads the result.
    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Stored as a negative value: 16% of 01A with its sign flipped, so 01A = 1000
                    ' gives -160.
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
    ''' A captured 51F uses Cap1; otherwise it is derived from 51J's Total at call time, so 51J must
    ''' already be set.
    ''' </summary>
    Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped back to positive. With 51J = -160:
                    ' -160 / 3 = -53.33, times 2 = -106.67, times -1 = 106.67.
                    .Item("51F").Total = (.Item("51J").Total / 3) * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 52 either from captured amounts or from the worker's integrated daily
    ''' salary, the paid-day counts and the rate row in effect. On the calculated path it also fills
    ''' 52A with the two capped components.
    ''' </summary>
    Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Se modifico para que tomara la primer pareja cuando se captura el mismo imss en varios puestos
            Dim mCIMSS As Double
            Dim mPDTIMSS As Double
            Dim mCRPT As Double
            Dim mIVT As Double
            Dim mCVT As Double
            Dim mIVST As Integer
            Dim mCVST As Integer
            Dim mPorIMSS As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' mUMA, the unit used for the three-unit threshold and the IVS/CVS caps, is the daily
            ' UMA when concept 52 has AplicaUma = "SI" and the Federal District minimum wage
            ' otherwise.
            Dim mUMA As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Day count of the month containing the period's start date; it is used only for the
            ' 31-day test that decides mDIAI.
            Dim mDIASMES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim mDAUS As Integer
            Dim mDINCAP As Integer
            Dim mDAUSTOT As Integer
            Dim mDIASPAGO As Integer
            Dim mDIAI As Integer
            Dim mDPAG As Integer
            Dim mDPAGIV As Integer
            Dim mDPAGCV As Integer
            Dim mDPAGIVS As Integer
            Dim mDPAGCVS As Integer
            Dim mDIASTOT As Integer

            With mCONCEPTOS
                mDAUS = mANUALES.Item("DAUS").AcumuladoMensual
                ' Starts from the month's accumulated absence days (DAUS) and removes the
                ' accumulated incapacity, DIASM and DIAST days.
                mDAUS = mDAUS - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)

                ' If mDIASPAGO is at least 7, a further seven days are subtracted; otherwise the
                ' monthly carry-over is reset to 0.
                If mDIASPAGO >= 7 Then
                    mDAUS = mDAUS - 7
                Else
                    mDAUS = 0
                End If

                ' Absence days in this period that are not incapacity, DIASM or DIAST. For
                ' example, DAUS 3 and DINCAP 2 give 1. This value is later subtracted only from
                ' the IVS and CVS day counts.
                mDINCAP = .Item("DAUS").Total
                mDINCAP = mDINCAP - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                mDAUSTOT = mDAUS + mDINCAP
                mDAUSTOT = IIf(mDAUSTOT < 0, 0, mDAUSTOT)
                ' Base day count for the period: current days plus pending days, SEPD and vacation
                ' days.
                mDIASTOT = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total + .Item("DVAC").Total
                '19 mayo
                mDIAI = 0
                ' Adds one extra paid day only when all five conditions hold: the month has 31
                ' days, the period category starts with "Q", the period closes the month, the
                ' trimmed worker type starts with "C", and the PagoConfianza parameter is on.
                If mDIASMES = 31 And
               Mid(mPERIODO.Categoria, 1, 1) = "Q" And
               mPERIODO.IsMesFin And
               Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
               gPARAMS02.PagoConfianza Then
                    mDIAI = 1
                End If

                With mCONCEPTOS.Item("52")
                    ' mDPAG, mDPAGIV and mDPAGCV use the same value: base days minus incapacity,
                    ' DIASM and DIAST, plus mDIAI. With 15 base days, DINCAP 2 and mDIAI 1, this
                    ' gives 14.
                    mDPAG = mDIASTOT - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + mDIAI
                    mDPAGIV = mDIASTOT - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + mDIAI
                    mDPAGCV = mDIASTOT - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + mDIAI
                    ' The IVS/CVS counts also subtract mDINCAP. Continuing the example with
                    ' mDINCAP 1: 15 - 1 - 2 + 1 = 13.
                    mDPAGIVS = mDIASTOT - mDINCAP - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + mDIAI
                    mDPAGCVS = mDIASTOT - mDINCAP - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total) + mDIAI
                    ' Negative day counts are clamped to 0, so an absence-heavy period yields a
                    ' zero contribution rather than a credit.
                    mDPAG = IIf(mDPAG < 0, 0, mDPAG)
                    mDPAGIV = IIf(mDPAGIV < 0, 0, mDPAGIV)
                    mDPAGCV = IIf(mDPAGCV < 0, 0, mDPAGCV)
                    mDPAGIVS = IIf(mDPAGIVS < 0, 0, mDPAGIVS)
                    mDPAGCVS = IIf(mDPAGCVS < 0, 0, mDPAGCVS)
                    '26 Julio
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                            mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Workers earning below 1.0452 times the minimum wage get 52 = 0. 52A
                        ' keeps its prior value in that case.
                        If mTRABAJADOR.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                            mCONCEPTOS.Item("52").Total = 0
                        Else
                            'calculos nuevos
                            Dim mPRIMA As Double = ((mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total) + mCONCEPTOS.Item("30").Total) / 365

                            Dim mIVA As Double = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / mDIASTOT

                            Dim mSDI As Double = mTRABAJADOR.SueldoIntegrado

                            Dim mDtSQL As DataRow()
                            Dim mDtrCAT As DataRow
                            ' Uses the newest rate row dated on or before the period's final date.
                            ' If there is none, every rate stays 0 and the calculated
                            ' contribution comes out 0.
                            mDtSQL = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaFinal.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                            If mDtSQL.Length > 0 Then
                                mDtrCAT = mDtSQL(0)
                                ' Each rate is a percentage that becomes 0 when its column is
                                ' DBNull. ivst and cvst are stored in Integer variables and act as
                                ' multiples of mUMA for the salary caps below.
                                mCIMSS = IIf(IsDBNull(mDtrCAT("cpt")) = False, mDtrCAT("cpt"), 0) 'Cuota Anual Patronal
                                mPDTIMSS = IIf(IsDBNull(mDtrCAT("pdt")) = False, mDtrCAT("pdt"), 0)
                                mCRPT = IIf(IsDBNull(mDtrCAT("crpt")) = False, mDtrCAT("crpt"), 0)
                                mIVT = IIf(IsDBNull(mDtrCAT("ivt")) = False, mDtrCAT("ivt"), 0)
                                mCVT = IIf(IsDBNull(mDtrCAT("cvt")) = False, mDtrCAT("cvt"), 0)
                                mCVST = IIf(IsDBNull(mDtrCAT("cvst")) = False, mDtrCAT("cvst"), 0)
                                mIVST = IIf(IsDBNull(mDtrCAT("ivst")) = False, mDtrCAT("ivst"), 0)

                            End If
                            Dim mDNOM As Integer = mCONCEPTOS.Item("DNOM").Total
                            Dim mANUM As Integer = mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total

                            'corregido mes enero 2014
                            If mPERIODO.Categoria = "QUINCENAL" And mANUM >= 15 Then
                                mDNOM = mDNOM - mDIAI
                            End If

                            Dim mAUS As Integer = mCONCEPTOS.Item("DAUS").Total - mANUM

                            mDNOM = IIf(mDNOM <= 0, 0, mDNOM) 'Dias Normales Trabajados
                            mANUM = IIf(mANUM <= 0, 0, mANUM) 'Dias Incapacidad, Ausentismo y Susp Temporal
                            mAUS = IIf(mAUS <= 0, 0, mAUS)

                            'confianza el 30 febrero 2013 corregido
                            If mDNOM < mANUM + mAUS Then
                                mANUM = 0
                            End If
                            'confianza 29 enero 2013
                            Dim mIMSS As Double
                            Dim mGTIV As Double
                            Dim mGTCV As Double
                            Dim mGTIVS As Double
                            Dim mGTCVS As Double

                            ' Only the part of the integrated salary above three mUMA pays the cpt
                            ' rate. For example, SDI 500, mUMA 100, cpt 1.1 and 14 days give (500
                            ' - 300) * 0.011 * 14 = 30.8. A salary below the threshold gives 0
                            ' because of the clamp.
                            mIMSS = ((mSDI - (mUMA * 3)) * (mCIMSS / 100)) * mDPAG
                            If mIMSS < 0 Then mIMSS = 0
                            ' The pdt and crpt components apply their rates to the full integrated
                            ' salary, with no cap, over their paid-day counts.
                            mGTIV = mSDI * (mPDTIMSS / 100) * mDPAGIV
                            mGTCV = mSDI * (mCRPT / 100) * mDPAGCV

                            ' The IVS base is the integrated salary capped at ivst times mUMA.
                            ' With ivst 25 and mUMA 100, the cap is 2500, so a salary of 500 is
                            ' used as is, while 3000 would be charged as 2500.
                            If mTRABAJADOR.SueldoIntegrado >= mIVST * mUMA Then
                                mGTIVS = mUMA * mIVST * (mIVT / 100) * mDPAGIVS
                            Else
                                mGTIVS = mTRABAJADOR.SueldoIntegrado * (mIVT / 100) * mDPAGIVS
                            End If
                            ' The same capping rule applies for CVS, using cvst and the cvt rate
                            ' over mDPAGCVS days.
                            If mTRABAJADOR.SueldoIntegrado >= mCVST * mUMA Then
                                mGTCVS = mUMA * mCVST * (mCVT / 100) * mDPAGCVS
                            Else
                                mGTCVS = mTRABAJADOR.SueldoIntegrado * (mCVT / 100) * mDPAGCVS
                            End If

                            If mIMSS < 0 Then mIMSS = 0

                            ' 52 is the sum of all five components. 52A receives only the two
                            ' capped components, and d_52A_IMSS_CESENTIA_VEJEZ_ overwrites it
                            ' afterwards if 52A is captured.
                            mCONCEPTOS.Item("52").Total = mIMSS + mGTIV + mGTCV + mGTIVS + mGTCVS
                            mCONCEPTOS.Item("52A").Total = mGTIVS + mGTCVS
                            '10 Julio 2013
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message label reads d_52_IMSS_, which differs from the function's name.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only pattern, applied to 52A. When 52A is not captured, whatever d_52 left in
    ''' its Total is kept.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same captured-only pattern, applied to concept 52D.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Keeps 53 and 45 equal in both directions: a captured 53 also overwrites 45, and an
    ''' uncaptured 53 copies 45. Exento and Gravado are not touched.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' <summary>
    ''' Same captured-only pattern, applied to concept 53A.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies Cap1 into 53B only when captured. Unlike the 51-series functions, it leaves Exento
    ''' and Gravado as they are.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies Cap1 into 53C only when captured; it does not reset Exento or Gravado.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies Cap1 into 53D only when captured; it does not reset Exento or Gravado.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Keeps 54 and 54A equal. When 54 is captured with Cap1 equal to 0, neither total is changed.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        'actualizado el 12 de febrero de 2013
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' When not captured, both totals mirror concept 42, so 42 must be calculated
                    ' before this runs.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    'actualizado el 6 de junio del 2014
                    'Se agrego para que el concepto 42 ya no calculara esto para (AGUINALDO)
                    If mPERIODO.TipoNomina = 6 Then
                        ' For TipoNomina 6, both totals are forced back to 0 after the copy, so
                        ' 42's value never reaches 54 or 54A for that payroll type.
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into 54D only when captured; it does not reset Exento or Gravado.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured 55 uses Cap1. Otherwise the pension is computed from the current totals of PERC,
    ''' 51, 51A, 52 and NOGR, so those concepts must already be calculated for this period.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' Runs only on the calculated path, right before the shared pension
                            ' calculation.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside the innermost With block, .TipoNomina and .Clave resolve to
                            ' mPERIODO; the worker's fields are named explicitly. The six zeros
                            ' fill parameter positions that this formula does not supply.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(
                                mTRABAJADOR.ClaveCompania,
                                mTRABAJADOR.Clave,
                                .TipoNomina,
                                .Clave,
                                mCONCEPTOS.Item("PERC").Total,
                                mCONCEPTOS.Item("51").Total,
                                mCONCEPTOS.Item("51A").Total,
                                mCONCEPTOS.Item("52").Total,
                                0, 0, 0, 0, 0, 0,
                                mCONCEPTOS.Item("NOGR").Total)


                        End If

                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

End Class
