' Calculates payroll deductions for income tax (concept keys 51, 51A, 51B, 51C, 51D, 51E together
' with IMP1, CRED, SUBS, SUBN) and for the social security contribution (key 52) on a partial
' class that implements I_FORMULARIO. Every function works only by side effect: it reads totals
' from the concept collection and the month-accumulated collection, then writes new totals back
' into the same keyed collection. Most results follow one pattern: the computed total is replaced
' by the first nonzero of Cap1, Cap2 and Cap3 when those are filled. Input totals such as PGR1,
' PGR3 and the day-count concepts must already be set before these formulas run. Any exception is
' caught and shown in a message box, and the totals stay as they were when the error happened.
Imports System.Windows.Forms

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

#Region "PERCEPCIONES_DEDUCCIONES"

    ''' <summary>
    ''' Projects the month's taxable income by adding a daily-salary estimate for the periods still
    ''' to come, then computes the tax and the table-115 fixed amount on that projection. It
    ''' subtracts what applies to the income already earned, or at month end what was accumulated in
    ''' IMP1 and CRED. The net is stored in 51 when positive or in 51A when negative, and manual
    ''' captures can replace it afterwards.
    ''' </summary>
    Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mLimite As Double
        Dim mCuotaFija As Double
        Dim mExcedente As Double
        Dim mISPT As Double
        Dim mISPT_Pagado As Double
        Dim mISPTANUAL As Double
        Dim mSubsAnual As Double
        Dim mAcumulado As Double
        '
        Dim mCuota_II As Double
        Dim mCuota_100_IIIa As Double
        Dim mCuota_100_IIIb As Double
        '
        Dim mISPT_ANT As Double
        Dim mINFONAVIT_ANT As Double
        Dim mISPT_ANTM As Double
        Dim mINFONAVIT_ANTM As Double
        'CALCULO MENSUAL 
        'Calculo 4
        Dim mPerNomx As Integer
        Dim mDiasDescansandoTotales As Integer
        Dim mDiasDescansoMes As Integer
        Dim mDiasPer As Integer
        Dim mAcumDiasDescanso As Integer
        Dim mDiasDescanso As Integer
        '
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Counts the payroll periods left in the month, including the current one.
                        ' For example, with SecuenciasMes 4 and SecuenciaActual 2 the result is (4
                        ' - 2) + 1 = 3.
                        mPerNomx = (.SecuenciasMes - .SecuenciaActual) + 1
                        '    
                        mDiasDescansandoTotales = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAC").Total
                        mDiasDescansoMes = mDiasDescansandoTotales + mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual
                        mAcumDiasDescanso = mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                        ' Guarantees at least one period when the current sequence is beyond
                        ' SecuenciasMes, so the projection below never multiplies by a negative or
                        ' zero count.
                        If mPerNomx <= 0 Then mPerNomx = 1
                        ' A SEMANAL category gives 7 days per period and any other category gives
                        ' 15. The projected days are periods left times days per period, except at
                        ' month end, where nothing is projected. For example, 2 periods left on a
                        ' biweekly payroll give 30 projected days.
                        mDiasPer = IIf(.Categoria = "SEMANAL", 7 * 1, 15)
                        mDiasDescanso = IIf(.IsMesFin = True, 0, mPerNomx * mDiasPer)
                        ' mDiasPer is reused as the month's total days, for example 4 weekly
                        ' periods give 28 and 2 biweekly periods give 30. It is the divisor for
                        ' every proration below.
                        mDiasPer = .SecuenciasMes * mDiasPer

                        ' Obtengo Percepcion Gravada 1 ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        mISPT = mCONCEPTOS("PGR1").Total + mANUALES("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * mDiasDescanso)
                        ' Same base without the projection. It is taxed separately so the current
                        ' period only receives the difference.
                        mISPT_ANT = mCONCEPTOS("PGR1").Total + mANUALES("PGR1").AcumuladoMensual
                        '
                        Dim aplicaISR As Boolean = False
                        If mCONCEPTOS("PGR1").Total > 0 Then
                            'Calcula el ISPT y Subsidio al empleo del Mes
                            Dim mTABLA As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mISPT)
                            Dim mTABLA_II As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mISPT)
                            Dim mTABLA_IIIa As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mISPT)
                            mLimite = mTABLA.LimiteInferior
                            mCuotaFija = mTABLA.CuotaFija
                            mExcedente = mTABLA.Excedente / 100
                            ' Bracket formula: (base minus lower limit) times the rate percent,
                            ' plus the fixed fee. For example, base 10000, limit 8000, rate 20 and
                            ' fee 1000 give 2000 × 0.20 + 1000 = 1400.
                            mISPT = ((mISPT - mLimite) * mExcedente) + mCuotaFija
                            mCuota_100_IIIa = mTABLA_IIIa.CuotaFija
                            Dim mCuota100_ACUMULADA As Double = mISPT - mCuota_100_IIIa
                            Dim mISPTACUMADO As Double = mANUALES("IMP1").AcumuladoMensual
                            Dim mCUOTERACUMULADA As Double = mANUALES("CRED").AcumuladoMensual
                            If mCuota100_ACUMULADA > 0 Then
                                aplicaISR = True
                            End If

                            'ISPT_Pagado
                            If mPERIODO.IsMesFin = False Then
                                'Calcula el ISPT y Subsidio al empleo del Mes Anterior
                                Dim mTABLA_Ant As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mISPT_ANT)
                                Dim mTABLA_II_Ant As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mISPT_ANT)
                                Dim mTABLA_IIIa_Ant As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mISPT_ANT)
                                mLimite = mTABLA_Ant.LimiteInferior
                                mCuotaFija = mTABLA_Ant.CuotaFija
                                mExcedente = mTABLA_Ant.Excedente / 100
                                mISPT_Pagado = ((mISPT_ANT - mLimite) * mExcedente) + mCuotaFija
                                mCuota_100_IIIb = mTABLA_IIIa_Ant.CuotaFija

                                'Calculo Ispt y Subsidio por empleo del Mes
                                mISPTANUAL = mISPT - mISPT_Pagado
                                mSubsAnual = mCuota_100_IIIa - mCuota_100_IIIb
                            Else
                                ' At month end no days are projected, so mISPT is the month's real
                                ' tax. The period receives that tax minus the IMP1 accumulated
                                ' this month, and the table-115 amount minus the CRED accumulated
                                ' this month.
                                mISPTANUAL = mISPT - mANUALES("IMP1").AcumuladoMensual
                                mSubsAnual = mCuota_100_IIIa - mANUALES("CRED").AcumuladoMensual
                            End If


                            'Asigna Isr y Subsidio
                            mCONCEPTOS("IMP1").Total = mISPTANUAL
                            mCONCEPTOS("CRED").Total = mSubsAnual
                            mCONCEPTOS("SUBS").Total = 0

                            ' A captured IMP1 takes the first nonzero of Cap1, Cap2 and Cap3. If
                            ' all three are zero the computed tax stays. Every jump lands on the
                            ' CRED override.
                            If mCONCEPTOS("IMP1").Capturado Then
                                If mCONCEPTOS("IMP1").Cap1 <> 0 Then mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1 : GoTo OTROS_Cr
                                If mCONCEPTOS("IMP1").Cap2 <> 0 Then mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2 : GoTo OTROS_Cr
                                If mCONCEPTOS("IMP1").Cap3 <> 0 Then mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3 : GoTo OTROS_Cr
                            End If
OTROS_Cr:
                            ' CRED is overridden by any nonzero capture, whether or not the
                            ' concept is flagged as captured.
                            If mCONCEPTOS("CRED").Cap1 <> 0 Then mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1 : GoTo FIN_CRED
                            If mCONCEPTOS("CRED").Cap2 <> 0 Then mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2 : GoTo FIN_CRED
                            If mCONCEPTOS("CRED").Cap3 <> 0 Then mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3 : GoTo FIN_CRED
FIN_CRED:

                        Else
                            ' Without gravable income this period, all three concepts are cleared,
                            ' so later steps work from zero.
                            mCONCEPTOS("IMP1").Total = 0
                            mCONCEPTOS("CRED").Total = 0
                            mCONCEPTOS("SUBS").Total = 0
                        End If
                        'AJUSTE ISPT opcion 6
                        If mAcumDiasDescanso = 0 Then
                            ' When no rest days were accumulated earlier in the month, IMP1 and
                            ' CRED are scaled by the current rest days over the month's days. For
                            ' example, 600 / 28 × 7 = 150, and with no rest days at all both
                            ' become 0.
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / mDiasPer * mDiasDescansandoTotales
                            mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / mDiasPer * mDiasDescansandoTotales
                        End If
                        '
                        '
                        mAcumulado = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                        ' The net of IMP1 minus CRED goes to 51 when positive and to 51A when
                        ' negative. A net of exactly zero leaves both untouched.
                        If mAcumulado > 0 Then
                            If mPERIODO.IsMesFin = True Then
                                If mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                                    ' At month end on payroll types other than 6, a positive net
                                    ' is reduced by the 51A accumulated this month, unless both 51
                                    ' and 51A already have month accumulations.
                                    If mANUALES("51").AcumuladoMensual <> 0 And mANUALES("51A").AcumuladoMensual <> 0 Then
                                        mAcumulado = mAcumulado
                                    Else
                                        mAcumulado = mAcumulado - mANUALES("51A").AcumuladoMensual
                                    End If

                                Else
                                    mAcumulado = mAcumulado / mDiasPer * mDiasDescansandoTotales
                                End If
                            End If
                            mCONCEPTOS("51").Total = mAcumulado
                            mCONCEPTOS("51A").Total = 0
                        ElseIf mAcumulado < 0 Then
                            If mPERIODO.IsMesFin = True Then
                                ' When the projected tax exceeded the fixed amount, a negative
                                ' month-end net is kept as is, or prorated on payroll type 6.
                                If aplicaISR = True Then
                                    If mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                                        mAcumulado = mAcumulado
                                    Else
                                        mAcumulado = mAcumulado / mDiasPer * mDiasDescansandoTotales
                                    End If
                                Else
                                    If mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                                        If mANUALES("51").AcumuladoMensual <> 0 And mANUALES("51A").AcumuladoMensual <> 0 Then
                                            mAcumulado = mAcumulado
                                        Else
                                            ' Otherwise the 51 accumulated this month is
                                            ' subtracted from the negative net. This is skipped
                                            ' when both 51 and 51A have accumulations on types
                                            ' other than 6.
                                            mAcumulado = mAcumulado - mANUALES("51").AcumuladoMensual
                                        End If
                                    Else
                                        ' On payroll type 6 the 51 accumulation is subtracted
                                        ' first and the result is then prorated by rest days over
                                        ' month days.
                                        mAcumulado = mAcumulado - mANUALES("51").AcumuladoMensual
                                        mAcumulado = mAcumulado / mDiasPer * mDiasDescansandoTotales
                                    End If
                                End If
                            End If
                            mCONCEPTOS("51").Total = 0
                            mCONCEPTOS("51A").Total = mAcumulado
                        End If

                        ' A captured 51 takes the first nonzero capture and always clears 51A,
                        ' even when all three captures are zero.
                        If mCONCEPTOS("51").Capturado Then
                            If mCONCEPTOS("51").Cap1 <> 0 Then mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1 : GoTo OTROS_51
                            If mCONCEPTOS("51").Cap2 <> 0 Then mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2 : GoTo OTROS_51
                            If mCONCEPTOS("51").Cap3 <> 0 Then mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3 : GoTo OTROS_51
OTROS_51:
                            mCONCEPTOS("51A").Total = 0
                        End If
                        ' A captured 51A is processed second and clears 51. So when both concepts
                        ' are flagged as captured, 51 ends at zero.
                        If mCONCEPTOS("51A").Capturado Then
                            If mCONCEPTOS("51A").Cap1 <> 0 Then mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1 : GoTo OTROS_51A
                            If mCONCEPTOS("51A").Cap2 <> 0 Then mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2 : GoTo OTROS_51A
                            If mCONCEPTOS("51A").Cap3 <> 0 Then mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3 : GoTo OTROS_51A
OTROS_51A:
                            mCONCEPTOS("51").Total = 0
                        End If
                        ' A captured IMP1 or CRED is finally set to Cap1 even when Cap1 is zero.
                        ' This replaces any Cap2 or Cap3 value chosen above.
                        If mCONCEPTOS("IMP1").Capturado Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                        End If
                        If mCONCEPTOS("CRED").Capturado Then
                            mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                        End If
                        '
                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker's key is included in the message so a failing employee can be identified
            ' during a payroll run.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULARIOS"
    ''' <summary>
    ''' Annualises nothing: it converts the period's PGR1 into a monthly equivalent by days worked,
    ''' computes the monthly tax and subsidy amounts from tables 113, 114 and 115, then scales each
    ''' back to the days worked before netting them into 51 or 51A.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mLimite As Double
        Dim mCuotaFija As Double
        Dim mExcedente As Double
        Dim mExcedente_II As Double
        Dim mISPT As Double
        Dim mIMSS As Double
        Dim mSubsAnual As Double
        Dim i As Integer
        '
        Dim mCuota_II As Double
        Dim mCuota_100_IIIa As Double
        Dim mCuota_100_IIIb As Double
        '
        Dim mISPT_ANT As Double
        Dim mINFONAVIT_ANT As Double
        '
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mPPDias As Double = gPARAMS02.DiasProyecta 'El promedio de días por mes es 30.4166
                        ' The projection divisor is fixed at 30.4166 days per month. The value
                        ' read from gPARAMS02.DiasProyecta on the line above is replaced.
                        mPPDias = 30.4166

                        Dim mDiasTrabajados As Double = 0
                        mDiasTrabajados = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total
                        ' Days worked are DNOM plus DPEND. The monthly equivalent is PGR1 divided
                        ' by those days times 30.4166. For example, 4500 / 15 × 30.4166 ≈ 9124.98.
                        Dim mPG1 As Double = mCONCEPTOS("PGR1").Total / mDiasTrabajados * mPPDias

                        ' A nonzero PGR1 capture replaces the income and recomputes the monthly
                        ' equivalent before any table lookup.
                        If mCONCEPTOS("PGR1").Cap1 <> 0 Then mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1 : mPG1 = mCONCEPTOS("PGR1").Total / mDiasTrabajados * mPPDias : GoTo OTROS_PGR1
                        If mCONCEPTOS("PGR1").Cap2 <> 0 Then mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2 : mPG1 = mCONCEPTOS("PGR1").Total / mDiasTrabajados * mPPDias : GoTo OTROS_PGR1
                        If mCONCEPTOS("PGR1").Cap3 <> 0 Then mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3 : mPG1 = mCONCEPTOS("PGR1").Total / mDiasTrabajados * mPPDias : GoTo OTROS_PGR1
OTROS_PGR1:
                        ' With zero days worked the Double division above gives a non-finite
                        ' value, so the base is forced to zero.
                        If mDiasTrabajados = 0 Then mPG1 = 0

                        'Calcula el ISPT y Subsidio al empleo del Mes
                        Dim mTABLA As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPG1)
                        Dim mTABLA_II As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPG1)
                        Dim mTABLA_III As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPG1)
                        mLimite = mTABLA.LimiteInferior
                        mCuotaFija = mTABLA.CuotaFija
                        mExcedente = mTABLA.Excedente / 100
                        ' The monthly tax is prorated back to the period, for example (1200 /
                        ' 30.4166) × 15 ≈ 591.79, and stored in IMP1 unless a nonzero capture
                        ' replaces it.
                        mISPT = ((mPG1 - mLimite) * mExcedente) + mCuotaFija
                        '
                        mCONCEPTOS("IMP1").Total = (mISPT / mPPDias) * mDiasTrabajados

                        If mCONCEPTOS("IMP1").Capturado Then
                            If mCONCEPTOS("IMP1").Cap1 <> 0 Then mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1 : GoTo OTROS_IMP1
                            If mCONCEPTOS("IMP1").Cap2 <> 0 Then mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2 : GoTo OTROS_IMP1
                            If mCONCEPTOS("IMP1").Cap3 <> 0 Then mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3 : GoTo OTROS_IMP1
OTROS_IMP1:
                        End If

                        '
                        mLimite = mTABLA_II.LimiteInferior
                        mCuotaFija = mTABLA_II.CuotaFija
                        mExcedente_II = mTABLA_II.Excedente / 100
                        ' The table-114 amount uses that table's limit and fixed fee, but
                        ' multiplies the table-113 rate by the table-114 rate. The result is
                        ' scaled by gPARAMS02.FactorSubcidio.
                        mCuota_II = (((mPG1 - mLimite) * mExcedente * mExcedente_II) + mCuotaFija) * gPARAMS02.FactorSubcidio

                        ' SUBS receives the factored amount prorated by days worked. SUBN on the
                        ' next line receives the unfactored amount minus the factored one, so SUBS
                        ' plus SUBN equal the full table-114 amount prorated.
                        mCONCEPTOS("SUBS").Total = (mCuota_II / mPPDias) * mDiasTrabajados
'       CALCULO Y ASIGNACION DEL AJUSTE AL SUBSIDIO
                        mCONCEPTOS("SUBN").Total = (((mPG1 - mLimite) * mExcedente * mExcedente_II) + mCuotaFija - mCuota_II) / mPPDias * mDiasTrabajados
                        mCuota_100_IIIa = mTABLA_III.CuotaFija
                        ' CRED is the table-115 fixed amount prorated the same way.
                        mCONCEPTOS("CRED").Total = (mCuota_100_IIIa / mPPDias) * mDiasTrabajados
                        '
                        If mCONCEPTOS("CRED").Cap1 <> 0 Then mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1 : GoTo OTROS_SDD
                        If mCONCEPTOS("CRED").Cap2 <> 0 Then mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2 : GoTo OTROS_SDD
                        If mCONCEPTOS("CRED").Cap3 <> 0 Then mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3 : GoTo OTROS_SDD
OTROS_SDD:
                        'FECHA: 21/02/2023
                        Dim mResultado As Double = mCONCEPTOS("IMP1").Total - (mCONCEPTOS("SUBS").Total + mCONCEPTOS("CRED").Total)
                        ' The net is IMP1 minus SUBS and CRED together. A positive result goes to
                        ' 51. Zero or a negative result goes to 51A, for example 500 - (100 + 450)
                        ' = -50.
                        If mResultado > 0 Then
                            mCONCEPTOS("51").Total = mResultado
                            mCONCEPTOS("51A").Total = 0
                        Else
                            mCONCEPTOS("51").Total = 0
                            mCONCEPTOS("51A").Total = mResultado
                        End If

                        ' A captured 51 takes the first nonzero capture. Unlike the formula above,
                        ' 51A is not cleared here.
                        If mCONCEPTOS("51").Capturado Then
                            If mCONCEPTOS("51").Cap1 <> 0 Then mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1 : GoTo OTROS_51
                            If mCONCEPTOS("51").Cap2 <> 0 Then mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2 : GoTo OTROS_51
                            If mCONCEPTOS("51").Cap3 <> 0 Then mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3 : GoTo OTROS_51
OTROS_51:
                        End If

                        ' 51A is overridden by any nonzero capture without checking the captured
                        ' flag.
                        If mCONCEPTOS("51A").Cap1 <> 0 Then mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1 : GoTo OTROS_51A
                        If mCONCEPTOS("51A").Cap2 <> 0 Then mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2 : GoTo OTROS_51A
                        If mCONCEPTOS("51A").Cap3 <> 0 Then mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3 : GoTo OTROS_51A
OTROS_51A:
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax attributable to the gravable part of concepts 30 and 21 by a marginal rate.
    ''' It taxes the monthly salary alone, then taxes salary plus the gravable part spread over a
    ''' month, and uses the difference per peso of that spread as the rate applied to the whole
    ''' gravable amount. The sum is stored in 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mSueldoDiario As Double
        Dim mExenciones30 As Double
        Dim mBase30 As Double
        Dim mSalario30 As Double
        Dim mExenciones21 As Double
        Dim mBase21 As Double
        Dim mSalario21 As Double
        Dim mISPT_DIAS As Double
        Dim mISPT_SALARIO As Double
        Dim mASPT_PTUs As Double
        Dim mASPT_PTUd As Double
        Dim mPtuCal As Double
        Dim vISPTDIAS As Double
        Dim oPreZs As New CLS_IMPUESTOS
        Dim oPreX30 As New CLS_IMPUESTOS
        Dim oPreX21 As New CLS_IMPUESTOS
        Dim mDiasProyecta As Double
        '
        Try
            oConceptos = mCONCEPTOS
            mDiasProyecta = gPARAMS02.DiasProyecta
            mSueldoDiario = mTRABAJADOR.SueldoDiario

            ' Reference base: daily salary times DiasProyecta, taxed without the employment
            ' subsidy. Both concept calculations subtract this tax.
            mSalario30 = (mSueldoDiario * mDiasProyecta)
            oPreZs.CalculoReglamento113SinSubsEmp_(mSalario30)
            '''
            If oConceptos("51B").Capturado Then
                oConceptos("51B").Total = oConceptos("51B").Cap1
                GoTo SALTO_51_86
            End If

            '
            If oConceptos("30").Reglamento = 86 Then
                '_________________________________________________________________________________________________
                If oConceptos("51B").Capturado Then
                    mASPT_PTUs = oConceptos("51B").Cap1
                Else
                    ' Gravable part of 30 is its total minus the EX30 exemption, spread as one
                    ' day's share of a year times the projection days. The result is later set to
                    ' zero when 890Z or 590Z is captured with a nonzero Cap1.
                    mExenciones30 = oConceptos("30").Total - oConceptos("EX30").Total
                    mBase30 = (mExenciones30 / 365) * mDiasProyecta
                    Dim mSalario30x As Double = mSueldoDiario * mDiasProyecta
                    mPtuCal = mSalario30 + mBase30
                    oPreX30.CalculoReglamento113SinSubsEmp_(mPtuCal)
                    vISPTDIAS = oPreX30.ISPT - oPreZs.ISPT
                    If mBase30 <> 0 Then
                        Dim vISPTDIAS_POR_DIAS As Double = vISPTDIAS / mBase30
                        ' Example: 3650 gravable over 30 days gives a spread of 300. If the extra
                        ' tax is 60, the rate is 0.2 and the result is 3650 × 0.2 = 730. A zero
                        ' spread gives 0, which avoids dividing by zero.
                        mASPT_PTUs = mExenciones30 * vISPTDIAS_POR_DIAS
                    Else
                        mASPT_PTUs = 0
                    End If
                    '
                    If (oConceptos("890Z").Capturado = True Or oConceptos("590Z").Capturado = True) And (oConceptos("890Z").Cap1 <> 0 Or oConceptos("590Z").Cap1 <> 0) Then mASPT_PTUs = 0
                End If
            Else
                mASPT_PTUs = 0
            End If
            If oConceptos("21").Reglamento = 86 Then
                '_________________________________________________________________________________________________
                mExenciones21 = oConceptos("21").Total - oConceptos("EX21").Total
                ' Concept 21 spreads over a fixed 30.4 days and reuses the same monthly salary
                ' base as concept 30.
                mBase21 = (mExenciones21 / 365) * 30.4
                Dim mSalario21x As Double = mSueldoDiario * mDiasProyecta
                mPtuCal = mSalario30 + mBase21
                oPreX21.CalculoReglamento113SinSubsEmp_(mPtuCal)
                vISPTDIAS = oPreX21.ISPT - oPreZs.ISPT
                If mBase21 <> 0 Then
                    Dim vISPTDIAS_POR_DIAS As Double = vISPTDIAS / mBase21
                    mASPT_PTUd = mExenciones21 * vISPTDIAS_POR_DIAS
                Else
                    mASPT_PTUd = 0
                End If
            Else
                mASPT_PTUd = 0
            End If
            '
            oConceptos("51B").Total = mASPT_PTUs + mASPT_PTUd

            ' In a period marked IsEspecial but not IsEspecial2, 51, 51A, IMP1 and CRED are
            ' cleared. Only 51B remains as the tax of that run.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                oConceptos("51A").Total = 0
                oConceptos("51").Total = 0
                oConceptos("IMP1").Total = 0
                oConceptos("CRED").Total = 0
            End If
SALTO_51_86:
        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 51C as PGR3 times the effective tax rate of a month's salary. The rate comes from
    ''' the table-113 calculation on daily salary times the calendar days of the period's starting
    ''' month.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mConc As CLS_CONCEPTO
        Dim mDiasMesTrabajado As Integer
        Dim mSueldoDiario As Double
        Dim mSalarioAnual As Double
        Dim mSalarioMensual As Double
        Dim mPorcentaje As Double = 0
        Dim mAJUSTE_PTU As Double
        Dim oPreZ As New CLS_IMPUESTOS
        '
        Try
            mConc = mCONCEPTOS("51C")
            ' A captured 51C takes the first nonzero capture, or 0 when all are zero, and skips
            ' the calculation.
            If mConc.Capturado Then
                If mConc.Cap1 <> 0 Then mConc.Total = mConc.Cap1 : GoTo OTROS
                If mConc.Cap2 <> 0 Then mConc.Total = mConc.Cap2 : GoTo OTROS
                If mConc.Cap3 <> 0 Then mConc.Total = mConc.Cap3 : GoTo OTROS
                mConc.Total = 0 : GoTo OTROS
            End If
            ' Uses the real length of the month in which the period starts, for example 28, 30 or
            ' 31 days.
            mDiasMesTrabajado = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSueldoDiario = mTRABAJADOR.SueldoDiario
            mSalarioMensual = mSueldoDiario * mDiasMesTrabajado
            '
            'Calcular porcentaje de ISPT
            oPreZ.CalculoReglamento113_(mSalarioMensual)

            ' Example: daily salary 300 over 30 days gives 9000. An ISPT of 900 gives a rate of
            ' 0.10, so a PGR3 of 2000 yields 200.
            mPorcentaje = oPreZ.ISPT / mSalarioMensual
            '
            mAJUSTE_PTU = mCONCEPTOS("PGR3").Total * mPorcentaje
            mConc.Total = mAJUSTE_PTU
OTROS:
            '
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------------------------------
    'OBTENCION DE AJUSTE ANUAL ISPT
    '--------------------------------------------------------------------------------
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mConceptoResto As CLS_CONCEPTO
        Dim isprResta As Double
        Try

            oConceptos = mCONCEPTOS
            ' Routes a captured 51D amount by sign and then clears 51D, so it never carries a
            ' total of its own.
            mConceptoResto = oConceptos("51D")
            If mConceptoResto.Capturado Then
                If mConceptoResto.Cap1 <> 0 Then
                    If mConceptoResto.Cap1 < 0 Then
                        ' A negative capture becomes a positive amount in 890Z, for example -250
                        ' gives 250. A positive capture goes to 590Z unchanged. Either target's
                        ' total is overwritten, not added to.
                        oConceptos("890Z").Total = mConceptoResto.Cap1 * -1
                    ElseIf mConceptoResto.Cap1 > 0 Then
                        oConceptos("590Z").Total = mConceptoResto.Cap1
                    End If
                End If
                ' All captures are cleared and the captured flag is reset, so running the formula
                ' again does not route the same amount twice.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function


    '--------------------------------------------------------------------------
    ' Ajuste de ISPT
    '--------------------------------------------------------------------------
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero of Cap1, Cap2 and Cap3 becomes the 51B total regardless of the
        ' captured flag. With all three zero, the total set elsewhere, for example by the rule-86
        ' formula, is kept.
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

    '--------------------------------------------------------------------------
    ' Ajuste de Credito al Salario por Saldo
    '--------------------------------------------------------------------------
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim oSaldo As CLS_SALDOS
        Dim vResto As Double
        Try
            ' A captured 51C uses Cap1 or zero. Otherwise each saved balance for 51C is
            ' discounted.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then
                ' 51C - Ajuste de Credito al Salario 
                For Each oSaldo In mSALDOS
                    If oSaldo.ClaveConcepto = "51C" Then
                        vResto = oSaldo.Saldo - oSaldo.Descuento
                        ' Each balance contributes the smaller of its balance and its discount,
                        ' and its remainder is stored. For example, balance 1000 with discount 300
                        ' adds 300 and leaves 700, and balance 200 with discount 300 adds 200 and
                        ' leaves 0. The total accumulates across balances, while Saldo keeps the
                        ' last one.
                        mCONCEPTOS("51C").Total += IIf(vResto > 0, oSaldo.Descuento, oSaldo.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(vResto > 0, vResto, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function


    '--------------------------------------------------------------------------
    ' Complemento al Subsidio al Empleo 
    '--------------------------------------------------------------------------
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The first nonzero capture becomes the 51E total regardless of the captured flag. With no
        ' nonzero capture the existing total is kept.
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
    ''' Computes the employee social security deduction from the integrated daily salary, the
    ''' contribution rates effective at the period's end date and several day bases derived from the
    ''' period's day concepts.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oConc As CLS_CONCEPTO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oAnuales As CLS_COLLECTION_CONCEPTOS
        Dim sDR() As DataRow
        Dim mDR As DataRow
        Dim mPorcIMSS As Double
        Dim mPorcINFONAVIT As Double
        Dim mDiasBimestre As Double
        Dim mUmaMensual As Double
        Dim mSalMinZona As Double
        Dim mSalPatIMSS As Double
        Dim mYear As Double
        Dim mSalX As Double
        Dim mFactorImss As Double
        Dim mImssLimitado As Double
        Dim mFactorInfo As Double
        Dim mPrestaciones As Double
        Dim mTotalVacaciones As Double
        Dim mDiasVacas As Double
        Dim mDiasImss As Double
        Dim mDiasInfo As Double
        Dim upv As Double
        Dim upvl As Integer
        Dim cvl As Integer
        Dim mSalImss As Double
        Dim mSalInfo As Double
        Dim mIMSS_ACL As Double
        Dim iva As Double
        '
        Dim mImss As Double = 0
        Dim mInfonavit As Double = 0
        Dim mExcedente As Double = 0
        Dim mPrestDinero As Double = 0
        Dim mGastosMedicos As Double = 0
        Dim mInvVida As Double = 0
        Dim mGuarderia As Double = 0
        '27/08/2018
        Dim mDAUS As Double
        Dim mDAANT As Double
        Dim mPerNomx As Integer
        Dim mDiasMes As Integer = 0
        Dim Diascomp As Double
        Dim mDiascot As Double
        Dim mDiasZ As Double

        Try


            ''Definimos conceptos, anuales y trabajador para que sea más facil manejarlos.
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oAnuales = mANUALES
            ' Caps and thresholds are multiples of either the daily UMA or the minimum wage,
            ' depending on the AplicaUma setting of concept 52.
            Dim mUMA As Double = IIf(oConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SUBSIDIO_AL_EMPLEO As Double = IIf(oConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '
            mDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            '
            mDAANT = oAnuales("DAUS").AcumuladoMensual - oAnuales("DIASP").AcumuladoMensual
            mDAANT = mDAANT - (oAnuales("DIASM").AcumuladoMensual + oAnuales("DIAST").AcumuladoMensual)
            If Diascomp >= 7 Then
                mDAANT = mDAANT - 7
            Else
                mDAANT = 0
            End If
            mDAUS = oConceptos("DAUS").Total
            mDiasImss = mDAANT + mDAUS
            mDiasImss = IIf(mDiasImss < 0, 0, mDiasImss)
            mDiasImss = 0
            '27/08/2018
            Dim mDNOM = oConceptos("DNOM").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total + oConceptos("DIASC").Total + oConceptos("SEPD").Total + oConceptos("DFXV").Total + oConceptos("DPXP").Total + oConceptos("DIASZ").Total
            '
            Dim shdnue As Boolean = mDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza
            oConc = mCONCEPTOS("52")
            Dim mDIMSS As Double
            '
            mDiasZ = 0
            ' Day bases subtract incapacity (DINCAP), DIASM and DIAST from the summed day
            ' concepts. The E variants also subtract DAUS. For example, 15 days, 2 incapacity days
            ' and 1 DAUS day give 13 and 12.
            mDIMSS = mDNOM - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)
            Dim mDINFO As Double
            mDINFO = mDNOM - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)
            Dim mDGMED As Double
            mDGMED = mDNOM - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)
            Dim mDIMSSE As Double
            mDIMSSE = mDNOM - mDAUS - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)
            Dim mDINFOE As Double
            mDINFOE = mDNOM - mDAUS - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total)


            'Si el concepto 52 esta capturado
            If oConc.Capturado Then
                ' A captured 52 takes Cap1 even when it is zero, and no rate lookup happens.
                oConc.Total = oConc.Cap1
            Else
                mSalImss = oTrabajador.SueldoIntegrado
                ' Rows dated on or before the period end are sorted newest first, so the first row
                ' holds the rates in force. Without any row every rate stays zero, which makes
                ' every component zero.
                sDR = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                If sDR.Length > 0 Then
                    mDR = sDR(0)
                    ' Null columns are read as zero so a partially filled rate row still yields a
                    ' result. cvl and upvl are salary multiples used as caps below.
                    mPorcIMSS = IIf(Not IsDBNull(mDR("cpt")), mDR("cpt"), 0)
                    mPrestaciones = IIf(Not IsDBNull(mDR("pdt")), mDR("pdt"), 0)
                    mSalPatIMSS = IIf(Not IsDBNull(mDR("crpt")), mDR("crpt"), 0)
                    iva = IIf(Not IsDBNull(mDR("ivt")), mDR("ivt"), 0)
                    upv = IIf(Not IsDBNull(mDR("cvt")), mDR("cvt"), 0)
                    upvl = IIf(Not IsDBNull(mDR("cvst")), mDR("cvst"), 0)
                    cvl = IIf(Not IsDBNull(mDR("ivst")), mDR("ivst"), 0)

                End If
                ' Only salary above three UMA pays this part. For example, a salary of 500 with
                ' UMA 100 gives 200 × 0.4% × 13 days = 10.4. A salary below the threshold gives 0.
                mIMSS_ACL = (mSalImss - (mUMA * 3)) * (mPorcIMSS / 100) * mDIMSS
                If mIMSS_ACL < 0 Then mIMSS_ACL = 0
                ' These two parts apply the full integrated salary with no cap, times their rate
                ' and days.
                mInfonavit = (mSalImss * (mPrestaciones / 100)) * mDINFO
                mExcedente = (mSalImss * (mSalPatIMSS / 100)) * mDGMED

                ' Salary is capped at cvl times UMA. For example, with cvl 25 and UMA 100 any
                ' salary of 2500 or more is charged as 2500.
                If oTrabajador.SueldoIntegrado >= (cvl * mUMA) Then
                    mGastosMedicos = (mUMA * cvl * (iva / 100)) * mDIMSSE
                Else
                    mGastosMedicos = (oTrabajador.SueldoIntegrado * (iva / 100)) * mDIMSSE
                End If
                ' The same cap rule uses upvl, the cvt rate and the days without DAUS.
                If oTrabajador.SueldoIntegrado >= (upvl * mUMA) Then
                    mInvVida = (mUMA * upvl * (upv / 100)) * mDINFOE
                Else
                    mInvVida = (oTrabajador.SueldoIntegrado * (upv / 100)) * mDINFOE
                End If
                If mIMSS_ACL < 0 Then mIMSS_ACL = 0
                '
                If oTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    oConceptos("52").Total = 0
                    oConceptos("PCOSM").Total = mIMSS_ACL + mInfonavit + mExcedente + mGastosMedicos + mInvVida
                Else
                    oConceptos("52").Total = mIMSS_ACL + mInfonavit + mExcedente + mGastosMedicos + mInvVida
                    oConceptos("52A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
