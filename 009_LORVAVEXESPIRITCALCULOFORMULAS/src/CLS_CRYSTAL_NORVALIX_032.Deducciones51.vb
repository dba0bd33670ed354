' Computes the deduction concepts of the 51 family for one worker's payroll run. The results are
' written into the Total field of the shared concepts collection, and sometimes into Saldo, Exento
' or Gravado as well, so nothing useful is returned. Most methods let a captured amount replace
' the computed one, trying Cap1, then Cap2, then Cap3. Some methods read or overwrite what others
' write, so call order matters: 51F reads 51J, three methods write 51C, and d_51x_REGLAMENTO_86_
' zeroes 51, 51A, IMP1 and CRED in some periods. Each method catches its own errors and shows them
' in a message box, so a failure leaves the collection partly updated and the run goes on.
Imports System.Windows.Forms
Imports CsalariosNet
Imports CLASES_NOMINA_SERVICE
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

#Region "Funciones"

    ''' <summary>
    ''' Projects the taxable PGR1 amount to a fixed day count, applies the bracket tables, scales
    ''' the results back to the payroll's days and splits the net into 51 (to withhold) or 51A (zero
    ''' or negative). For example, with DNOM+DPEND = 15 and PGR1 = 3000, the projected base is 3000
    ''' / 15 * 30.4166 = 6083.32. A bracket with limit 5000, fixed quota 300 and 10 percent then
    ''' gives (6083.32 - 5000) * 0.10 + 300 = 408.33, and IMP1 = 408.33 / 30.4166 * 15 ≈ 201.37.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_ _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREF As CLS_TRABAJADORc
        Dim mDIAS_NOMINA As Double
        Dim mDIAS_PROYECTA As Double

        Dim mG_L_B_E As Double
        '---
        Dim mLIMITE_INferior As Double
        Dim mCUOTA_FIJA As Double
        Dim mPORCENTAJE As Double
        Dim mPORCENTAJE_SUBS As Double
        '---
        Dim mEMPLEO_EXCENDENTE As Double
        Dim mG_L_B As Double
        Dim mISPT_BRUTO As Double
        Dim mISPT As Double
        Dim mSALDO As Double
        Dim mTOTAL As Double
        Dim mISPT_SUBSIDIO As Double
        Dim mCREDITO As Double
        '---
        Dim mPERIODO_NOMINA_INI As Date
        Dim mPERIODO_NOMINA_FIN As Date
        Dim mFECHA_IMSS As Date
        Dim mFECHA_INFO_ADICIONAL As Date

        Try
            mREF = mTRABAJADOR
            Dim CP = mCONCEPTOS
            With CP
                mDIAS_PROYECTA = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta 'H

                ' Every projection and scale-back below uses this fixed day count.
                mDIAS_PROYECTA = 30.4166

                ' The payroll's day count is the sum of the DNOM and DPEND totals; it is the
                ' divisor for projecting and the multiplier for scaling back.
                mG_L_B_E = .Item("DNOM").Total + .Item("DPEND").Total
                mISPT = .Item("PGR1").Total / mG_L_B_E * mDIAS_PROYECTA
                ' A captured PGR1 amount is written back into PGR1.Total, so it stays in the
                ' collection for later readers. It is then projected again. Unlike IMP1, no
                ' Capturado flag is checked here.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mISPT = (.Item("PGR1").Total / mG_L_B_E) * mDIAS_PROYECTA
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    mISPT = (.Item("PGR1").Total / mG_L_B_E) * mDIAS_PROYECTA
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    mISPT = (.Item("PGR1").Total / mG_L_B_E) * mDIAS_PROYECTA
                End If

                ' All three table lookups are keyed by the same projected base, so tax, subsidy
                ' and credit come from matching brackets.
                Dim mTDI_ISPT = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mISPT)
                Dim mTDI_SUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mISPT)
                Dim mTDI_CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mISPT)

                mLIMITE_INferior = mTDI_ISPT.LimiteInferior
                mCUOTA_FIJA = mTDI_ISPT.CuotaFija
                mPORCENTAJE = mTDI_ISPT.Excedente / 100
                ' Marginal tax: the excess over the bracket's lower limit times its rate, plus the
                ' bracket's fixed quota.
                mISPT_BRUTO = ((mISPT - mLIMITE_INferior) * mPORCENTAJE) + mCUOTA_FIJA
                ' The projected tax is turned back into the payroll's share: it is divided by the
                ' projection days and multiplied by DNOM+DPEND.
                .Item("IMP1").Total = mISPT_BRUTO / mDIAS_PROYECTA * mG_L_B_E
                ' A captured IMP1 replaces the computed tax only when the concept is flagged as
                ' captured.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                ' The limit and the quota are overwritten with the subsidy row's values.
                ' mPORCENTAJE still holds the tax row's rate, so the subsidy excess below is
                ' scaled by both rates.
                mLIMITE_INferior = mTDI_SUBS.LimiteInferior
                mCUOTA_FIJA = mTDI_SUBS.CuotaFija
                mPORCENTAJE_SUBS = mTDI_SUBS.Excedente / 100
                ' The full subsidy amount is multiplied by FactorSubcidio to give SUBS. SUBN
                ' receives the remainder, which is the full amount times (1 - FactorSubcidio). For
                ' example, with a factor of 0.8 and a full amount of 100, SUBS is scaled from 80
                ' and SUBN from 20.
                mISPT_SUBSIDIO = ((((mISPT - mLIMITE_INferior) * mPORCENTAJE * mPORCENTAJE_SUBS) + mCUOTA_FIJA) * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio)
                'periodo anterior 
                .Item("SUBS").Total = mISPT_SUBSIDIO / mDIAS_PROYECTA * mG_L_B_E

                'periodo normal 
                .Item("SUBN").Total = (((mISPT - mLIMITE_INferior) * mPORCENTAJE * mPORCENTAJE_SUBS) + mCUOTA_FIJA - mISPT_SUBSIDIO) / mDIAS_PROYECTA * mG_L_B_E

                ' The credit is only the fixed quota of the table 115 row, scaled to the payroll's
                ' days. Captured amounts below replace it without a Capturado check.
                mCREDITO = mTDI_CRED.CuotaFija
                .Item("CRED").Total = mCREDITO / mDIAS_PROYECTA * mG_L_B_E
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If


                ' The net uses the IMP1, SUBS and CRED totals after any captured overrides; SUBN
                ' does not take part. For example, IMP1 201.37, SUBS 50 and CRED 180 give -28.63,
                ' so 51 = 0 and 51A = -28.63. A net of exactly zero goes to the 51A branch as 0.
                mSALDO = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If mSALDO > 0 Then
                    .Item("51").Total = mSALDO
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = mSALDO
                End If

                ' A captured 51 needs the Capturado flag, but a captured 51A below does not.
                ' Neither override recomputes the other concept, so both may end up nonzero.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If


                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With

        Catch ex As Exception
            ' The worker's Clave is included so the failing employee can be identified in the
            ' message.
            MessageBox.Show("d_51_ISPT_SA_ (" & mREF.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the extra tax on payments treated under rule 86 (concepts 30, 08A, 21 and 29) by
    ''' the average-rate method. The 30-day salary is taxed alone and then with each payment's
    ''' monthly share added. The tax difference divided by that share gives a rate, which is applied
    ''' to the whole taxable payment. The per-concept amounts are summed into 51B. If the period is
    ''' special but not special2, the ordinary ISPT concepts are cleared.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_ _
         (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mDIAS_NOMINA As Integer
        Dim mSALARIOS_DIA As Double
        Dim mCONCEPTOS_A As CLS_COLLECTION_CONCEPTOS
        Dim mTASA_DE_ISR As Double
        ' mCALCULO_ISPT_MES keeps the tax on the salary alone and is the baseline for every
        ' difference. mCALCULO_XXX is reused for 08A, 21 and 29, and each call overwrites its ISPT
        ' before that value is read.
        Dim mCALCULO_ISPT_MES As New CLS_IMPUESTOS
        Dim mCALCULO_TOP_OPER As New CLS_IMPUESTOS
        Dim mCALCULO_XXX As New CLS_IMPUESTOS
        Dim mBASE_A_CALCULAR As Double
        Dim mDIFERENCIA_ISR As Double
        Dim mFACTOR_ISR As Double
        Try
            mCONCEPTOS_A = mCONCEPTOS
            Dim mTASA_30 As Double  'G
            Dim mTASA_08A As Double  'G
            Dim mTASA_29 As Double  'G
            Dim mTASA_21 As Double  'G

            mTASA_29 = 0
            mTASA_30 = 0
            mTASA_21 = 0
            ' This rule always uses a 30-day month; d_51xx_REGLAMENTO_79_ uses the real length of
            ' the month instead.
            mDIAS_NOMINA = 30

            mSALARIOS_DIA = mTRABAJADOR.SueldoDiario * mDIAS_NOMINA   'Y
            mCALCULO_ISPT_MES.CalculoReglamento113SinSubsEmp_(mSALARIOS_DIA)

            With mCONCEPTOS_A
                If .Item("30").Reglamento = 86 Then
                    If (.Item("51B").Capturado) Then
                        mTASA_30 = .Item("51B").Cap1    '  tasa
                    Else
                        'Aguinaldo
                        Dim mGRAVADO_30 As Double                               'I
                        Dim mGRAVADO_PROMEDIO_30 As Double                      'J
                        Dim mMAS_SALARIOS_DIA_30 As Double                      'K  
                        ' For example, with a daily salary of 300 the monthly base is 9000. A
                        ' total of 7300 less 1300 exempt gives 6000 taxable, and 6000 / 365 * 30 =
                        ' 493.15. If the tax is 900 on 9000 and 980 on 9493.15, the factor is 80 /
                        ' 493.15 ≈ 0.1622, and the amount is 6000 * 0.1622 ≈ 973.3.
                        mGRAVADO_30 = .Item("30").Total - .Item("EX30").Total   'I
                        mGRAVADO_PROMEDIO_30 = mGRAVADO_30 / 365 * mDIAS_NOMINA 'J
                        mMAS_SALARIOS_DIA_30 = mSALARIOS_DIA + mGRAVADO_PROMEDIO_30    'K

                        mCALCULO_TOP_OPER.CalculoReglamento113SinSubsEmp_(mMAS_SALARIOS_DIA_30)

                        mDIFERENCIA_ISR = (mCALCULO_TOP_OPER.ISPT - mCALCULO_ISPT_MES.ISPT)      'N
                        ' With no taxable amount the factor would divide by zero, so the amount is
                        ' set to 0 instead.
                        If mGRAVADO_PROMEDIO_30 <> 0 Then
                            mFACTOR_ISR = mDIFERENCIA_ISR / mGRAVADO_PROMEDIO_30  'M
                            mTASA_30 = mGRAVADO_30 * mFACTOR_ISR
                        Else
                            mTASA_30 = 0
                        End If

                        ' A captured, nonzero 890Z or 590Z Cap1 cancels the aguinaldo tax. Both
                        ' items are read because Or does not short-circuit.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And ((.Item("890Z").Cap1 <> 0) Or (.Item("590Z").Cap1 <> 0)) Then
                            mTASA_30 = 0
                        End If
                    End If

                Else
                    mTASA_30 = 0
                End If

                If .Item("08A").Reglamento = 86 Then
                    'PTU
                    Dim mGRAVADO_08A As Double                                 'I
                    Dim mGRAVADO_PROMEDIO_08A As Double                        'J
                    Dim mMAS_SALARIOS_DIA_08A As Double                        'K  
                    ' Unlike 30 and 21, PTU is taken at its full total, with no exempt part
                    ' subtracted.
                    mGRAVADO_08A = .Item("08A").Total                           'I
                    mGRAVADO_PROMEDIO_08A = mGRAVADO_08A / 365 * mDIAS_NOMINA   'J
                    mMAS_SALARIOS_DIA_08A = mSALARIOS_DIA + mGRAVADO_PROMEDIO_08A   'K  

                    mCALCULO_XXX.CalculoReglamento113SinSubsEmp_(mMAS_SALARIOS_DIA_08A)

                    mDIFERENCIA_ISR = (mCALCULO_XXX.ISPT - mCALCULO_ISPT_MES.ISPT)      'N
                    If mGRAVADO_PROMEDIO_08A <> 0 Then
                        mFACTOR_ISR = mDIFERENCIA_ISR / mGRAVADO_PROMEDIO_08A  'M
                        mTASA_08A = mGRAVADO_08A * mFACTOR_ISR
                    Else
                        mTASA_08A = 0
                    End If
                Else
                    mTASA_08A = 0
                End If

                If .Item("21").Reglamento = 86 Then
                    'PREMIO PUNTUALIDAD
                    Dim mGRAVADO_21 As Double                                           'I
                    Dim mGRAVADO_PROMEDIO_21 As Double                                  'J
                    Dim mMAS_SALARIOS_DIA_21 As Double                                  'K  
                    ' The exempt part in EX21 is removed first, as for concept 30.
                    mGRAVADO_21 = .Item("21").Total - .Item("EX21").Total               'I
                    mGRAVADO_PROMEDIO_21 = mGRAVADO_21 / 365 * mDIAS_NOMINA             'J
                    mMAS_SALARIOS_DIA_21 = mSALARIOS_DIA + mGRAVADO_PROMEDIO_21         'K  

                    mCALCULO_XXX.CalculoReglamento113SinSubsEmp_(mMAS_SALARIOS_DIA_21)

                    mDIFERENCIA_ISR = (mCALCULO_XXX.ISPT - mCALCULO_ISPT_MES.ISPT)      'N
                    If mGRAVADO_PROMEDIO_21 <> 0 Then
                        mFACTOR_ISR = mDIFERENCIA_ISR / mGRAVADO_PROMEDIO_21  'M
                        mTASA_21 = mGRAVADO_21 * mFACTOR_ISR
                    Else
                        mTASA_21 = 0
                    End If
                Else
                    mTASA_21 = 0
                End If

                If .Item("29").Reglamento = 86 Then
                    'HORAS EXTRAS
                    Dim mGRAVADO_29 As Double                                   'I
                    Dim mGRAVADO_PROMEDIO_29 As Double                          'J
                    Dim mMAS_SALARIOS_DIA_29 As Double                          'K  
                    ' Overtime, like PTU, uses its full total with nothing exempt subtracted.
                    mGRAVADO_29 = .Item("29").Total                             'I
                    mGRAVADO_PROMEDIO_29 = mGRAVADO_29 / 365 * mDIAS_NOMINA     'J
                    mMAS_SALARIOS_DIA_29 = mSALARIOS_DIA + mGRAVADO_PROMEDIO_29    'K  

                    mCALCULO_XXX.CalculoReglamento113SinSubsEmp_(mMAS_SALARIOS_DIA_29)

                    mDIFERENCIA_ISR = (mCALCULO_XXX.ISPT - mCALCULO_ISPT_MES.ISPT)      'N
                    If mGRAVADO_PROMEDIO_29 <> 0 Then
                        mFACTOR_ISR = mDIFERENCIA_ISR / mGRAVADO_PROMEDIO_29  'M
                        mTASA_29 = mGRAVADO_29 * mFACTOR_ISR
                    Else
                        mTASA_29 = 0
                    End If
                Else
                    mTASA_29 = 0
                End If

                ' The sum is clamped at zero because a negative tax difference on one concept can
                ' pull the total below zero.
                If (.Item("51B").Capturado) Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = mTASA_30 + mTASA_21 + mTASA_29 + mTASA_08A
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

                ' In special periods that are not also special2, only the 51B tax remains.
                ' Ordinary tax, credit and the 51/51A split are cleared, whatever d_51_ISPT_SA_
                ' wrote before.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_NORVALIX_032.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C to the PGR3 total times the worker's average tax rate. The rate is the tax on a
    ''' full month's salary divided by that salary, where the month length is the real length of the
    ''' period's starting month. For example, in a 31-day month with a daily salary of 200, the base
    ''' is 6200. If the tax on it is 500, the rate is about 0.0806, and a PGR3 of 1000 gives about
    ''' 80.65.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_ _
         (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mDIAS_NOMINA As Integer
        Dim mSALARIOS_DIA As Double
        Dim mPGR3 As Double = 0
        Dim mIMP1 As Double
        Dim mTASA_DE_ISR As Double
        Dim mCALCULO_ISPT_MES As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS.Item("51C")
                ' A captured 51C takes Cap1, Cap2 or Cap3, in that order, or 0 when all three are
                ' zero; no computation is done then.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.00
                    End If
                Else


                    mDIAS_NOMINA = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    mSALARIOS_DIA = mTRABAJADOR.SueldoDiario * mDIAS_NOMINA   'Y
                    mCALCULO_ISPT_MES.CalculoReglamento113SinSubsEmp_(mSALARIOS_DIA)
                    mPGR3 = mCALCULO_ISPT_MES.ISPT / mSALARIOS_DIA

                    mIMP1 = mCONCEPTOS.Item("PGR3").Total * mPGR3
                    ' A negative result is moved to concept 800 as a positive amount, overwriting
                    ' its total, and 51C is left at 0.
                    If mIMP1 < 0 Then
                        mCONCEPTOS.Item("800").Total = mIMP1 * -1
                        .Total = 0
                    Else
                        .Total = mIMP1
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Moves a captured 51D Cap1 into 890Z when it is negative, as its absolute value, or into 590Z
    ''' when it is positive. Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '---
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If

                    ' 51D is reset completely, including the Capturado flag, so the captured
                    ' amount lives on only in 890Z or 590Z. A second call in the same run finds
                    ' nothing to move, and d_51D_ISR_AJUSTE_ANUAL_ then sees it as not captured.
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only a captured override to 51B, with no Capturado check. When all three caps are
    ''' zero, the existing total is kept as is.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_ _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTOS_A As CLS_COLLECTION_CONCEPTOS
        '---
        Try
            mCONCEPTOS_A = mCONCEPTOS
            With mCONCEPTOS_A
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
    ''' For a captured 51C, Total becomes Cap1 or 0. Otherwise each balance entry keyed 51C adds its
    ''' installment to Total and lowers the outstanding balance, so Total grows from whatever it
    ''' held on entry.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_ _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim I As CLS_SALDOS
        Dim mCREDITO As Double

        Try
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                For Each I In mSALDOS
                    If I.ClaveConcepto = "51C" Then
                        ' mCREDITO is what would remain after this installment. For example, Saldo
                        ' 500 and Descuento 200 add 200 and leave 300. Saldo 150 and Descuento 200
                        ' add only 150 and leave 0. With several matching entries, the totals add
                        ' up but Saldo keeps only the last remainder.
                        mCREDITO = I.Saldo - I.Descuento

                        mCONCEPTOS.Item("51C").Total += IIf(mCREDITO > 0, I.Descuento, I.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(mCREDITO > 0, mCREDITO, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only a captured override to 51E, trying Cap1, Cap2 and Cap3 without checking
    ''' Capturado. With no nonzero cap, the total is unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CP = mCONCEPTOS
        Try
            With CP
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
    '^^^^ Reimplante de conceptos sobres Anuales
    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Like the 51C, 51D, 51E, 51H and 51I methods below, this uses only Cap1 as the captured
        ' amount. It always clears Exento and Gravado, so the concept never adds to the exempt or
        ' taxable bases.
        Dim CP = mCONCEPTOS
        Try
            With CP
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
    ''' Also writes 51C, as d_51C_AJUSTE_CREDITO_ and d_51xx_REGLAMENTO_79_ do, so whichever of them
    ''' runs last decides the value.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CP = mCONCEPTOS
        Try
            With CP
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
    ''' If d_51D_AjusteAnualIspt ran earlier in the run, 51D is no longer captured and this keeps
    ''' its zeroed total.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CP = mCONCEPTOS
        Try
            With CP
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
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CP = mCONCEPTOS
        Try
            With CP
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
    ''' 51G is always recomputed as 10 percent of the 01A total, and no captured amount is honored.
    ''' For example, 01A = 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CP = mCONCEPTOS
        Dim mBASE_01A As Double
        Try
            With CP
                mBASE_01A = (.Item("01A").Total * 0.1)
                .Item("51G").Total = mBASE_01A
            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CP = mCONCEPTOS
        Try
            With CP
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
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CP = mCONCEPTOS
        Try
            With CP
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
    ''' Without a capture, 51J is stored negative: for example, 01A = 10000 gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CP = mCONCEPTOS
        Try
            With CP
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = ((.Item("01A").Total * 0.16) * -1)
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Reads 51J, so it must run after d_51J_IVA_CAUSADO_HONORARIOS_ to see this period's figure.
    ''' Two thirds of 51J, negated, turns the negative 51J into a positive amount: -1600 gives
    ''' 1066.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CP = mCONCEPTOS
        Try
            With CP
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
#End Region

End Class
