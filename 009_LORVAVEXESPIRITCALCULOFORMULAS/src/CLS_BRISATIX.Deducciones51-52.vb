' Computes payroll deduction amounts for concepts 51, 51A, 51B, 51C, 51D, 51E and 52, writing each
' result into the Total of concept objects inside the passed collections rather than returning it.
' The 51 methods look up bracket rows from CLS_TABLAS_IMPUESTOS or call CLS_IMPUESTOS and apply
' lower limit, fixed fee and percentage on excess to a base built from PGR1 and other totals. A
' net positive result goes to 51, a negative one to 51A. Captured values Cap1, Cap2, Cap3 (first
' nonzero wins) can then replace computed totals. Methods share the concept collection, so
' d_51x_REGLAMENTO_86_ zeroes 51, 51A, IMP1 and CRED for special periods, clearing whatever the 51
' methods wrote if they ran before it.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_BRISATIX : Implements I_FORMULARIO


        Public Overridable Function d_51_ISPT_ProporcionInversa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
            'DE LOS CLASICOS
            Dim mrTRABAJADOR As CLS_TRABAJADORc
            ' Works out this period's share of a month-level ISPT. It projects the month's PGR1
            ' (earned so far plus daily wage for the days still to come) and runs it through
            ' bracket rows 113 and 115. On non-final periods it keeps the difference from the
            ' amount on the base earned so far; on the final period it keeps the difference from
            ' what IMP1 and CRED already accumulated. It writes IMP1, CRED and SUBS, then nets
            ' them into 51 or 51A. Any exception leaves earlier writes in place.
            Try
                mrTRABAJADOR = mTRABAJADOR
                Dim mcConceptos = mCONCEPTOS
                Dim mrPERIODO As CLS_PERIODO = mPERIODO
                Dim mcConceptosAnual = mANUALES
                Dim mLimiteInferior As Double, mCuotaFija As Double, mIva As Double, mIsptGrabado As Double, mCreditoEmpleo As Double, mExcedente As Double, mIsptFinal As Double, mCreditoEmpleoFinal As Double
                Dim mSubsidioEmpleoFinal As Double, mIsptAPagar As Double, mIsptRetenido As Double, mCreditoEmpleoRetenido As Double, mIsptBrutoAPagar As Double, mRetencionpropiedentes As Double
                Dim mrREGLAMENTO113 As CLS_TABLAS_IMPUESTOS, mrREGLAMENTO114 As CLS_TABLAS_IMPUESTOS, mrREGLAMENTO115 As CLS_TABLAS_IMPUESTOS
                Dim mSubsidioEmpleoRetenidoSinSubsidio114 As Double
                ' Counts the current sequence as remaining: with SecuenciasMes 4 and
                ' SecuenciaActual 2 this gives 3. The clamp below keeps it at least 1 when the
                ' period runs past the month's count.
                Dim mSemanasFaltantes As Integer = mrPERIODO.SecuenciasMes - mrPERIODO.SecuenciaActual + 1
                Dim mDiasTrabajados As Integer = mcConceptos("DVIG").Total + mcConceptos("SEPD").Total + mcConceptos("DVAC").Total
                Dim mDiasTrabajadosSubsidioIsptAnual As Integer = mDiasTrabajados + mcConceptosAnual("DVIG").AcumuladoMensual + mcConceptosAnual("SEPD").AcumuladoMensual + mcConceptosAnual("DVAC").AcumuladoMensual
                Dim mDiasTrabajadosSubsidioIsptAnualAcuMensual As Integer = mcConceptosAnual("DVIG").AcumuladoMensual + mcConceptosAnual("SEPD").AcumuladoMensual + mcConceptosAnual("DVAC").AcumuladoMensual
                If mSemanasFaltantes <= 0 Then
                    mSemanasFaltantes = 1
                End If

                ' Any category other than "SEMANAL" is treated as 15 days per sequence.
                Dim mDiasSemana As Integer = IIf(mrPERIODO.Categoria = "SEMANAL", 7, 15)
                ' On the month-end period no days are projected, so the base below is only what
                ' was actually earned. Example: weekly with 3 sequences left gives 21 projected
                ' days.
                Dim mDiasFaltantes As Integer = IIf(mrPERIODO.IsMesFin, 0, mSemanasFaltantes * mDiasSemana)
                ' Nominal month length used as the divisor in every day proration in this method,
                ' e.g. 4 weekly sequences give 28. SecuenciasMes must be nonzero for those
                ' prorations to give finite values.
                Dim mDiasMes As Integer = mrPERIODO.SecuenciasMes * mDiasSemana
                Dim mSubsidioEmpleoRetenidoSinSubsidio As Double

                ' Projected monthly base. Example: PGR1 this period 2,000, accumulated 3,000,
                ' SueldoDiario 300 and 14 projected days give 5,000 + 4,200 = 9,200.
                Dim mBaseGravadaSubsidio As Double = mcConceptos("PGR1").Total + mcConceptosAnual("PGR1").AcumuladoMensual + (mrTRABAJADOR.SueldoDiario * mDiasFaltantes)

                'ISPT **************************************************************************************
                Dim mBaseAcumulada As Double = mcConceptos("PGR1").Total + mcConceptosAnual("PGR1").AcumuladoMensual

                Dim mbISPTAcu As Boolean = False

                ' When nothing is earned in PGR1 this period, the else branch sets IMP1, CRED and
                ' SUBS to zero and skips the bracket work.
                If mcConceptos("PGR1").Total > 0.0# Then

                    ' Every row is looked up with the same projected base. Only 113 (bracket) and
                    ' 115 (its CuotaFija used as credit) feed results.
                    mrREGLAMENTO113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravadaSubsidio)
                    mrREGLAMENTO114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravadaSubsidio)
                    mrREGLAMENTO115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravadaSubsidio)

                    mLimiteInferior = mrREGLAMENTO113.LimiteInferior
                    mCuotaFija = mrREGLAMENTO113.CuotaFija
                    mExcedente = mrREGLAMENTO113.Excedente / 100.0#

                    ' Bracket formula with Excedente stored as a percentage. Example: base 9,200
                    ' in a row with limit 8,000, rate 10 and fee 500 gives 1,200 × 0.10 + 500 =
                    ' 620.
                    mIsptFinal = (mBaseGravadaSubsidio - mLimiteInferior) * mExcedente + mCuotaFija

                    mCreditoEmpleoFinal = mrREGLAMENTO115.CuotaFija

                    mIsptBrutoAPagar = mIsptFinal - mCreditoEmpleoFinal

                    Dim mImpuesto1 As Double = mcConceptosAnual("IMP1").AcumuladoMensual
                    Dim mCredito As Double = mcConceptosAnual("CRED").AcumuladoMensual

                    If mIsptBrutoAPagar > 0.0# Then
                        mbISPTAcu = True
                    End If

                    ' Before month end, the retained amount is the projected-month bracket amount
                    ' minus the bracket amount on the base earned so far. The credit is split the
                    ' same way. At month end the projection equals the real month, so earlier
                    ' periods' accumulated IMP1 and CRED are subtracted instead.
                    If Not mrPERIODO.IsMesFin Then
                        mrREGLAMENTO113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseAcumulada)
                        mrREGLAMENTO114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseAcumulada)
                        mrREGLAMENTO115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseAcumulada)

                        mLimiteInferior = mrREGLAMENTO113.LimiteInferior
                        mCuotaFija = mrREGLAMENTO113.CuotaFija
                        mExcedente = mrREGLAMENTO113.Excedente / 100.0#

                        mIsptAPagar = (mBaseAcumulada - mLimiteInferior) * mExcedente + mCuotaFija

                        mSubsidioEmpleoRetenidoSinSubsidio114 = mrREGLAMENTO115.CuotaFija

                        mIsptRetenido = mIsptFinal - mIsptAPagar

                        mCreditoEmpleoRetenido = mCreditoEmpleoFinal - mSubsidioEmpleoRetenidoSinSubsidio114
                    Else
                        mIsptRetenido = mIsptFinal - mcConceptosAnual("IMP1").AcumuladoMensual
                        mCreditoEmpleoRetenido = mCreditoEmpleoFinal - mcConceptosAnual("CRED").AcumuladoMensual

                    End If

                    ' SUBS is always zero in this method. IMP1 and CRED may still be replaced by
                    ' captured values just below.
                    mcConceptos("IMP1").Total = mIsptRetenido
                    mcConceptos("CRED").Total = mCreditoEmpleoRetenido
                    mcConceptos("SUBS").Total = 0.0#

                    ' IMP1 is replaced only when flagged Capturado. CRED below is replaced by any
                    ' nonzero Cap, whatever its Capturado flag says.
                    If mcConceptos("IMP1").Capturado Then
                        If mcConceptos("IMP1").Cap1 <> 0.0# Then
                            mcConceptos("IMP1").Total = mcConceptos("IMP1").Cap1
                        ElseIf mcConceptos("IMP1").Cap2 <> 0.0# Then
                            mcConceptos("IMP1").Total = mcConceptos("IMP1").Cap2
                        ElseIf mcConceptos("IMP1").Cap3 <> 0.0# Then
                            mcConceptos("IMP1").Total = mcConceptos("IMP1").Cap3
                        End If
                    End If

                    If mcConceptos("CRED").Cap1 <> 0.0# Then
                        mcConceptos("CRED").Total = mcConceptos("CRED").Cap1
                    ElseIf mcConceptos("CRED").Cap2 <> 0.0# Then
                        mcConceptos("CRED").Total = mcConceptos("CRED").Cap2
                    ElseIf mcConceptos("CRED").Cap3 <> 0.0# Then
                        mcConceptos("CRED").Total = mcConceptos("CRED").Cap3
                    End If

                Else
                    mcConceptos("IMP1").Total = 0.0#
                    mcConceptos("CRED").Total = 0.0#
                    mcConceptos("SUBS").Total = 0.0#
                End If

                ' ***************** PROPORCIONALIZACION ******************* ***////
                If mDiasTrabajadosSubsidioIsptAnualAcuMensual = 0 Then
                    mcConceptos("IMP1").Total = (mcConceptos("IMP1").Total / mDiasMes) * mDiasTrabajados
                    mcConceptos("CRED").Total = (mcConceptos("CRED").Total / mDiasMes) * mDiasTrabajados
                End If

                ' Net amount that decides between 51 (positive) and 51A (negative). When it is
                ' exactly zero neither branch runs, so 51 and 51A keep whatever totals they
                ' already held.
                Dim mImpuesto As Double = mcConceptos("IMP1").Total - mcConceptos("CRED").Total

                If mImpuesto > 0.0# Then

                    ' Only the month-end period is adjusted. For TipoNomina "6" the net is
                    ' prorated by days. Otherwise, if either accumulated 51 or 51A is zero,
                    ' accumulated 51A is subtracted; when both are nonzero the net is left as is.
                    If mrPERIODO.IsMesFin Then
                        If mrPERIODO.TipoNomina.ToString.Trim() <> "6" Then
                            If Not mcConceptosAnual("51").AcumuladoMensual = 0.0# And _
                                Not mcConceptosAnual("51A").AcumuladoMensual = 0.0# Then
                                mImpuesto = mImpuesto
                            Else
                                mImpuesto -= mcConceptosAnual("51A").AcumuladoMensual
                            End If
                        Else
                            mImpuesto = (mImpuesto / mDiasMes) * mDiasTrabajados
                        End If

                    End If

                    mcConceptos("51").Total = mImpuesto
                    mcConceptos("51A").Total = 0.0#
                ElseIf mImpuesto < 0.0# Then
                    ' Negative net at month end. If the projected amount was positive (mbISPTAcu),
                    ' it is kept, or prorated for TipoNomina "6". If not, accumulated 51 is
                    ' subtracted, unless both accumulated 51 and 51A are nonzero for types other
                    ' than "6". For "6" it is always subtracted and then prorated.
                    If (mrPERIODO.IsMesFin) Then
                        If mbISPTAcu Then
                            If (mrPERIODO.TipoNomina.ToString.Trim() <> "6") Then
                                mImpuesto = mImpuesto

                            Else
                                mImpuesto = (mImpuesto / mDiasMes) * mDiasTrabajados
                            End If
                        Else
                            If mrPERIODO.TipoNomina.ToString.Trim() <> "6" Then
                                If Not mcConceptosAnual("51").AcumuladoMensual = 0.0# And _
                            Not mcConceptosAnual("51A").AcumuladoMensual = 0.0# Then
                                    mImpuesto = mImpuesto
                                Else
                                    mImpuesto -= mcConceptosAnual("51").AcumuladoMensual
                                End If
                            Else
                                mImpuesto -= mcConceptosAnual("51").AcumuladoMensual
                                mImpuesto = (mImpuesto / mDiasMes) * mDiasTrabajados
                            End If

                        End If

                    End If

                    mcConceptos("51").Total = 0.0#
                    ' The negative amount is stored as a negative 51A Total.
                    mcConceptos("51A").Total = mImpuesto

                End If

                ' A captured 51 wins and clears 51A. A captured 51A, checked next, wins and clears
                ' 51, so when both are captured 51A prevails.
                If mcConceptos("51").Capturado Then
                    If mcConceptos("51").Cap1 <> 0.0# Then
                        mcConceptos("51").Total = mcConceptos("51").Cap1
                    ElseIf mcConceptos("51").Cap2 <> 0.0# Then
                        mcConceptos("51").Total = mcConceptos("51").Cap2
                    ElseIf mcConceptos("51").Cap3 <> 0.0# Then
                        mcConceptos("51").Total = mcConceptos("51").Cap3
                    End If
                    mcConceptos("51A").Total = 0.0#
                End If

                If mcConceptos("51A").Capturado Then
                    If mcConceptos("51A").Cap1 <> 0.0# Then
                        mcConceptos("51A").Total = mcConceptos("51A").Cap1
                    ElseIf mcConceptos("51A").Cap2 <> 0.0# Then
                        mcConceptos("51A").Total = mcConceptos("51A").Cap2
                    ElseIf mcConceptos("51A").Cap3 <> 0.0# Then
                        mcConceptos("51A").Total = mcConceptos("51A").Cap3
                    End If
                    mcConceptos("51").Total = 0.0#
                End If

                ' Runs after 51 and 51A have been derived. A captured IMP1 or CRED is reset to
                ' Cap1 alone, dropping any Cap2/Cap3 pick and the proration above, but 51 keeps
                ' the value computed from the earlier figures.
                If mcConceptos("IMP1").Capturado Then
                    mcConceptos("IMP1").Total() = mcConceptos("IMP1").Cap1

                End If

                If mcConceptos("CRED").Capturado Then
                    mcConceptos("CRED").Total() = mcConceptos("CRED").Cap1

                End If

            Catch ex As Exception
                ' The message carries the worker's Clave, so the failing worker can be identified
                ' in a batch run.
                MessageBox.Show("d_51_ISPT_ProporcionInversa (" & mrTRABAJADOR.Clave.Trim() & "): " & ex.Message)
            End Try
        End Function

        'ISPT
        Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim mrTRABAJADOR As CLS_TRABAJADORc
            ' Computes IMP1, SUBS, SUBN and CRED for one period in a single pass. It scales the
            ' period's PGR1 up to a month, applies bracket rows 113, 114 and 115 to that monthly
            ' base, and scales each monthly amount back down by days worked. It then nets IMP1
            ' against SUBS plus CRED into 51 or 51A. Nothing accumulated from earlier periods is
            ' read.
            Try

                mrTRABAJADOR = mTRABAJADOR
                Dim mcConceptos = mCONCEPTOS
                Dim mLimiteInferior, mCuotaFija, mIva, mIsptGrabado, mCreditoEmpleo As Double
                Dim mSubsidioEmpleoIsptGrabado, mExcedente, mIsptEmpresa, mSubsidioEmpleoEmpresa, mSubsidioEmpleoEmpresaSinSub As Double
                Dim mSubsidioEmpleoGrabadoSinSubsidio, mSubsidioEmpleoRetenidoSinSubsidio, mSubsidioEmpleoRetenidoSinSubsidioNormal As Double
                Dim mSubsidioEmpleoGrabadoSaTrabajado As Double
                Dim mIsptAPagar As Double
                Dim mrREGLAMENTO113 As CLS_TABLAS_IMPUESTOS
                Dim mrREGLAMENTO114 As CLS_TABLAS_IMPUESTOS
                Dim mrREGLAMENTO115 As CLS_TABLAS_IMPUESTOS
                Dim mBaseGravada, mBaseRetencion, mBaseSubsidio As Double

                Dim mDiasDelMes As Double = gPARAMS02.DiasProyecta
                ' Every scaling in this method uses this fixed 30.4166, both up to a month and
                ' back down to the period.
                mDiasDelMes = 30.4166
                ' Days worked are DNOM plus DPEND. They multiply every amount scaled back to the
                ' period, so zero days makes those amounts zero.
                Dim mDiasTrabajados = mcConceptos("DNOM").Total + mcConceptos("DPEND").Total
                Dim mBaseGrabada As Double

                ' Example: PGR1 3,000 over 15 days gives 3,000 / 15 × 30.4166 = 6,083.32.
                mBaseGrabada = mcConceptos("PGR1").Total / mDiasTrabajados * mDiasDelMes

                ' A nonzero Cap on PGR1 overwrites the PGR1 Total itself, not just this base, with
                ' no Capturado check, so later readers of PGR1 see the captured amount.
                If mcConceptos("PGR1").Cap1 <> 0.0# Then
                    mcConceptos("PGR1").Total = mcConceptos("PGR1").Cap1
                    mBaseGrabada = mcConceptos("PGR1").Total / mDiasTrabajados * mDiasDelMes
                ElseIf mcConceptos("PGR1").Cap2 <> 0.0# Then
                    mcConceptos("PGR1").Total = mcConceptos("PGR1").Cap2
                    mBaseGrabada = mcConceptos("PGR1").Total / mDiasTrabajados * mDiasDelMes
                ElseIf mcConceptos("PGR1").Cap3 <> 0.0# Then
                    mcConceptos("PGR1").Total = mcConceptos("PGR1").Cap3
                    mBaseGrabada = mcConceptos("PGR1").Total / mDiasTrabajados * mDiasDelMes
                End If
                ' Zero days forces the base to 0, whatever the division above produced, before the
                ' bracket lookups use it.
                If mDiasTrabajados = 0 Then
                    mBaseGrabada = 0.0#
                End If

                mrREGLAMENTO113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGrabada)
                mrREGLAMENTO114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGrabada)
                mrREGLAMENTO115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGrabada)

                mLimiteInferior = mrREGLAMENTO113.LimiteInferior
                mCuotaFija = mrREGLAMENTO113.CuotaFija
                mExcedente = mrREGLAMENTO113.Excedente / 100.0#

                mIsptEmpresa = (mBaseGrabada - mLimiteInferior) * mExcedente + mCuotaFija


                ' Monthly amount brought back to the period. Example: 600 on a 30.4166 month with
                ' 15 days gives about 295.89.
                mcConceptos("IMP1").Total = (mIsptEmpresa / mDiasDelMes) * mDiasTrabajados

                If mcConceptos("IMP1").Capturado Then
                    If mcConceptos("IMP1").Cap1 <> 0.0# Then
                        mcConceptos("IMP1").Total = mcConceptos("IMP1").Cap1
                    ElseIf mcConceptos("IMP1").Cap2 <> 0.0# Then
                        mcConceptos("IMP1").Total = mcConceptos("IMP1").Cap2
                    ElseIf mcConceptos("IMP1").Cap3 <> 0.0# Then
                        mcConceptos("IMP1").Total = mcConceptos("IMP1").Cap3
                    End If
                End If

                mLimiteInferior = mrREGLAMENTO114.LimiteInferior
                mCuotaFija = mrREGLAMENTO114.CuotaFija
                ' Row 114's Excedente becomes a multiplier here. mExcedente still holds row 113's
                ' rate, so the subsidy is ((base − 114 limit) × 113 rate × 114 factor + 114 fee) ×
                ' FactorSubcidio.
                mSubsidioEmpleoIsptGrabado = mrREGLAMENTO114.Excedente / 100.0#

                mSubsidioEmpleoEmpresa = ((mBaseGrabada - mLimiteInferior) * mExcedente * mSubsidioEmpleoIsptGrabado + mCuotaFija) * gPARAMS02.FactorSubcidio
                mcConceptos("SUBS").Total = (mSubsidioEmpleoEmpresa / mDiasDelMes) * mDiasTrabajados

                ' SUBN is the same 114 expression minus the subsidized part, so SUBS plus SUBN
                ' cover the whole expression. Example: expression 100 and FactorSubcidio 0.8 give
                ' monthly SUBS 80 and SUBN 20.
                mSubsidioEmpleoEmpresaSinSub = ((mBaseGrabada - mLimiteInferior) * mExcedente * mSubsidioEmpleoIsptGrabado + mCuotaFija - mSubsidioEmpleoEmpresa)
                mcConceptos("SUBN").Total = (mSubsidioEmpleoEmpresaSinSub / mDiasDelMes) * mDiasTrabajados

                mCreditoEmpleo = mrREGLAMENTO115.CuotaFija

                mcConceptos("CRED").Total = (mCreditoEmpleo / mDiasDelMes) * mDiasTrabajados

                ' CRED is replaced by any nonzero Cap without checking Capturado.
                If mcConceptos("CRED").Cap1 <> 0.0# Then
                    mcConceptos("CRED").Total = mcConceptos("CRED").Cap1
                ElseIf mcConceptos("CRED").Cap2 <> 0.0# Then
                    mcConceptos("CRED").Total = mcConceptos("CRED").Cap2
                ElseIf mcConceptos("CRED").Cap3 <> 0.0# Then
                    mcConceptos("CRED").Total = mcConceptos("CRED").Cap3
                End If

                ' A result of exactly zero takes the else branch, leaving both 51 and 51A at zero.
                Dim mRetencionEmpresa As Double = mcConceptos("IMP1").Total - (mcConceptos("SUBS").Total + mcConceptos("CRED").Total)

                If mRetencionEmpresa > 0.0# Then
                    mcConceptos("51").Total = mRetencionEmpresa
                    mcConceptos("51A").Total = 0.0#
                Else
                    mcConceptos("51").Total = 0.0#
                    mcConceptos("51A").Total = mRetencionEmpresa
                End If

                ' 51 needs Capturado to be replaced, while 51A below is replaced on any nonzero
                ' Cap. Unlike d_51_ISPT_ProporcionInversa, neither replacement clears the other
                ' concept.
                If mcConceptos("51").Capturado Then
                    If mcConceptos("51").Cap1 <> 0.0# Then
                        mcConceptos("51").Total = mcConceptos("51").Cap1
                    ElseIf mcConceptos("51").Cap2 <> 0.0# Then
                        mcConceptos("51").Total = mcConceptos("51").Cap2
                    ElseIf mcConceptos("51").Cap3 <> 0.0# Then
                        mcConceptos("51").Total = mcConceptos("51").Cap3
                    End If
                End If

                If mcConceptos("51A").Cap1 <> 0.0# Then
                    mcConceptos("51A").Total = mcConceptos("51A").Cap1
                ElseIf mcConceptos("51A").Cap2 <> 0.0# Then
                    mcConceptos("51A").Total = mcConceptos("51A").Cap2
                ElseIf mcConceptos("51A").Cap3 <> 0.0# Then
                    mcConceptos("51A").Total = mcConceptos("51A").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SA_ (" & mrTRABAJADOR.Clave.Trim() & "): " & ex.Message)
            End Try
        End Function

        Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            '*************************************************************************************
            Dim mCalculosClase As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim mCalculosClase2 As CLS_IMPUESTOS = New CLS_IMPUESTOS
            Dim mCalculosClase3 As CLS_IMPUESTOS = New CLS_IMPUESTOS
            ' Builds 51B from concepts 30 and 21 when their Reglamento is 86, using a marginal
            ' rate. The rate is the extra amount CalculoReglamento113SinSubsEmp_ yields on
            ' SueldoDiario × DiasProyecta plus a slice of the concept, divided by that slice, then
            ' applied to the concept's whole amount. Three CLS_IMPUESTOS instances keep the
            ' baseline ISPT and each concept's ISPT apart.
            Try
                Dim mcConceptosAux As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mBASEBASE As Double
                Dim mINCREMENTO As Double
                Dim mINCREMENTOISPT As Double
                Dim mBASEMAS As Double
                Dim mBASEMASISPT As Double
                Dim mIRBASE As Double
                Dim mIRMAS As Double
                Dim mBASEDIARIO As Double
                Dim mSdiExtra As Double = gPARAMS02.DiasProyecta

                '                               1

                mBASEDIARIO = mTRABAJADOR.SueldoDiario * mSdiExtra

                ' Baseline ISPT on the projected wage. Both concept parts subtract it.
                mCalculosClase.CalculoReglamento113SinSubsEmp_(mBASEDIARIO)

                ' A captured 51B is set to Cap1 and nothing else in this method runs, including
                ' the special-period clearing.
                If mcConceptosAux("51B").Capturado Then
                    mcConceptosAux("51B").Total = mcConceptosAux("51B").Cap1
                Else
                    If mcConceptosAux("30").Reglamento = 86 Then


                        If mcConceptosAux("51B").Capturado Then
                            mIRBASE = mcConceptosAux("51B").Cap1
                        Else


                            ' Amount from concept 30 less its EX30 part.
                            mBASEBASE = mcConceptosAux("30").Total - mcConceptosAux("EX30").Total

                            ' Example: 7,300 with DiasProyecta 30 gives 7,300 / 365 × 30 = 600. If
                            ' baseline ISPT is 1,000 and ISPT on the raised base is 1,120, the
                            ' rate is 120 / 600 = 0.2 and mIRBASE = 7,300 × 0.2 = 1,460.
                            mINCREMENTO = (mBASEBASE / 365) * mSdiExtra
                            mBASEMAS = mBASEDIARIO + mINCREMENTO

                            mCalculosClase2.CalculoReglamento113SinSubsEmp_(mBASEMAS)

                            mINCREMENTOISPT = mCalculosClase2.ISPT - mCalculosClase.ISPT
                            ' A zero slice (concept 30 equal to EX30) gives zero instead of
                            ' dividing by zero.
                            If mINCREMENTO <> 0.0 Then
                                mBASEMASISPT = mINCREMENTOISPT / mINCREMENTO
                                mIRBASE = mBASEBASE * mBASEMASISPT
                            Else
                                mIRBASE = 0.0
                            End If

                            ' The concept-30 part is dropped when 890Z or 590Z is captured and
                            ' either has a nonzero Cap1. Concept 21 has no such check.
                            If (mcConceptosAux("890Z").Capturado Or mcConceptosAux("590Z").Capturado) And (mcConceptosAux("890Z").Cap1 <> 0.0 Or mcConceptosAux("590Z").Cap1 <> 0.0) Then mIRBASE = 0.0
                        End If

                    Else
                        mIRBASE = 0.0
                    End If
                    '                               2
                    If mcConceptosAux("21").Reglamento = 86 Then

                        mBASEBASE = mcConceptosAux("21").Total - mcConceptosAux("EX21").Total

                        ' Concept 21 uses the fixed 30.4 in place of DiasProyecta for its slice.
                        ' Otherwise the marginal-rate method is the same as above.
                        mINCREMENTO = (mBASEBASE / 365) * 30.4
                        mBASEMAS = mBASEDIARIO + mINCREMENTO

                        mCalculosClase3.CalculoReglamento113SinSubsEmp_(mBASEMAS)


                        mINCREMENTOISPT = mCalculosClase3.ISPT - mCalculosClase.ISPT
                        If mINCREMENTO <> 0.0 Then

                            mBASEMASISPT = mINCREMENTOISPT / mINCREMENTO

                            mIRMAS = mBASEBASE * mBASEMASISPT
                        Else
                            mIRMAS = 0.0
                        End If
                    Else
                        mIRMAS = 0.0
                    End If

                    ' 51B holds the sum of both parts; a part whose Reglamento is not 86
                    ' contributes zero.
                    mcConceptosAux("51B").Total = mIRBASE + mIRMAS
                    ' In periods that are IsEspecial but not IsEspecial2, 51, 51A, IMP1 and CRED
                    ' are zeroed, overwriting whatever the 51 methods computed if they ran
                    ' earlier.
                    If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                        mcConceptosAux("51A").Total = 0.0
                        mcConceptosAux("51").Total = 0.0
                        mcConceptosAux("IMP1").Total = 0.0
                        mcConceptosAux("CRED").Total = 0.0
                    End If
                End If


            Catch ex As Exception
                MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86 : " & ex.Message)
            End Try
        End Function
        Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
            Dim mcONCEPTO As CLS_CONCEPTO
            Dim mDias As Integer

            Dim mBaseMensual As Double
            Dim mFactor As Double = 0
            Dim mAcumulado As Double
            Dim mImpuesto As Double
            '*************************************************************************************
            Dim mCalculosClase As CLS_IMPUESTOS = New CLS_IMPUESTOS
            '*************************************************************************************
            Try
                ' Computes 51C as an effective rate times PGR3, unless 51C is captured. When
                ' captured with all three Caps zero, its Total is explicitly set to 0.
                mcONCEPTO = mCONCEPTOS("51C")
                If mcONCEPTO.Capturado Then
                    If mcONCEPTO.Cap1 <> 0.0 Then
                        mcONCEPTO.Total = mcONCEPTO.Cap1
                    ElseIf mcONCEPTO.Cap2 <> 0.0 Then
                        mcONCEPTO.Total = mcONCEPTO.Cap2
                    ElseIf mcONCEPTO.Cap3 <> 0.0 Then
                        mcONCEPTO.Total = mcONCEPTO.Cap3
                    Else
                        mcONCEPTO.Total = 0.0
                    End If
                Else
                    ' Month length comes from the month of the period's FechaInicial, e.g. 30 for
                    ' a 30-day month.
                    mDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    mBaseMensual = mTRABAJADOR.SueldoDiario * mDias
                    mCalculosClase.CalculoReglamento113_(mBaseMensual)
                    ' Effective rate of CalculoReglamento113_ on a full month of daily wage.
                    ' Example: SueldoDiario 300 over 30 days gives 9,000; an ISPT of 900 gives
                    ' 0.1, and PGR3 of 5,000 yields 500. SueldoDiario must be nonzero for the rate
                    ' to be a number.
                    mFactor = mCalculosClase.ISPT / mBaseMensual
                    mAcumulado = mCONCEPTOS("PGR3").Total
                    mImpuesto = mAcumulado * mFactor
                    mcONCEPTO.Total = mImpuesto
                End If

            Catch ex As Exception
                MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
            End Try
        End Function
        Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mCONCEPTO As CLS_CONCEPTO
                ' Moves a captured 51D amount into 890Z (absolute value of a negative Cap1) or
                ' 590Z (positive Cap1), then wipes 51D, including its Capturado flag. This makes
                ' the move happen once per capture: a repeated call finds 51D uncaptured and does
                ' nothing. Cap2 and Cap3 are ignored, and a zero Cap1 leaves 890Z and 590Z
                ' untouched.
                mCONCEPTO = mCONCEPTOS("51D")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0.0 Then
                        If mCONCEPTO.Cap1 < 0.0 Then
                            mCONCEPTOS("890Z").Total = mCONCEPTO.Cap1 * -1
                        ElseIf mCONCEPTO.Cap1 > 0.0 Then
                            mCONCEPTOS("590Z").Total = mCONCEPTO.Cap1
                        End If
                    End If
                    mCONCEPTOS("51D").Cap1 = 0.0
                    mCONCEPTOS("51D").Cap2 = 0.0
                    mCONCEPTOS("51D").Cap3 = 0.0
                    mCONCEPTOS("51D").Total = 0.0
                    mCONCEPTOS("51D").Exento = 0.0
                    mCONCEPTOS("51D").Capturado = False
                End If

            Catch ex As Exception
                MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
            End Try
        End Function

        Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mcConceptosAux = mCONCEPTOS

                ' Only applies captured values. With no Capturado check and all Caps zero, 51B
                ' keeps whatever Total it already has, such as the one from d_51x_REGLAMENTO_86_.
                If mcConceptosAux("51B").Cap1 <> 0.0# Then
                    mcConceptosAux("51B").Total = mcConceptosAux("51B").Cap1
                ElseIf mcConceptosAux("51B").Cap2 <> 0.0# Then
                    mcConceptosAux("51B").Total = mcConceptosAux("51B").Cap2
                ElseIf mcConceptosAux("51B").Cap3 <> 0.0# Then
                    mcConceptosAux("51B").Total = mcConceptosAux("51B").Cap3
                End If

            Catch ex As Exception
                MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
            End Try
        End Function
        Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
            Try

                Dim mSALDO As CLS_SALDOS
                Dim SALDO As Double
                ' A captured 51C takes Cap1, or 0 when Cap1 is zero; Cap2 and Cap3 are ignored.
                If mCONCEPTOS("51C").Capturado Then
                    If mCONCEPTOS("51C").Cap1 <> 0.0 Then
                        mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                    Else
                        mCONCEPTOS("51C").Total = 0.0
                    End If
                Else
                    ' Without captures, each balance keyed "51C" adds to whatever 51C Total
                    ' already holds. Example: Saldo 1,000 and Descuento 300 deduct 300 and leave
                    ' 700; Saldo 200 and Descuento 300 deduct 200 and leave 0. With several
                    ' matching balances the totals add up, but the concept's Saldo keeps only the
                    ' last one's remainder.
                    If mSALDOS IsNot Nothing Then
                        For Each mSALDO In mSALDOS
                            If mSALDO.ClaveConcepto = "51C" Then
                                SALDO = mSALDO.Saldo - mSALDO.Descuento
                                mCONCEPTOS("51C").Total += IIf(SALDO > 0.0, mSALDO.Descuento, mSALDO.Saldo)
                                mCONCEPTOS("51C").Saldo = IIf(SALDO > 0.0, SALDO, 0)
                            End If
                        Next
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
            End Try
        End Function
        Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                Dim mcConceptosAux = mCONCEPTOS
                ' Only applies captured values, with no Capturado check. When all Caps are zero,
                ' 51E keeps its current Total.
                If mcConceptosAux("51E").Cap1 <> 0.0 Then
                    mcConceptosAux("51E").Total = mcConceptosAux("51E").Cap1
                ElseIf mcConceptosAux("51E").Cap2 <> 0.0 Then
                    mcConceptosAux("51E").Total = mcConceptosAux("51E").Cap2
                ElseIf mcConceptosAux("51E").Cap3 <> 0.0 Then
                    mcConceptosAux("51E").Total = mcConceptosAux("51E").Cap3
                End If


            Catch ex As Exception
                MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
            End Try
        End Function

        Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try

                ' Computes concept 52 as a sum of five per-day components. Each component is
                ' SueldoIntegrado, or a cap or excess of it, times a rate from the newest
                ' dbPORCIMSS row, times a day count. Workers whose SueldoDiario is at or below
                ' SalarioMinimoDf get the sum in PCOSM instead, with 52 set to zero.
                Dim mcONCEPTO As CLS_CONCEPTO
                Dim mrTRABAJADOR As CLS_TRABAJADORc
                Dim mcConceptosSueldo As CLS_COLLECTION_CONCEPTOS, mcConceptosAnual As CLS_COLLECTION_CONCEPTOS
                'calculo del imss
                Dim mPrimaImssEnfermedadMaternidad, mPatronGastosPensionado, mPrimaImssInvalidez As Double
                Dim mrDatos As System.Data.DataRow
                Dim mFiltro As System.Data.DataRow()
                Dim mCuotaFijaIMSS As Double
                Dim mCesantiaVejezIMSS As Double
                Dim mIMSSrcpt As Double
                Dim mIMSSpdt As Double
                Dim mIMSSicpt As Double
                Dim mIMSSivt As Double
                Dim mIMSScvt As Double
                Dim mIMSScvst, mIMSSivst As Integer


                mcConceptosSueldo = mCONCEPTOS
                mrTRABAJADOR = mTRABAJADOR
                mcConceptosAnual = mANUALES
                Dim mValorDiasSueldo As Double

                ' Reference daily value: UMA_Diario when concept 52's AplicaUma is "SI", otherwise
                ' SalarioMinimoDf. It scales the 3× threshold and both caps below.
                mValorDiasSueldo = IIf(mcConceptosSueldo("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mValorDiasCP As Double
                mValorDiasCP = IIf(mcConceptosSueldo("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDiasPeriodoM As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim mDiasAusentismoPeriodoAcumulado As Double = mcConceptosAnual("DAUS").AcumuladoMensual - mcConceptosAnual("DIASP").AcumuladoMensual _
                                                        - (mcConceptosAnual("DIASM").AcumuladoMensual + mcConceptosAnual("DIAST").AcumuladoMensual)
                Dim mDiasAusPyD As Double
                Dim mDiasRestaSubsidioIMSS As Double
                If mDiasAusPyD >= 7.0 Then
                    mDiasAusentismoPeriodoAcumulado = mDiasAusentismoPeriodoAcumulado - 7.0
                Else
                    mDiasAusentismoPeriodoAcumulado = 0.0
                End If

                Dim mDiasAusentismoPeriodoMensual As Double = mcConceptosSueldo("DAUS").Total
                mDiasRestaSubsidioIMSS = mDiasAusentismoPeriodoAcumulado + mDiasAusentismoPeriodoMensual
                mDiasRestaSubsidioIMSS = IIf(mDiasRestaSubsidioIMSS < 0.0, 0, mDiasRestaSubsidioIMSS)
                mDiasRestaSubsidioIMSS = 0.0
                ' Days counted for the period come from eight day concepts. The figures below
                ' remove DINCAP, DIASM and DIAST from them, and mPDSF and mVAC2 also remove this
                ' period's DAUS. Example: 15 counted, 2 DINCAP and 1 DAUS give 13 for the first
                ' three and 12 for the last two.
                Dim mDiasCotizadosProyectadosIMSS As Double = mcConceptosSueldo("DNOM").Total + mcConceptosSueldo("DVAC").Total _
                    + mcConceptosSueldo("DPEND").Total + mcConceptosSueldo("DIASC").Total + mcConceptosSueldo("SEPD").Total _
                    + mcConceptosSueldo("DFXV").Total + mcConceptosSueldo("DPXP").Total + mcConceptosSueldo("DIASZ").Total

                'Pruebas para periodod de 31 dias y obtener los 30.4 de  IMSS
                Dim PagoDiasIMSS3104 As Boolean = mDiasPeriodoM = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" _
                    And mPERIODO.IsMesFin And Mid(mrTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza

                'Imss
                mcONCEPTO = mCONCEPTOS("52")
                Dim mPyDSF As Double = mDiasCotizadosProyectadosIMSS - (mcConceptosSueldo("DINCAP").Total _
                                                    + mcConceptosSueldo("DIASM").Total + mcConceptosSueldo("DIAST").Total)
                Dim mVAC As Double = mDiasCotizadosProyectadosIMSS - (mcConceptosSueldo("DINCAP").Total _
                                                    + mcConceptosSueldo("DIASM").Total + mcConceptosSueldo("DIAST").Total)
                Dim mPXP As Double = mDiasCotizadosProyectadosIMSS - (mcConceptosSueldo("DINCAP").Total _
                                                    + mcConceptosSueldo("DIASM").Total + mcConceptosSueldo("DIAST").Total)
                Dim mPDSF As Double = mDiasCotizadosProyectadosIMSS - mDiasAusentismoPeriodoMensual - (mcConceptosSueldo("DINCAP").Total _
                                                    + mcConceptosSueldo("DIASM").Total + mcConceptosSueldo("DIAST").Total)
                Dim mVAC2 As Double = mDiasCotizadosProyectadosIMSS - mDiasAusentismoPeriodoMensual - (mcConceptosSueldo("DINCAP").Total _
                                                    + mcConceptosSueldo("DIASM").Total + mcConceptosSueldo("DIAST").Total)

                ' A captured 52 takes Cap1 only. Cap2 and Cap3 are ignored, and 52A and PCOSM are
                ' left untouched.
                If mcONCEPTO.Capturado Then
                    mcONCEPTO.Total = mcONCEPTO.Cap1
                Else

                    Dim mSueldo As Double = mrTRABAJADOR.SueldoIntegrado
                    ' Rows dated no later than now, sorted newest first. The first one supplies
                    ' the rates; if there is none, every rate stays 0 and so does every component.
                    mFiltro = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If mFiltro.Length > 0 Then
                        mrDatos = mFiltro(0)
                        ' Null columns read as 0. cvst and ivst land in Integer variables, so
                        ' fractional values there are rounded to whole numbers.
                        mIMSSrcpt = IIf(Not IsDBNull(mrDatos("cpt")), mrDatos("cpt"), 0)
                        mIMSSpdt = IIf(Not IsDBNull(mrDatos("pdt")), mrDatos("pdt"), 0)
                        mIMSSicpt = IIf(Not IsDBNull(mrDatos("crpt")), mrDatos("crpt"), 0)
                        mIMSSivt = IIf(Not IsDBNull(mrDatos("ivt")), mrDatos("ivt"), 0)
                        mIMSScvt = IIf(Not IsDBNull(mrDatos("cvt")), mrDatos("cvt"), 0)
                        mIMSScvst = IIf(Not IsDBNull(mrDatos("cvst")), mrDatos("cvst"), 0)
                        mIMSSivst = IIf(Not IsDBNull(mrDatos("ivst")), mrDatos("ivst"), 0)

                    End If

                    ' Charged only on the part of SueldoIntegrado above three times the reference
                    ' value. Example: wage 500 and reference 100 leave 200 per day; a wage below
                    ' 300 clamps to zero.
                    mPrimaImssEnfermedadMaternidad = (mSueldo - mValorDiasSueldo * 3.0) * (mIMSSrcpt / 100.0) * mPyDSF
                    If mPrimaImssEnfermedadMaternidad < 0.0 Then
                        mPrimaImssEnfermedadMaternidad = 0.0
                    End If

                    mPatronGastosPensionado = mSueldo * (mIMSSpdt / 100.0) * mVAC
                    mPrimaImssInvalidez = mSueldo * (mIMSSicpt / 100.0) * mPXP

                    ' The daily wage is capped at ivst times the reference value. Example: ivst 25
                    ' and reference 100 cap it at 2,500. The cvst cap below works the same way.
                    If mrTRABAJADOR.SueldoIntegrado >= mIMSSivst * mValorDiasSueldo Then
                        mCuotaFijaIMSS = mValorDiasSueldo * mIMSSivst * (mIMSSivt / 100.0) * mPDSF
                    Else
                        mCuotaFijaIMSS = (mrTRABAJADOR.SueldoIntegrado) * (mIMSSivt / 100.0) * mPDSF
                    End If

                    If mrTRABAJADOR.SueldoIntegrado >= mIMSScvst * mValorDiasSueldo Then
                        mCesantiaVejezIMSS = mValorDiasSueldo * mIMSScvst * (mIMSScvt / 100.0) * mVAC2
                    Else
                        mCesantiaVejezIMSS = (mrTRABAJADOR.SueldoIntegrado) * (mIMSScvt / 100.0) * mVAC2
                    End If

                    If mPrimaImssEnfermedadMaternidad < 0.0 Then mPrimaImssEnfermedadMaternidad = 0.0

                    ' Below or at SalarioMinimoDf the whole sum goes to PCOSM and 52 is zero.
                    ' Otherwise 52 gets the sum and 52A is cleared, while PCOSM keeps any earlier
                    ' value.
                    If (mrTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                        mcConceptosSueldo("52").Total = 0.0
                        mcConceptosSueldo("PCOSM").Total = mPrimaImssEnfermedadMaternidad + mPatronGastosPensionado + mPrimaImssInvalidez + mCuotaFijaIMSS + mCesantiaVejezIMSS
                    Else
                        mcConceptosSueldo("52").Total = mPrimaImssEnfermedadMaternidad + mPatronGastosPensionado + mPrimaImssInvalidez + mCuotaFijaIMSS + mCesantiaVejezIMSS
                        mcConceptosSueldo("52A").Total = 0.0
                    End If
                End If


            Catch ex As Exception
                MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            End Try

        End Function

    End Class

End Namespace
