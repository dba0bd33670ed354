' Computes a worker's tax withholding concepts (IMP1, CRED, SUBS, SUBN, 51, 51A), the tax
' adjustments 51B to 51E and the concept 52 quota, all inside the shared mCONCEPTOS collection.
' Methods pass results to one another only through the Total of keyed CLS_CONCEPTO entries: PGR1
' feeds the tax projections, and the 51B and 51D captures feed the bonus rule. A captured value
' usually overrides the computed one by taking the first nonzero of Cap1, Cap2 and Cap3.
' Month-to-date figures come from AcumuladoMensual in mANUALES. Rates come from
' CLS_TABLAS_IMPUESTOS brackets, CLS_IMPUESTOS and the dbPORCIMSS table. Each method catches its
' own errors and shows them in a message box, keeping any Totals already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_RECIBOS
Imports LORVAVEX.DATOS.UTILERIAS.UTILERIAS_GENERALES

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

#Region "PROYECCIONES"

#Region "PROYECCIONES PRIMERA QUINCENA"

''' <summary>
''' Projects the period's taxable income to a full month, taxes it with the table 113 bracket and
''' takes the table 115 subsidy. It then scales both back to the days paid so far and nets them into
''' 51 (to withhold) or 51A (negative, subsidy to pay).
''' </summary>
Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Dim oTRABAJADOR As CLS_TRABAJADORc
    Try
        Dim mLI As Double
        Dim mCF As Double
        Dim mPA As Double
        Dim mImpuesto As Double
        Dim mSubsidio As Double
        Dim mPGR As Double

        oTRABAJADOR = mTRABAJADOR
        Dim mCI As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mPER As CLS_PERIODO = mPERIODO

        Dim mANUALES_CI As CLS_COLLECTION_CONCEPTOS = mANUALES
        ' Counts the periods left in the month, the current one included. With SecuenciasMes 2 and
        ' SecuenciaActual 1 this is 2. The clamp to 1 keeps the later multiplications positive
        ' when the sequence has run past the month.
        Dim mDIASDIV As Double = mPER.SecuenciasMes - mPER.SecuenciaActual + 1

        If mDIASDIV <= 0 Then mDIASDIV = 1

        Dim mDCP As Integer 'Días correspondientes al periodo
        Dim mDVAC As Double 'Días con incidencia de séptimo en el periodo
        Dim mDIASTD As Double

        mDCP = IIf(mPER.Categoria = "SEMANAL", 7, 15)
        ' Days still to be paid after this period, used to project salary. In a quincenal first
        ' half this is 2*15 - 15 = 15. At month end it is 0, so nothing is projected.
        mDVAC = IIf(mPER.IsMesFin, 0, mDIASDIV * mDCP)

        If mDVAC > 0 Then mDVAC = mDVAC - mDCP
        ' Divisor for pro-rating outside month end: remaining periods times period length, e.g.
        ' 30. Because mDIASDIV is at least 1, it is at least 7 whenever it is used.
        mDIASTD = IIf(mPER.IsMesFin, 0, mDIASDIV * mDCP)

        Dim mTDIAS As Integer = mPER.SecuenciasMes * mDCP

        Dim mDPGR As Double
        Dim mTDPGR As Integer
        ' mDPGR is the day count paid in this period. mTDPGR adds the days already accumulated in
        ' the month, and when the sum of the two is zero, IMP1 and CRED are forced to 0 below.
        mDPGR = mCI("DVIG").Total + mCI("SEPD").Total + mCI("DVAC").Total
        mTDPGR = CInt(mDPGR + mANUALES_CI("DVIG").AcumuladoMensual + mANUALES_CI("SEPD").AcumuladoMensual + mANUALES_CI("DVAC").AcumuladoMensual)

        If mCI("PGR1").Capturado Then
            mCI("PGR1").Total = mCI("PGR1").Cap1
            mPGR = mCI("PGR1").Total
        Else
            ' Monthly taxable base: this period's PGR1, plus PGR1 already accumulated in the
            ' month, plus the daily salary for the remaining days. Example: 6,000 + 0 + 400*15 =
            ' 12,000.
            mPGR = mCI("PGR1").Total + mANUALES_CI("PGR1").AcumuladoMensual + (oTRABAJADOR.SueldoDiario * mDVAC)
        End If


        ' The test is on this period's PGR1, not on the projected base. A period with no taxable
        ' income therefore gets zero tax and zero credit even if earlier periods had some.
        If (mCI("PGR1").Total > 0) Then

            Dim oTABLAS_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR)
            Dim oTABLAS_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR)
            Dim oTABLAS_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR)

            If mCI("IMP1").Capturado Then
                mCI("IMP1").Total = mCI("IMP1").Cap1
            Else

                mLI = oTABLAS_113.LimiteInferior
                mCF = oTABLAS_113.CuotaFija
                mPA = oTABLAS_113.Excedente / 100

                ' Bracket formula: excess over the lower limit times the marginal percentage, plus
                ' the fixed fee. The tables are looked up with mPGR, so the bracket matches the
                ' projected monthly amount.
                mImpuesto = (mPGR - mLI) * mPA + mCF

                If mPER.Categoria = "SEMANAL" Then
                    If mPER.IsMesFin Then
                        If mTDPGR + mDPGR = 0 Then
                            mCI("IMP1").Total = 0
                        Else
                            mCI("IMP1").Total = mImpuesto - mANUALES_CI("IMP1").AcumuladoMensual
                        End If

                    Else
                        If mTDPGR + mDPGR = 0 Then
                            mCI("IMP1").Total = 0
                        Else
                            ' Outside month end the semanal case takes the month's tax net of tax
                            ' already withheld and spreads it over the remaining days. For
                            ' example, (900 - 300) / 21 * 7 = 200.
                            mCI("IMP1").Total = (mImpuesto - mANUALES_CI("IMP1").AcumuladoMensual) / mDIASTD * mDPGR
                        End If
                    End If
                End If

                If mPER.Categoria = "QUINCENAL" Then
                    If mPER.IsMesFin Then
                        If mTDPGR + mDPGR = 0 Then
                            mCI("IMP1").Total = 0
                        Else
                            mCI("IMP1").Total = mImpuesto - mANUALES_CI("IMP1").AcumuladoMensual

                        End If
                    Else

                        If mTDPGR + mDPGR = 0 Then
                            mCI("IMP1").Total = 0
                        Else
                            ' Outside month end the quincenal case spreads the full projected tax
                            ' without subtracting accumulated IMP1. With a tax of 1,200, mDIASTD
                            ' 30 and mDPGR 15, the result is 600.
                            mCI("IMP1").Total = mImpuesto / mDIASTD * mDPGR
                        End If
                    End If
                End If

            End If


            If mCI("CRED").Capturado Then
                mCI("CRED").Total = mCI("CRED").Cap1
            Else
                mSubsidio = oTABLAS_115.CuotaFija
                If mSubsidio > 0 Then
                    If mPER.Categoria = "SEMANAL" Then
                        If mPER.IsMesFin Then
                            If mTDPGR + mDPGR = 0 Then
                                mCI("CRED").Total = 0
                            Else
                                mCI("CRED").Total = mSubsidio - mANUALES_CI("CRED").AcumuladoMensual
                            End If

                        Else
                            If mTDPGR + mDPGR = 0 Then
                                mCI("CRED").Total = 0
                            Else
                                mCI("CRED").Total = (mSubsidio - mANUALES_CI("CRED").AcumuladoMensual) / mDIASTD * mDPGR
                            End If
                        End If

                    End If

                    If mPER.Categoria = "QUINCENAL" Then
                        If mPER.IsMesFin Then
                            If mTDPGR + mDPGR = 0 Then
                                mCI("CRED").Total = 0
                            Else
                                mCI("CRED").Total = (mSubsidio) - mANUALES_CI("CRED").AcumuladoMensual
                            End If

                        Else
                            If mTDPGR + mDPGR = 0 Then
                                mCI("CRED").Total = 0
                            Else
                                mCI("CRED").Total = (mSubsidio / mDIASTD * mDPGR)
                            End If

                        End If

                    End If
                Else
                    ' When the bracket gives no subsidy, any credit already granted this month is
                    ' reversed as a negative CRED.
                    mCI("CRED").Total = 0
                    If mANUALES_CI("CRED").AcumuladoMensual > 0 Then
                        mCI("CRED").Total = mANUALES_CI("CRED").AcumuladoMensual * -1
                    End If
                End If
            End If

        Else
            mCI("IMP1").Total = 0
            mCI("CRED").Total = 0
        End If

        Dim mSueldoProy As Double

        ' The net amount is split by sign. When it is exactly zero, neither 51 nor 51A is touched,
        ' and both keep their earlier Totals.
        mSueldoProy = mCI("IMP1").Total - mCI("CRED").Total
        If mSueldoProy > 0 Then
            mCI("51").Total = mSueldoProy
            mCI("51A").Total = 0
        ElseIf mSueldoProy < 0 Then
            mCI("51").Total = 0
            mCI("51A").Total = mSueldoProy
        End If

        ' Before month end a negative net is not paid out. 51 and 51A are cleared, and CRED is
        ' capped at IMP1 so that the period nets to zero.
        If mPER.IsMesFin = False And mCI("51A").Total <> 0 Then
            mCI("51").Total = 0
            mCI("51A").Total = 0
            mCI("CRED").Total = mCI("IMP1").Total


        End If

        If mPER.IsMesFin And mCI("51A").Total < 0 Then

            ' At month end the negative balance is scaled by days worked over the month's days.
            ' With mTDIAS 30, accumulated DVIG+SEPD of 15 and mDPGR of 15, the factor is 1 and the
            ' full amount is kept.
            mCI("51A").Total = mCI("51A").Total / mTDIAS * (mANUALES_CI("DVIG").AcumuladoMensual + mANUALES_CI("SEPD").AcumuladoMensual + mDPGR)

        End If

        ' A capture of 51 wins over the computed split and clears 51A. If all three caps are zero,
        ' the computed 51 stays, but 51A is still cleared.
        If mCI("51").Capturado Then
            If mCI("51").Cap1 <> 0 Then
                mCI("51").Total = mCI("51").Cap1
            ElseIf mCI("51").Cap2 <> 0 Then
                mCI("51").Total = mCI("51").Cap2
            ElseIf mCI("51").Cap3 <> 0 Then
                mCI("51").Total = mCI("51").Cap3
            End If
            mCI("51A").Total = 0
        End If

        If mCI("51A").Capturado Then
            If mCI("51A").Cap1 <> 0 Then
                mCI("51A").Total = mCI("51A").Cap1
            ElseIf mCI("51A").Cap2 <> 0 Then
                mCI("51A").Total = mCI("51A").Cap2
            ElseIf mCI("51A").Cap3 <> 0 Then
                mCI("51A").Total = mCI("51A").Cap3
            End If
            mCI("51").Total = 0
        End If

    Catch ex As Exception
        MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
End Function

#End Region

#Region "PROYECCIONES SEGUNDA QUINCENA "

''' <summary>
''' Second-half projection: PGR1 is scaled from payroll days to a month of mTDIAS days, taxed and
''' subsidised by table, and then scaled back to payroll days.
''' </summary>
Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim oTRABAJADOR As CLS_TRABAJADORc
    Try

        Dim mLI As Double
        Dim mCF As Double
        Dim mPA As Double
        Dim mImpuesto As Double

        Dim mLISub As Double
        Dim mCFSub As Double
        Dim mPASub As Double

        Dim mSubsidio As Double
        Dim moSubsidio As Double

        oTRABAJADOR = mTRABAJADOR
        Dim mCI As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim mTDIAS As Double = gPARAMS02.DiasProyecta
        mTDIAS = 30.4166
        ' Payroll days are DNOM plus DPEND. Every later division uses this value, and with zero
        ' days the Double divisions yield Infinity or NaN instead of raising an error.
        Dim mDIASNOMINA As Double = mCI("DNOM").Total + mCI("DPEND").Total

        ' Example: a PGR1 of 7,500 over 15 days becomes 7,500 / 15 * 30.4166 = 15,208.30 as the
        ' monthly base. A captured PGR1 replaces the Total and recomputes the same way.
        Dim mPGR As Double = mCI("PGR1").Total / mDIASNOMINA * mTDIAS
        If mCI("PGR1").Cap1 <> 0 Then
            mCI("PGR1").Total = mCI("PGR1").Cap1
            mPGR = mCI("PGR1").Total / mDIASNOMINA * mTDIAS
        ElseIf mCI("PGR1").Cap2 <> 0 Then
            mCI("PGR1").Total = mCI("PGR1").Cap2
            mPGR = mCI("PGR1").Total / mDIASNOMINA * mTDIAS
        ElseIf mCI("PGR1").Cap3 <> 0 Then
            mCI("PGR1").Total = mCI("PGR1").Cap3
            mPGR = mCI("PGR1").Total / mDIASNOMINA * mTDIAS
        End If

        Dim oTABLAS_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPGR)
        Dim oTABLAS_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPGR)
        Dim oTABLAS_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPGR)

        mLI = oTABLAS_113.LimiteInferior
        mCF = oTABLAS_113.CuotaFija
        mPA = oTABLAS_113.Excedente / 100

        mImpuesto = (mPGR - mLI) * mPA + mCF
        ' The monthly tax is brought back to the period, e.g. 1,800 / 30.4166 * 15 = 887.67.
        mCI("IMP1").Total = mImpuesto / mTDIAS * mDIASNOMINA

        If mCI("IMP1").Capturado Then
            If mCI("IMP1").Cap1 <> 0 Then
                mCI("IMP1").Total = mCI("IMP1").Cap1
            ElseIf mCI("IMP1").Cap2 <> 0 Then
                mCI("IMP1").Total = mCI("IMP1").Cap2
            ElseIf mCI("IMP1").Cap3 <> 0 Then
                mCI("IMP1").Total = mCI("IMP1").Cap3
            End If
        End If

        mLISub = oTABLAS_114.LimiteInferior
        mCFSub = oTABLAS_114.CuotaFija
        mPASub = oTABLAS_114.Excedente / 100

        ' The table 114 bracket yields a subsidy amount. SUBS receives the share scaled by
        ' gPARAMS02.FactorSubcidio, SUBN receives the remainder, and both are pro-rated to payroll
        ' days like IMP1.
        moSubsidio = ((mPGR - mLISub) * mPA * mPASub + mCFSub) * gPARAMS02.FactorSubcidio
        mCI("SUBS").Total = moSubsidio / mTDIAS * mDIASNOMINA
        mCI("SUBN").Total = ((mPGR - mLISub) * mPA * mPASub + mCFSub - moSubsidio) / mTDIAS * mDIASNOMINA

        mSubsidio = oTABLAS_115.CuotaFija
        mCI("CRED").Total = mSubsidio / mTDIAS * mDIASNOMINA

        If mCI("CRED").Cap1 <> 0 Then
            mCI("CRED").Total = mCI("CRED").Cap1
        ElseIf mCI("CRED").Cap2 <> 0 Then
            mCI("CRED").Total = mCI("CRED").Cap2
        ElseIf mCI("CRED").Cap3 <> 0 Then
            mCI("CRED").Total = mCI("CRED").Cap3
        End If

        ' Both SUBS and CRED reduce the tax here. A result of zero or less goes entirely to 51A,
        ' so a zero net clears both concepts.
        Dim mPagar As Double = mCI("IMP1").Total - (mCI("SUBS").Total + mCI("CRED").Total)
        If mPagar > 0 Then
            mCI("51").Total = mPagar
            mCI("51A").Total = 0
        Else
            mCI("51").Total = 0
            mCI("51A").Total = mPagar
        End If


        If mCI("51").Capturado Then
            If mCI("51").Cap1 <> 0 Then
                mCI("51").Total = mCI("51").Cap1
            ElseIf mCI("51").Cap2 <> 0 Then
                mCI("51").Total = mCI("51").Cap2
            ElseIf mCI("51").Cap3 <> 0 Then
                mCI("51").Total = mCI("51").Cap3
            End If

        End If

        ' Unlike 51, the 51A override checks only the capture values and not the Capturado flag. A
        ' captured 51 also does not clear 51A here.
        If mCI("51A").Cap1 <> 0 Then
            mCI("51A").Total = mCI("51A").Cap1
        ElseIf mCI("51A").Cap2 <> 0 Then
            mCI("51A").Total = mCI("51A").Cap2
        ElseIf mCI("51A").Cap3 <> 0 Then
            mCI("51A").Total = mCI("51A").Cap3
        End If

    Catch ex As Exception
        MessageBox.Show("d_51_ISPT_SA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try

End Function

#End Region



#End Region

#Region "REGLAMENTOS"

''' <summary>
''' Computes the tax on bonus concepts 30 and 21 under rule 86 into 51B. Each bonus is annualised
''' into a monthly slice, and the extra tax that slice causes on top of a 30-day salary gives a rate
''' for the whole taxable amount.
''' </summary>
Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'VENTA
    Dim oImpuestosActual As New CLS_IMPUESTOS
    Dim oImpuestosConIncap As New CLS_IMPUESTOS
    Dim oImpuestos As New CLS_IMPUESTOS
    Try
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim mDiasMes As Integer = 30
        Dim mSueldoDiario As Double = mTRABAJADOR.SueldoDiario

        Dim mSueldoMensual As Double
        mSueldoMensual = mSueldoDiario * mDiasMes
        ' Baseline tax on 30 days of the daily salary. Both bonus computations subtract this value
        ' to isolate the marginal tax.
        oImpuestosActual.CalculoReglamento113SinSubsEmp_(mSueldoMensual)

        Dim mConcepto30 As Double
        Dim mAguinaldoMensual As Double
        Dim mAguinaldoISR As Double
        Dim mSueldoISRMensual As Double
        Dim mIncap30 As Double

        If oCONCEPTOS("30").Reglamento = 86 Then
            ' A captured 51B supplies the bonus tax directly. A captured 51D is used only when its
            ' Cap3 is 1, which is the case d_51D_AjusteAnualIspt marks with 0.01. A 51D captured
            ' with any other Cap3 leaves the concept 30 tax at 0.
            If oCONCEPTOS("51B").Capturado Then
                mAguinaldoISR = oCONCEPTOS("51B").Cap1
            ElseIf oCONCEPTOS("51D").Capturado Then
                If oCONCEPTOS("51D").Cap3 = 1 Then
                    mAguinaldoISR = oCONCEPTOS("51D").Cap1
                End If
            Else
                ' Worked example: daily salary 300 gives a monthly salary of 9,000. A bonus of
                ' 6,000 with 1,000 exempt leaves 5,000, whose slice is 5,000/365*30 = 410.96. If
                ' the tax rises by 80, the rate is 0.1947 and the tax on the bonus is 973.40.
                mConcepto30 = oCONCEPTOS("30").Total - oCONCEPTOS("EX30").Total
                mAguinaldoMensual = (mConcepto30 / 365) * mDiasMes
                mSueldoISRMensual = mSueldoMensual + mAguinaldoMensual
                oImpuestosConIncap.CalculoReglamento113SinSubsEmp_(mSueldoISRMensual)
                mIncap30 = oImpuestosConIncap.ISPT - oImpuestosActual.ISPT
                If mAguinaldoMensual <> 0 Then
                    Dim mFactor30 As Double = mIncap30 / mAguinaldoMensual
                    mAguinaldoISR = (mConcepto30 * mFactor30)
                Else
                    mAguinaldoISR = 0
                End If

            End If
        Else
            mAguinaldoISR = 0
        End If

        Dim mIncap21 As Double
        Dim mAguinaldo21 As Double
        Dim mAguinaldoMensual21 As Double
        Dim mSueldoMensual21 As Double
        ' Concept 21 is handled the same way with its own exempt part EX21. The captures of 51B
        ' and 51D do not affect it, and its tax is added to 51B.
        If oCONCEPTOS("21").Reglamento = 86 Then
            Dim mConcepto21 As Double = oCONCEPTOS("21").Total - oCONCEPTOS("EX21").Total
            mAguinaldoMensual21 = (mConcepto21 / 365) * mDiasMes
            mSueldoMensual21 = mSueldoMensual + mAguinaldoMensual21
            oImpuestos.CalculoReglamento113SinSubsEmp_(mSueldoMensual21)
            mIncap21 = oImpuestos.ISPT - oImpuestosActual.ISPT
            If mAguinaldoMensual21 <> 0 Then
                Dim mFactor21 As Double = mIncap21 / mAguinaldoMensual21
                mAguinaldo21 = (mConcepto21 * mFactor21)
            Else
                mAguinaldo21 = 0
            End If
        Else
            mAguinaldo21 = 0
        End If

        oCONCEPTOS("51B").Total = mAguinaldoISR + mAguinaldo21

        ' In a special period that is not IsEspecial2, the regular tax concepts are cleared, so
        ' 51B is the only tax withheld.
        If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
            oCONCEPTOS("51A").Total = 0
            oCONCEPTOS("51").Total = 0
            oCONCEPTOS("IMP1").Total = 0
            oCONCEPTOS("CRED").Total = 0
        End If

    Catch ex As Exception
        MessageBox.Show("CLS_ALMEVEL.d__REGLAMENTO_86_ : " & ex.Message)
    End Try
