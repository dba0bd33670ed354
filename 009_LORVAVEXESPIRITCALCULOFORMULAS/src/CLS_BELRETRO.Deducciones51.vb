' Computes the withholding concept 51 and its negative counterpart 51A for a worker's period,
' along with the adjustment concepts 51B to 51E, by reading and writing Total values in the
' concept collection passed in. The main methods take PGR1 pay to a projected or monthly base and
' look up a bracket row (lower limit, fixed fee, percent on excess) for that base. They then bring
' the tax (IMP1) and the credit (CRED) back to this period's share using days or remaining
' periods, and split IMP1 minus CRED into 51 when positive or 51A when negative. Month-to-date
' figures come from the accumulated collection, so month-end branches subtract what was already
' withheld, and captured values (Cap1, then Cap2, Cap3) override computed totals at several steps.
' Errors are shown in a MessageBox and swallowed, so values written before the failure stay in the
' collection.
Imports System.Windows.Forms

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes IMP1, CRED and the 51/51A split from PGR1, using day counts for this period and for
    ''' what mANUALES has accumulated in the month. On IsMesFin the bracket is applied to
    ''' accumulated plus current PGR1 and IMP1 already withheld is subtracted. Otherwise pay is
    ''' projected to gPARAMS02.DiasProyecta days, taxed, and scaled back to this period's days.
    ''' Nothing is returned; all results land in mCONCEPTOS.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Kept so the catch block can name the worker by Clave in its message.
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            oTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim lLIMINF As Double
                Dim lFACTOR As Double
                Dim lCUOTA As Double
                Dim lISR As Double
                Dim lCRED As Double
                Dim lDIAS As Double
                Dim lRESULTADO As Double
                Dim lPGR1_ACUM As Double

                Dim lFactorDiasProyecta As Double
                ' The same day count is used both to project pay upward and to scale tax and
                ' credit back down.
                lFactorDiasProyecta = gPARAMS02.DiasProyecta

                ' Period days are DVIG + SEPD + DPEND + DVAC + DIASC minus DAUS; for example 15 +
                ' 0 + 0 + 0 + 0 − 1 gives 14.
                lDIAS = 0
                lDIAS += .Item("DVIG").Total
                lDIAS += .Item("SEPD").Total
                lDIAS += .Item("DPEND").Total
                lDIAS += .Item("DVAC").Total
                lDIAS += .Item("DIASC").Total
                lDIAS -= .Item("DAUS").Total

                ' The same day sum over month-accumulated values; it is added to this period's
                ' days in the projection divisor below.
                lPGR1_ACUM = 0
                lPGR1_ACUM += mANUALES.Item("DVIG").AcumuladoMensual
                lPGR1_ACUM += mANUALES.Item("SEPD").AcumuladoMensual
                lPGR1_ACUM += mANUALES.Item("DPEND").AcumuladoMensual
                lPGR1_ACUM += mANUALES.Item("DVAC").AcumuladoMensual
                lPGR1_ACUM += mANUALES.Item("DIASC").AcumuladoMensual
                lPGR1_ACUM -= mANUALES.Item("DAUS").AcumuladoMensual

                ' With no positive PGR1 the else branch zeroes IMP1, SUBS and CRED, so the 51/51A
                ' split below works from zeros.
                If .Item("PGR1").Total > 0 Then
                    If mPERIODO.IsMesFin Then
                        ' At month end the base is the real month total, accumulated PGR1 plus
                        ' this period's, with no projection; when lDIAS is zero or below the base
                        ' is 0.
                        lRESULTADO = IIf(lDIAS > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                    Else
                        ' The month's pay so far over the month's days so far. Example:
                        ' (accumulated 1000 + current 500) / (0 + 15 days) × 30 = 3000 projected.
                        lRESULTADO = IIf(lDIAS > 0, ((mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total) / (lDias + lPGR1_ACUM) * lFactorDiasProyecta), 0)
                    End If

                    ' The first nonzero capture among Cap1, Cap2 and Cap3 replaces both PGR1 and
                    ' the base, so a captured amount is taxed as given rather than projected. The
                    ' test is on the values, not on Capturado.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        lRESULTADO = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        lRESULTADO = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        lRESULTADO = .Item("PGR1").Total
                    End If

                    Dim t113 As CLS_TABLAS_IMPUESTOS
                    Dim t114 As CLS_TABLAS_IMPUESTOS
                    Dim t115 As CLS_TABLAS_IMPUESTOS
                    ' All three lookups use the same base; only t113 (tax) and t115 (credit) are
                    ' read afterwards.
                    t113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lRESULTADO)
                    t114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lRESULTADO)
                    t115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lRESULTADO)

                    lLIMINF = t113.LimiteInferior
                    lCUOTA = t113.CuotaFija
                    lFACTOR = t113.Excedente / 100
                    ' Bracket formula: (base − lower limit) × excess percent + fixed fee. For
                    ' example base 10000, limit 8000, Excedente 20 and fee 500 give 2000 × 0.2 +
                    ' 500 = 900.
                    lISR = (((lRESULTADO - lLIMINF)) * lFACTOR) + lCUOTA

                    If mPERIODO.IsMesFin Then
                        ' Subtracting the IMP1 already accumulated this month leaves only the
                        ' remainder for this period; for example 900 owed with 450 already taken
                        ' gives 450.
                        lISR -= mANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        'Obtener por dias correspondientes
                        lISR = (lISR / lFactorDiasProyecta * lDIAS)
                    End If
                    .Item("IMP1").Total = lISR
                    ' A captured IMP1 replaces the computed tax with Cap1 before CRED is netted
                    ' against it.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If
                    ' SUBS is always zeroed in this method; only IMP1 and CRED feed the split.
                    .Item("SUBS").Total = 0

                    ' The credit is the t115 fixed fee. At month end the accumulated CRED is
                    ' removed and the rest is prorated by lDIAS over mPERIODO.Dias, for example
                    ' (300 − 100) / 30 × 15 = 100.
                    lCRED = t115.CuotaFija
                    If mPERIODO.IsMesFin Then
                        lCRED -= mANUALES.Item("CRED").AcumuladoMensual
                        lCRED = lCRED / mPERIODO.Dias * lDIAS
                    Else
                        ' Outside month end the credit is prorated like the tax: fee / projection
                        ' days × period days.
                        lCRED = (lCRED / lFactorDiasProyecta * lDIAS)
                    End If

                    .Item("CRED").Total = lCRED
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If
                Dim lRESULTADO1 As Double
                ' A positive net goes to 51 and a negative one to 51A with its sign kept; exactly
                ' zero leaves both concepts with the values they already held.
                lRESULTADO1 = (.Item("IMP1").Total - .Item("CRED").Total)

                If lRESULTADO1 > 0 Then
                    .Item("51").Total = lRESULTADO1
                    .Item("51A").Total = 0
                ElseIf lRESULTADO1 < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = lRESULTADO1
                End If

                ' A negative IMP1 overrides the split: its absolute value goes to concept 800 and
                ' both 51 and 51A are cleared.
                If .Item("IMP1").Total < 0 Then
                    .Item("800").Total = .Item("IMP1").Total * -1
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If

                ' Captured overrides run last. 51A is checked after 51, so when both are captured
                ' 51A wins and 51 ends at 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Spreads the tax owed for the month over the periods still left in it. The base is this
    ''' period's PGR1 repeated for every remaining period plus PGR1 already accumulated. The bracket
    ''' tax and the t115 credit, each less what mANUALES already holds, are divided by the remaining
    ''' period count.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            oTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim lLIMINF As Double
                Dim lFACTOR As Double
                Dim lCUOTA As Double
                Dim lISR As Double
                Dim lCRED As Double
                Dim lDIAS As Integer
                Dim lRESULTADO As Double
                Dim t113 As CLS_TABLAS_IMPUESTOS
                Dim t114 As CLS_TABLAS_IMPUESTOS
                Dim t115 As CLS_TABLAS_IMPUESTOS

                ' Periods left in the month including this one; with SecuenciasMes 4 and
                ' SecuenciaActual 2 that is 3. It is clamped to 1 so the divisions at the end
                ' never use zero or a negative.
                lDIAS = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If lDIAS <= 0 Then lDIAS = 1

                ' A captured PGR1 is used as the whole base, with no multiplication by remaining
                ' periods and no accumulated amount added.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    lRESULTADO = .Item("PGR1").Total
                Else
                    ' Example: PGR1 1000 for 3 remaining periods plus 2000 accumulated gives a
                    ' base of 5000.
                    lRESULTADO = ((.Item("PGR1").Total) * lDIAS) + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' This is tested after the capture step, so a captured PGR1 of 0 also falls to the
                ' zeroing branch.
                If .Item("PGR1").Total > 0 Then
                    t113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lRESULTADO)
                    t114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lRESULTADO)
                    t115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lRESULTADO)

                    ''''ISPT/TABLA COMPLETA
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        lLIMINF = t113.LimiteInferior
                        lCUOTA = t113.CuotaFija
                        lFACTOR = t113.Excedente / 100
                        lISR = ((lRESULTADO - lLIMINF) * lFACTOR) + lCUOTA

                        ' Gives the month's tax less IMP1 already withheld; the division by
                        ' remaining periods comes after both branches.
                        .Item("IMP1").Total = lISR - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    ''''CREDITO SALARIO
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        lCRED = t115.CuotaFija

                        ' The credit follows the same pattern: the t115 fixed fee less CRED
                        ' accumulated this month.
                        .Item("CRED").Total = lCRED - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    ' Applies to computed and captured values alike; for example 600 of remaining
                    ' tax over 3 periods gives 200 now. lDIAS is an Integer, but the division is
                    ' floating point.
                    .Item("IMP1").Total = .Item("IMP1").Total / lDIAS
                    .Item("CRED").Total = .Item("CRED").Total / lDIAS
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                Dim lRESULTADO1 As Double
                ' Split as in d_51_ISPT_: a positive net goes to 51, a negative one to 51A, and
                ' exactly zero leaves both untouched.
                lRESULTADO1 = (.Item("IMP1").Total - .Item("CRED").Total)

                If lRESULTADO1 > 0 Then
                    .Item("51").Total = lRESULTADO1
                    .Item("51A").Total = 0
                ElseIf lRESULTADO1 < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = lRESULTADO1
                End If

                ' For a captured 51 or 51A the first nonzero of Cap1, Cap2, Cap3 is used and the
                ' other concept is cleared. If all three are zero the computed total stays, but
                ' the other concept is still cleared. 51A is checked last, so it wins when both
                ' are captured.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A projection variant that adds the worker's daily wage for days still to be paid in the
    ''' month to the base. It then takes this period's share of tax and credit as this period's days
    ''' over the days left. Weekly and biweekly periods use 7 and 15 days per period. For any other
    ''' Categoria, a computed IMP1 keeps its prior value, as does CRED when the t115 fee is
    ''' positive. A negative net outside month end is folded back into CRED, and at month end it is
    ''' prorated by worked days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            oTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim lLIMINF As Double
                Dim lFACTOR As Double
                Dim lCUOTA As Double
                Dim lISR As Double
                Dim lCRED As Double
                Dim lPERIODOSRESTANTES As Double
                Dim lRESULTADO As Double
                Dim t113 As CLS_TABLAS_IMPUESTOS
                Dim t114 As CLS_TABLAS_IMPUESTOS
                Dim t115 As CLS_TABLAS_IMPUESTOS
                Dim lDias As Integer

                Dim lDIASPORCOBRARIPN As Double
                Dim lDIASPORCOBRARSUBN As Double
                Dim lDIASPORCOBRAR As Double

                Dim lFactorDiasPeriodo As Integer
                Dim lFactorDiasCalculo As Integer


                ' Same remaining-period count as in d_51_ISPT_Proyecta, clamped to at least 1.
                lPERIODOSRESTANTES = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If lPERIODOSRESTANTES <= 0 Then lPERIODOSRESTANTES = 1

                lDIASPORCOBRAR = 0

                ' Any Categoria other than "SEMANAL" gets 15 days per period here.
                lFactorDiasPeriodo = CInt(IIf(mPERIODO.Categoria = "SEMANAL", 7, 15))

                ' Days still to be earned after this period: remaining periods × days per period,
                ' less this period. Weekly with 3 periods left gives 21 − 7 = 14. At month end
                ' both this value and lDIASPORCOBRARSUBN are 0.
                lDIASPORCOBRARIPN = CDbl(IIf(mPERIODO.IsMesFin, 0, lPERIODOSRESTANTES * lFactorDiasPeriodo))
                If lDIASPORCOBRARIPN > 0 Then
                    lDIASPORCOBRARIPN = lDIASPORCOBRARIPN - lFactorDiasPeriodo
                End If
                ' Days for this and later periods (21 in the example above). It is the divisor for
                ' this period's share and is at least 7 whenever IsMesFin is false.
                lDIASPORCOBRARSUBN = CDbl(IIf(mPERIODO.IsMesFin, 0, lPERIODOSRESTANTES * lFactorDiasPeriodo))

                ' Month days by period count: 4 weekly periods give 28 and 2 biweekly give 30. It
                ' is used only for the month-end 51A proration.
                lFactorDiasCalculo = mPERIODO.SecuenciasMes * lFactorDiasPeriodo


                ' This period's paid days are DVIG + SEPD + DVAC; DPEND, DIASC and DAUS are not
                ' counted in this method.
                lDIASPORCOBRAR = 0
                lDIASPORCOBRAR += .Item("DVIG").Total
                lDIASPORCOBRAR += .Item("SEPD").Total
                lDIASPORCOBRAR += .Item("DVAC").Total


                ' Days for the month so far, this period plus accumulated DVIG, SEPD and DVAC,
                ' rounded by CInt. It is only compared with zero below.
                lDIAS = CInt(lDIASPORCOBRAR + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual)


                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    lRESULTADO = .Item("PGR1").Total
                Else
                    ' Example: current PGR1 1400 + accumulated 2800 + daily wage 200 × 14 future
                    ' days = 7000 as the base.
                    lRESULTADO = ((.Item("PGR1").Total) + mANUALES.Item("PGR1").AcumuladoMensual) + (mTRABAJADOR.SueldoDiario * lDIASPORCOBRARIPN)
                End If

                If .Item("PGR1").Total > 0 Then

                    t113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lRESULTADO)
                    t114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lRESULTADO)
                    t115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lRESULTADO)

                    ''''ISPT/TABLA COMPLETA
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        lLIMINF = t113.LimiteInferior
                        lCUOTA = t113.CuotaFija
                        lFACTOR = t113.Excedente / 100
                        lISR = ((lRESULTADO - lLIMINF) * lFACTOR) + lCUOTA


                        ' Weekly periods not at month end get this period's share of the remaining
                        ' tax: (tax − accumulated IMP1) / days left including this period × this
                        ' period's days, for example (700 − 100) / 21 × 7 = 200. At month end the
                        ' full remainder is taken.
                        If mPERIODO.Categoria = "SEMANAL" Then
                            If mPERIODO.IsMesFin Then
                                ' Zero days both this period and so far in the month means no tax
                                ' is charged.
                                If lDIAS + lDIASPORCOBRAR = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = lISR - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else

                                If lDIAS + lDIASPORCOBRAR = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = ((lISR - mANUALES.Item("IMP1").AcumuladoMensual) / lDIASPORCOBRARSUBN) * lDIASPORCOBRAR
                                End If
                            End If
                        End If

                        If mPERIODO.Categoria = "QUINCENAL" Then
                            If mPERIODO.IsMesFin Then
                                If lDIAS + lDIASPORCOBRAR = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = lISR - mANUALES.Item("IMP1").AcumuladoMensual
                                End If
                            Else

                                If lDIAS + lDIASPORCOBRAR = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' In the biweekly split the bracket tax itself is divided by
                                    ' lDIASPORCOBRARSUBN and multiplied by this period's days.
                                    .Item("IMP1").Total = (lISR / lDIASPORCOBRARSUBN) * lDIASPORCOBRAR
                                End If
                            End If
                        End If


                    End If

                    ''''CREDITO SALARIO
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ' The credit follows the same weekly and biweekly pattern as the tax, but
                        ' only when the t115 fee is positive.
                        lCRED = t115.CuotaFija
                        If lCRED > 0 Then
                            If mPERIODO.Categoria = "SEMANAL" Then
                                If mPERIODO.IsMesFin Then
                                    If lDIAS + lDIASPORCOBRAR = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = lCRED - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else

                                    If lDIAS + lDIASPORCOBRAR = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = ((lCRED - mANUALES.Item("CRED").AcumuladoMensual) / lDIASPORCOBRARSUBN) * lDIASPORCOBRAR
                                    End If
                                End If
                            End If

                            If mPERIODO.Categoria = "QUINCENAL" Then
                                If mPERIODO.IsMesFin Then
                                    If lDIAS + lDIASPORCOBRAR = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = lCRED - mANUALES.Item("CRED").AcumuladoMensual
                                    End If
                                Else

                                    If lDIAS + lDIASPORCOBRAR = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = (lCRED / lDIASPORCOBRARSUBN) * lDIASPORCOBRAR
                                    End If
                                End If
                            End If

                        Else
                            ' With no credit in the bracket, any CRED accumulated this month is
                            ' reversed: accumulated 150 makes this period's CRED −150.
                            .Item("CRED").Total = 0
                            If mANUALES.Item("CRED").AcumuladoMensual > 0 Then
                                .Item("CRED").Total = mANUALES.Item("CRED").AcumuladoMensual * (-1)
                            End If
                        End If
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

                Dim lRESULTADO1 As Double
                ' Split as in the other methods; exactly zero leaves 51 and 51A as they were.
                lRESULTADO1 = (.Item("IMP1").Total - .Item("CRED").Total)

                If lRESULTADO1 > 0 Then
                    .Item("51").Total = lRESULTADO1
                    .Item("51A").Total = 0
                ElseIf lRESULTADO1 < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = lRESULTADO1
                End If

                ' Outside month end a negative net is not paid out: 51 and 51A are cleared and
                ' CRED is set equal to IMP1, so the period nets to zero.
                If Not mPERIODO.IsMesFin And Not .Item("51A").Total = 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                    .Item("CRED").Total = .Item("IMP1").Total
                End If

                ' At month end a negative 51A is prorated by days: accumulated DVIG and SEPD plus
                ' this period's days, over the month's day count. For example −280 / 28 × (7 + 7 +
                ' 7) = −210.
                If mPERIODO.IsMesFin And .Item("51A").Total < 0 Then
                    .Item("51A").Total = .Item("51A").Total / lFactorDiasCalculo * (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + lDIASPORCOBRAR)
                End If


                ' Captured overrides work as in d_51_ISPT_Proyecta: the first nonzero capture
                ' wins, the other concept is cleared, and 51A is checked last.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax, SUBS, SUBN and CRED for the period without using accumulated values. It
    ''' projects pay by days and scales each amount back, then nets IMP1 against SUBS plus CRED into
    ''' 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            oTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim lLIMINF As Double
                Dim lCUOTA As Double
                Dim lFACTOR As Double
                Dim lISR As Double
                Dim lLIMINFS As Double
                Dim lCUOTAS As Double
                Dim lFACTORS As Double
                Dim lCRED As Double
                Dim lSUBS As Double
                Dim lRESULTADO As Double
                Dim lResultado1 As Double

                Dim lDias As Double
                Dim lFactorDiasProyecta As Double

                lFactorDiasProyecta = gPARAMS02.DiasProyecta
                ' The parameter read just above is replaced, so every projection in this method
                ' uses 30.4166 days.
                lFactorDiasProyecta = 30.4166

                ' Period days are DNOM + DPEND only; zero days makes the base 0 and every
                ' scaled-back amount 0. Example base: 3000 / 15 × 30.4166 = 6083.32.
                lDias = .Item("DNOM").Total + .Item("DPEND").Total

                ''Sueldos / dias pagados (proyecta)
                lRESULTADO = If(lDias <> 0, ((.Item("PGR1").Total) / (lDias)) * lFactorDiasProyecta, 0)
                ' The first nonzero capture replaces PGR1 and the base is recomputed from it, so
                ' captured pay is still projected.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    lRESULTADO = If(lDias <> 0, ((.Item("PGR1").Total) / (lDias)) * lFactorDiasProyecta, 0)
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    lRESULTADO = If(lDias <> 0, ((.Item("PGR1").Total) / (lDias)) * lFactorDiasProyecta, 0)
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    lRESULTADO = If(lDias <> 0, ((.Item("PGR1").Total) / (lDias)) * lFactorDiasProyecta, 0)
                End If

                Dim t113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lRESULTADO)
                Dim t114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lRESULTADO)
                Dim t115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lRESULTADO)

                'ISR
                lLIMINF = t113.LimiteInferior
                lCUOTA = t113.CuotaFija
                lFACTOR = t113.Excedente / 100
                lISR = (((lRESULTADO - lLIMINF)) * lFACTOR) + lCUOTA
                ' Brings the tax back to the period; for example a bracket tax of 600 / 30.4166 ×
                ' 15 ≈ 295.89.
                .Item("IMP1").Total = (lISR / lFactorDiasProyecta * lDias)

                ' Only IMP1 checks Capturado before its Cap1–Cap3 precedence; CRED and 51A below
                ' apply any nonzero capture regardless of the flag.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If
                lLIMINFS = t114.LimiteInferior
                lCUOTAS = t114.CuotaFija
                lFACTORS = t114.Excedente / 100
                ' SUBS uses the t114 row multiplied by both percents and by
                ' gPARAMS02.FactorSubcidio. SUBN gets the part of the same amount left after that
                ' factor, so SUBS + SUBN equals the unfactored amount scaled to the period.
                lSUBS = ((((lRESULTADO - lLIMINFS)) * lFACTOR * lFACTORS) + lCUOTAS) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = (lSUBS / lFactorDiasProyecta * lDias)
                .Item("SUBN").Total = ((((lRESULTADO - lLIMINFS)) * lFACTOR * lFACTORS) + lCUOTAS - lSUBS) / lFactorDiasProyecta * lDias

                'CREDITO AL SALARIO
                lCRED = t115.CuotaFija
                .Item("CRED").Total = (lCRED / lFactorDiasProyecta * lDias)

                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' IMP1 less SUBS and CRED. Here zero falls to the else branch, so both 51 and 51A
                ' end at 0.
                lResultado1 = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If lResultado1 > 0 Then
                    .Item("51").Total = lResultado1
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = lResultado1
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
                ' 51A takes the first nonzero capture without clearing 51, so both can hold
                ' values.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 51B from the parts of concepts 30, 21 and 29 marked Reglamento 86. For each
    ''' part, its share (amount / 365 × 30) is added to a 30-day salary, and the extra tax that
    ''' share causes is divided by the share to get a rate. That rate is then applied to the whole
    ''' amount. Special periods that are not IsEspecial2 also clear 51, 51A, IMP1 and CRED.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lPGR1_MENSUAL As Double
        Dim lPGR1_EX2130_ANUAL As Double
        Dim lPGR1_EX2130_MENSUAL As Double
        Dim lPGR1_EX2130_DIARIO As Double
        Dim lISPT_EX2130 As Double
        Dim lPGR1_29_ANUAL As Double
        Dim lPGR1_29_MENSUAL As Double
        Dim lPGR1_29_DIARIO As Double
        Dim lISPT_29 As Double
        Dim iDIAS As Integer
        Dim lPGR1_30_2130 As Double
        Dim lPGR1_21_2130 As Double
        Dim lPGR1_29_2130 As Double

        Dim lTotal30 As Double
        Dim lTotal21 As Double

        Dim oIMPUESTOS0 As New CLS_IMPUESTOS
        Dim oIMPUESTOS30_29 As New CLS_IMPUESTOS
        Dim oIMPUESTOS21_29 As New CLS_IMPUESTOS

        Try
            oCONCEPTOS = mCONCEPTOS

            iDIAS = 30
            ' Baseline pay for 30 days; for example a daily wage of 300 gives 9000.
            lPGR1_MENSUAL = (mTRABAJADOR.SueldoDiario * iDIAS)


            ' Baseline tax. Each later calculation subtracts oIMPUESTOS0.ISPT to isolate the extra
            ' tax its share adds.
            oIMPUESTOS0.CalculoReglamento113SinSubsEmp_(lPGR1_MENSUAL)

            If oCONCEPTOS.Item("30").Reglamento = 86 Then

                ' A captured 51B wins. Otherwise a captured 51D is used only when its Cap3 is 1;
                ' if not, the part from 30 stays 0.
                If oCONCEPTOS.Item("51B").Capturado Then
                    lPGR1_30_2130 = oCONCEPTOS.Item("51B").Cap1
                ElseIf oCONCEPTOS.Item("51D").Capturado Then
                    If oCONCEPTOS.Item("51D").Cap3 = 1 Then
                        lPGR1_30_2130 = oCONCEPTOS.Item("51D").Cap1
                    End If
                Else
                    ' The taxable part of 30 is its Total less its exempt EX30.
                    lPGR1_EX2130_MENSUAL = (oCONCEPTOS.Item("30").Total - oCONCEPTOS.Item("EX30").Total)


                    ' Example: 36500 taxable / 365 × 30 = 3000, added to the 9000 base. If the
                    ' extra tax is 600, the rate is 600 / 3000 = 0.2 and the part comes to 36500 ×
                    ' 0.2 = 7300.
                    lPGR1_EX2130_DIARIO = lPGR1_EX2130_MENSUAL / 365 * iDIAS

                    lPGR1_EX2130_ANUAL = lPGR1_MENSUAL + lPGR1_EX2130_DIARIO

                    oIMPUESTOS30_29.CalculoReglamento113SinSubsEmp_(lPGR1_EX2130_ANUAL)

                    lISPT_EX2130 = (oIMPUESTOS30_29.ISPT - oIMPUESTOS0.ISPT)

                    ' A zero share gives no rate, so the part is 0.
                    If lPGR1_EX2130_DIARIO <> 0 Then
                        lTotal30 = lISPT_EX2130 / lPGR1_EX2130_DIARIO
                        lPGR1_30_2130 = (lPGR1_EX2130_MENSUAL * lTotal30)
                    Else
                        lPGR1_30_2130 = 0
                    End If
                End If

            Else
                lPGR1_30_2130 = 0
            End If


            ' Concept 21 follows the same steps as 30 but has no capture checks.
            If oCONCEPTOS.Item("21").Reglamento = 86 Then

                lPGR1_EX2130_MENSUAL = (oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("EX21").Total)


                lPGR1_EX2130_DIARIO = lPGR1_EX2130_MENSUAL / 365 * iDIAS


                lPGR1_EX2130_ANUAL = lPGR1_MENSUAL + lPGR1_EX2130_DIARIO

                oIMPUESTOS21_29.CalculoReglamento113SinSubsEmp_(lPGR1_EX2130_ANUAL)

                lISPT_EX2130 = (oIMPUESTOS21_29.ISPT - oIMPUESTOS0.ISPT)

                If lPGR1_EX2130_DIARIO <> 0 Then
                    lTotal21 = lISPT_EX2130 / lPGR1_EX2130_DIARIO
                    lPGR1_21_2130 = (lPGR1_EX2130_MENSUAL * lTotal21)
                Else
                    lPGR1_21_2130 = 0
                End If
            Else
                lPGR1_21_2130 = 0
            End If

            If oCONCEPTOS.Item("29").Reglamento = 86 Then

                lPGR1_29_MENSUAL = (oCONCEPTOS.Item("29").Total)

                lPGR1_29_DIARIO = lPGR1_29_MENSUAL / 365 * iDIAS

                lPGR1_29_ANUAL = lPGR1_MENSUAL + lPGR1_29_DIARIO

                ' The object used for 21 is reused for 29. Its ISPT for 21 has already been read,
                ' so 29 must stay after 21. The full Total of 29 is used, with no exempt part
                ' subtracted.
                oIMPUESTOS21_29.CalculoReglamento113SinSubsEmp_(lPGR1_29_ANUAL)

                lISPT_29 = (oIMPUESTOS21_29.ISPT - oIMPUESTOS0.ISPT)

                If lPGR1_29_DIARIO <> 0 Then
                    lTotal21 = lISPT_29 / lPGR1_29_DIARIO
                    lPGR1_29_2130 = (lPGR1_29_MENSUAL * lTotal21)
                Else
                    lPGR1_29_2130 = 0
                End If
            Else
                lPGR1_29_2130 = 0
            End If

            ' The sum of the three parts, floored at 0, unless 51B is captured.
            If oCONCEPTOS.Item("51B").Capturado Then
                oCONCEPTOS.Item("51B").Total = oCONCEPTOS.Item("51B").Cap1
            Else
                oCONCEPTOS.Item("51B").Total = lPGR1_30_2130 + lPGR1_21_2130 + lPGR1_29_2130
                If oCONCEPTOS.Item("51B").Total < 0 Then
                    oCONCEPTOS.Item("51B").Total = 0
                End If
            End If

            ' Clears whatever those four concepts hold at this point; 51B is left as set above.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                oCONCEPTOS.Item("51A").Total = 0
                oCONCEPTOS.Item("51").Total = 0
                oCONCEPTOS.Item("IMP1").Total = 0
                oCONCEPTOS.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills 51C either from the first nonzero capture (0 if there is none) or by applying the
    ''' effective tax rate of a month's salary to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'AJUSTE ISTP PO CREDITO
        Dim Dias As Integer
        Dim SBNT As Double
        Dim porcentaje As Double = 0

        Dim Importe As Double

        Dim oIMPUESTOS As New CLS_IMPUESTOS

        Try
            Dim concepto As CLS_CONCEPTO

            concepto = mCONCEPTOS.Item("51C")


            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                ' Uses the days in the calendar month of FechaInicial. Example: 31 days × daily
                ' wage 200 = 6200; if CalculoReglamento113_ sets ISPT to 620, the rate is 0.10 and
                ' PGR3 1000 gives 100.
                Dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SBNT = mTRABAJADOR.SueldoDiario * Dias

                oIMPUESTOS.CalculoReglamento113_(SBNT)
                porcentaje = oIMPUESTOS.ISPT / SBNT

                Importe = (mCONCEPTOS.Item("PGR3").Total * porcentaje)
                concepto.Total = Importe
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51D only when captured: Cap1 if Cap3 is 0, otherwise 0.01. Cap3 = 1 is also what
    ''' d_51x_REGLAMENTO_86_ checks before taking 51D.Cap1 into 51B.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTO = mCONCEPTOS.Item("51D")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap3 = 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                Else
                    oCONCEPTO.Total = 0.01
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51B to the first nonzero of Cap1, Cap2, Cap3; when all three are zero, Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("51B").Cap1 <> 0 Then
                oCONCEPTOS.Item("51B").Total = oCONCEPTOS.Item("51B").Cap1
            ElseIf oCONCEPTOS.Item("51B").Cap2 <> 0 Then
                oCONCEPTOS.Item("51B").Total = oCONCEPTOS.Item("51B").Cap2
            ElseIf oCONCEPTOS.Item("51B").Cap3 <> 0 Then
                oCONCEPTOS.Item("51B").Total = oCONCEPTOS.Item("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        'DESCRIPCION: Aplica saldos

        'EFECTOS: $ 51C Aplica devoluciones C InhFonacot

        Try
            ' When captured, 51C takes Cap1 or 0. Otherwise each balance with ClaveConcepto "51C"
            ' adds its installment, capped at what is left, on top of the current 51C.Total.
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim oSALDO As CLS_SALDOS
                    Dim lLimite As Double
                    For Each oSALDO In mSALDOS
                        If oSALDO.ClaveConcepto = "51C" Then
                            ' Example: Saldo 500 with Descuento 200 adds 200 and leaves 300; Saldo
                            ' 150 with Descuento 200 adds 150 and leaves 0. With several matching
                            ' balances, Total collects all of them, but Saldo keeps only the last
                            ' one's remainder.
                            lLimite = (oSALDO.Saldo - oSALDO.Descuento)
                            mCONCEPTOS.Item("51C").Total += IIf(lLimite > 0, oSALDO.Descuento, oSALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(lLimite > 0, lLimite, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule for 51E; nothing is computed when all captures are
    ''' zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("51E").Cap1 <> 0 Then
                oCONCEPTOS.Item("51E").Total = oCONCEPTOS.Item("51E").Cap1
            ElseIf oCONCEPTOS.Item("51E").Cap2 <> 0 Then
                oCONCEPTOS.Item("51E").Total = oCONCEPTOS.Item("51E").Cap2
            ElseIf oCONCEPTOS.Item("51E").Cap3 <> 0 Then
                oCONCEPTOS.Item("51E").Total = oCONCEPTOS.Item("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1, even when that is 0. Exento and Gravado of 51B are cleared on
    ''' every call, captured or not.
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


End Class