End Function

''' <summary>
''' Rule 79 tax for concept 51C: the effective tax rate of one month's salary is applied to the
''' prorated amount in PGR3. A capture takes the first nonzero cap, or 0 when all three caps are
''' zero.
''' </summary>
Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) 'VENTA
    Dim mTasaISR As Double = 0
    Dim oImpuestos As New CLS_IMPUESTOS
    Try
        Dim oCI As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")

        If oCONCEPTO.Capturado Then
            If oCONCEPTO.Cap1 <> 0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap1
            ElseIf oCONCEPTO.Cap2 <> 0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap2
            ElseIf oCONCEPTO.Cap3 <> 0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap3
            Else
                oCONCEPTO.Total = 0
            End If
        Else

            ' The month length comes from the period's start date, so the base uses 28 to 31 days
            ' instead of the fixed 30 used by rule 86.
            Dim mDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim mSueldoMensual As Double = mTRABAJADOR.SueldoDiario * mDiasMes
            oImpuestos.CalculoReglamento113_(mSueldoMensual)
            ' Effective rate = tax / salary. Example: 400 * 31 = 12,400 with a tax of 1,500 gives
            ' 0.121, and a PGR3 of 2,000 then gives a 51C of 241.94.
            mTasaISR = oImpuestos.ISPT / mSueldoMensual

            Dim mProrratear As Double = oCI("PGR3").Total
            Dim mISR As Double = (mProrratear * mTasaISR)

            oCONCEPTO.Total = mISR

        End If

    Catch ex As Exception
        MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
    End Try
End Function

#End Region

#Region "AJUSTES"

''' <summary>
''' Only a captured 51D is set. Cap3 = 0 takes Cap1 as the adjustment amount. Any other Cap3 sets
''' the token value 0.01, and d_51x_REGLAMENTO_86_ then reads Cap1 as the bonus tax.
''' </summary>
Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)  'VENTA SE MUEVE ANUALES EN MES
    Try
        Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
        If oCONCEPTO.Capturado Then
            If oCONCEPTO.Cap3 = 0 Then 'Normal
                oCONCEPTO.Total = oCONCEPTO.Cap1
            Else 'AnualMensual
                oCONCEPTO.Total = 0.01
            End If
        End If
    Catch ex As Exception
        MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
    End Try

End Function

#End Region

''' <summary>
''' Applies the first nonzero capture of 51B. Otherwise it leaves the Total from
''' d_51x_REGLAMENTO_86_ or earlier steps unchanged.
''' </summary>
Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
        Dim mCI As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        If mCI("51B").Cap1 <> 0 Then
            mCI("51B").Total = mCI("51B").Cap1
        ElseIf mCI("51B").Cap2 <> 0 Then
            mCI("51B").Total = mCI("51B").Cap2
        ElseIf mCI("51B").Cap3 <> 0 Then
            mCI("51B").Total = mCI("51B").Cap3
        End If
    Catch ex As Exception
        MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
    End Try
End Function

''' <summary>
''' Sets 51C from balances, the same concept that d_51xx_REGLAMENTO_79_ assigns. This method adds to
''' whatever Total is already present.
''' </summary>
Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
    Try

        Dim mSaldoI As Double

        If mCONCEPTOS("51C").Capturado Then
            ' Only Cap1 counts for a captured 51C, and Cap2 and Cap3 are ignored here.
            If mCONCEPTOS("51C").Cap1 <> 0 Then
                mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
            Else
                mCONCEPTOS("51C").Total = 0
            End If
        Else

            Dim oSaldo As CLS_SALDOS
            If mSALDOS IsNot Nothing Then

                For Each oSaldo In mSALDOS
                    If oSaldo.ClaveConcepto = "51C" Then
                        ' Each matching balance row contributes its instalment, capped at what
                        ' remains. Saldo 500 with Descuento 200 adds 200 and leaves 300. Saldo 150
                        ' with Descuento 200 adds 150 and leaves 0. With several rows the Totals
                        ' add up, but Saldo keeps only the last row's remainder.
                        mSaldoI = oSaldo.Saldo - oSaldo.Descuento
                        mCONCEPTOS("51C").Total += IIf(mSaldoI > 0, oSaldo.Descuento, oSaldo.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(mSaldoI > 0, mSaldoI, 0)
                    End If
                Next
            End If
        End If
    Catch ex As Exception
        MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
    End Try
End Function

''' <summary>
''' Applies the first nonzero capture of 51E. Otherwise it leaves the Total unchanged.
''' </summary>
Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
        Dim mCi As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        If mCi("51E").Cap1 <> 0 Then
            mCi("51E").Total = mCi("51E").Cap1
        ElseIf mCi("51E").Cap2 <> 0 Then
            mCi("51E").Total = mCi("51E").Cap2
        ElseIf mCi("51E").Cap3 <> 0 Then
            mCi("51E").Total = mCi("51E").Cap3
        End If
    Catch ex As Exception
        MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
    End Try
End Function

''' <summary>
''' Computes the concept 52 quota as the sum of five rate components. Each component is daily
''' integrated salary times a rate from the newest dbPORCIMSS row, times a day count.
''' </summary>
Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'VENTA SE MUEVE ANUALES EN MES
    Try
        Dim oCI As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oP As CLS_PERIODO = mPERIODO
        Dim oT As CLS_TRABAJADORc = mTRABAJADOR
        Dim aCI As CLS_COLLECTION_CONCEPTOS = mANUALES

        Dim mSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
        Dim mLimSalarioMin As Double = GetSalarioMinimo_(oT, oP)
        Dim mDiasDelMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
        Dim mDIAS_PREVIOS As Integer = aCI("DAUS").AcumuladoMensual

        ' Month-to-date DAUS net of incapacity and absence days. Seven days are subtracted when at
        ' least seven remain, and the count is 0 otherwise.
        mDIAS_PREVIOS = mDIAS_PREVIOS - (aCI("DINCAP").AcumuladoMensual + aCI("DIASM").AcumuladoMensual + aCI("DIAST").AcumuladoMensual)
        Dim mDiasPrevios As Integer
        If mDIAS_PREVIOS >= 7 Then
            mDIAS_PREVIOS = mDIAS_PREVIOS - 7
        Else
            mDIAS_PREVIOS = 0
        End If

        Dim mDIAS_ACTUALES As Integer = oCI("DAUS").Total
        mDIAS_ACTUALES = mDIAS_ACTUALES - (oCI("DINCAP").Total + oCI("DIASM").Total + oCI("DIAST").Total)

        Dim mDIAS_COTIZADOS As Integer
        mDIAS_COTIZADOS = mDIAS_PREVIOS + mDIAS_ACTUALES
        mDIAS_COTIZADOS = IIf(mDIAS_COTIZADOS < 0, 0, mDIAS_COTIZADOS)

        Dim mDCP As Integer = oCI("DVIG").Total + oCI("DVAC").Total + oCI("DPEND").Total + oCI("DIASC").Total + oCI("SEPD").Total + oCI("DPXP").Total

        Dim mDP As Integer = 0
        ' An extra day is counted only in a 31-day month, at the end of a quincenal month, for a
        ' worker type starting with "C", and when gPARAMS02.PagoConfianza is set.
        If mDiasDelMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(oT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
            mDP = 1
        End If

        Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("52")

        ' The first three day counts add this period's net DAUS figure to the period days before
        ' subtracting incapacity and absences. The last two subtract from the period days alone.
        ' With DVIG 15, DAUS 2 and no incapacity, the results are 17 and 15.
        Dim mDIASMINUS As Integer = mDCP + mDIAS_ACTUALES - (oCI("DINCAP").Total + oCI("DIASM").Total + oCI("DIAST").Total)
        Dim mDIASMINUS2 As Integer = mDCP + mDIAS_ACTUALES - (oCI("DINCAP").Total + oCI("DIASM").Total + oCI("DIAST").Total)
        Dim mDIASMINUS3 As Integer = mDCP + mDIAS_ACTUALES - (oCI("DINCAP").Total + oCI("DIASM").Total + oCI("DIAST").Total)
        Dim mDIASMINUS4 As Integer = mDCP - (oCI("DINCAP").Total + oCI("DIASM").Total + oCI("DIAST").Total)
        Dim mDIASMINUS5 As Integer = mDCP - (oCI("DINCAP").Total + oCI("DIASM").Total + oCI("DIAST").Total)

        If oCONCEPTO.Capturado Then

            If oCONCEPTO.Cap1 <> 0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap1
                ' A captured quota is not added to DNOM, which d_51_ISPT_SA_ counts as
                ' payroll days.
            ElseIf oCONCEPTO.Cap2 <> 0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap2
            ElseIf oCONCEPTO.Cap3 <> 0 Then
                oCONCEPTO.Total = oCONCEPTO.Cap3
            Else
                oCONCEPTO.Total = 0
            End If

            ' A captured quota returns here, before the minimum-wage test and the rate lookup.
            Exit Function
        End If

        ' Below the minimum wage scaled by 1.0452, the quota is 0 and 52A is left as it was.
        If oT.SueldoIntegrado < (mSalarioMinimo * 1.0452) Then
            oCI("52").Total = 0
            Exit Function
        End If

        Dim mD30 As Double = (((oCI("DVAC").Total * oCI("21").Total) + oCI("30").Total) / 365)
        Dim mD45 As Double = (oCI("10").Total + oCI("19").Total + oCI("18").Total + oCI("17").Total + oCI("45").Total) / mDCP

        Dim mSUELDO_DIARIO_ACTUAL As Double = oT.SueldoIntegrado

        ' Rows dated up to now, newest first, so mDatos(0) holds the current rates. If no row
        ' matches, every rate and day multiple stays 0 and all components come out 0.
        Dim mSQL As String = ("FECHA<='" & Now & "'")
        Dim mDatos() As DataRow = dbPORCIMSS.Select(mSQL, "FECHA DESC")
        Dim mPorcIMSSValeEGM As Double
        Dim mPorcIMSSValePD As Double
        Dim mPorcIMSSValeCV As Double
        Dim mPorcIMSSTopeValePD As Double
        Dim mPorcIMSSTopeValeCV As Double
        Dim mDiasTasaPrima As Integer
        Dim mDiasTopePrima As Integer

        Dim mCuotaSueldos As Double
        Dim mCuotaMensual As Double
        Dim mCuotaMensualCV As Double
        Dim mCuotaProyectado As Double
        Dim mCuotaExedentes As Double

        If mDatos.Length > 0 Then
            Dim FilaDatos As DataRow = mDatos(0)

            mPorcIMSSValeEGM = IIf(Not (IsDBNull(FilaDatos.Item("cpt"))), FilaDatos.Item("cpt"), 0)
            mPorcIMSSValePD = IIf(Not (IsDBNull(FilaDatos.Item("pdt"))), FilaDatos.Item("pdt"), 0)
            mPorcIMSSValeCV = IIf(Not (IsDBNull(FilaDatos.Item("crpt"))), FilaDatos.Item("crpt"), 0)
            mPorcIMSSTopeValePD = IIf(Not (IsDBNull(FilaDatos.Item("ivt"))), FilaDatos.Item("ivt"), 0)
            mPorcIMSSTopeValeCV = IIf(Not (IsDBNull(FilaDatos.Item("cvt"))), FilaDatos.Item("cvt"), 0)
            mDiasTasaPrima = CInt(IIf(Not (IsDBNull(FilaDatos.Item("cvst"))), FilaDatos.Item("cvst"), 0))
            mDiasTopePrima = CInt(IIf(Not (IsDBNull(FilaDatos.Item("ivst"))), FilaDatos.Item("ivst"), 0))

        End If

        Dim mDCPLocal As Integer = oCI("DVIG").Total + oCI("DVAC").Total + oCI("DPEND").Total + oCI("DIASC").Total + oCI("SEPD").Total + mDP + oCI("DPXP").Total
        'Suma de días incapacidad y faltas totales
        Dim mDInFaTotal As Integer = oCI("DINCAP").Total + oCI("DIASM").Total + oCI("DIAST").Total

        If oP.Categoria = "QUINCENAL" And mDInFaTotal >= 15 Then 'Y CUANDO SEAN MÁS DE 15 FALTAS O INCAPACIDADES
            mDCPLocal = mDCPLocal - mDP
        End If

        Dim mDInTotal As Integer = oCI("DAUS").Total - mDInFaTotal

        mDCPLocal = IIf(mDCPLocal <= 0, 0, mDCPLocal)
        mDInFaTotal = IIf(mDInFaTotal <= 0, 0, mDInFaTotal)
        mDInTotal = IIf(mDInTotal <= 0, 0, mDInTotal)

        If mDCPLocal < (mDInFaTotal + mDInTotal) Then mDInFaTotal = 0

        ' The first component applies only to salary above three minimum wages. Example:
        ' integrated salary 500 with a minimum of 100 leaves an excess of 200 per day, which is
        ' floored at zero when the salary is lower.
        mCuotaSueldos = ((mSUELDO_DIARIO_ACTUAL - (mSalarioMinimo * 3)) * (mPorcIMSSValeEGM / 100)) * mDIASMINUS
        If mCuotaSueldos < 0 Then mCuotaSueldos = 0

        mCuotaMensual = mSUELDO_DIARIO_ACTUAL * (mPorcIMSSValePD / 100) * mDIASMINUS2

        mCuotaMensualCV = mSUELDO_DIARIO_ACTUAL * (mPorcIMSSValeCV / 100) * mDIASMINUS3

        ' Salary for the third component is capped at mDiasTopePrima minimum wages. With a minimum
        ' of 100 and a multiple of 25, a salary of 3,000 is taxed as 2,500.
        If oT.SueldoIntegrado >= (mDiasTopePrima * mSalarioMinimo) Then
            mCuotaProyectado = mSalarioMinimo * mDiasTopePrima * (mPorcIMSSTopeValePD / 100) * mDIASMINUS4
        Else
            mCuotaProyectado = oT.SueldoIntegrado * (mPorcIMSSTopeValePD / 100) * mDIASMINUS4
        End If

        ' The fifth component uses the same cap, with mDiasTasaPrima as the multiple and the cvt
        ' rate.
        If oT.SueldoIntegrado >= (mDiasTasaPrima * mSalarioMinimo) Then
            mCuotaExedentes = mSalarioMinimo * mDiasTasaPrima * (mPorcIMSSTopeValeCV / 100) * mDIASMINUS5
        Else
            mCuotaExedentes = (oT.SueldoIntegrado) * (mPorcIMSSTopeValeCV / 100) * mDIASMINUS5
        End If

        If mCuotaSueldos < 0 Then mCuotaSueldos = 0
        ' Sum of the five components. 52A is always cleared when the quota is computed here.
        oCI("52").Total = mCuotaSueldos + mCuotaMensual + mCuotaMensualCV + mCuotaProyectado + mCuotaExedentes
        oCI("52A").Total = 0

    Catch ex As Exception
        MessageBox.Show("d_52_IMSS_ : " & ex.Message)
    End Try
End Function

End Class
