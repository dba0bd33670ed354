' Holds part of the payroll formula set: each method reads one or more concepts from the period's
' concept collection by code and writes their Total, and for some also their Exento and Gravado
' split. Captured values (Capturado, Cap1 to Cap3) usually take precedence over computed ones. The
' ISR methods combine the current period with the month-to-date accumulations in mANUALES, look up
' rows in CLS_TABLAS_IMPUESTOS, and place the net result in 51 (tax owed) or 51A (negative
' balance). Order matters because several methods read or overwrite concepts that others write,
' such as 45 for 53, and 51, 51A, IMP1 and CRED for d_51x_REGLAMENTO_86_. Each method catches its
' own exceptions and shows them in a message box, so the run continues with whatever was already
' written.
Imports System.Windows.Forms
Imports ESPIRIT
Imports CONSOFT
Imports CONSOFT.ENTIDADES
Imports CONSOFT.ENTIDADES.RHPRO_
Imports CONSOFT.HELPER.Env
Imports CONSOFT.HELPER
Imports CONSOFT.HELPER.TRANSFORMA
Imports LORVAVEX.ESPIRIT


Partial Public Class CLS_NASAF : Implements I_FORMULARIO
#Region " IMSS "

#Region " NAVE "


#Region " 46 - SUBSIDIO POR INCAPACIDAD "
    ''' <summary>
    ''' Fills concept 46 from the first nonzero capture. Cap1 is multiplied by 0.4 times the daily
    ''' wage, Cap2 by the full daily wage, and Cap3 is taken as the amount itself. For example,
    ''' SueldoDiario 300 and Cap1 5 give 300 * 0.4 * 5 = 600. The parameter Subsidio_Incap then
    ''' decides the split.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A value of 0 skips the calculation, and neither split block below matches 0, so
                ' concept 46 keeps the Total, Exento and Gravado it already had.
                If gPARAMS02.Subsidio_Incap = 0 Then
                    'Si el parametro esta desmarcado no se debe liquidar
                ElseIf .Item("46").Cap1 <> 0.0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0.0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0.0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' Value 1 makes the whole Total taxable and value 2 makes it all exempt. The split
                ' also applies to a Total that was not recomputed above.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    .Item("46").Exento = .Item("46").Total
                    .Item("46").Gravado = 0
                End If
            End With
        Catch ex As Exception
            ' The error is only displayed. Any assignments made before the failure remain in the
            ' collection.
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 50 - AJUSTE "
    ''' <summary>
    ''' Copies the capture into Total only when 890Z is captured. Otherwise Total is left as is, so
    ''' an amount that d_51D_AjusteAnualIspt writes without marking a capture survives this method.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as the 890Z method, for deduction 590Z, which receives the positive
    ''' annual adjustments from d_51D_AjusteAnualIspt.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 50 - AJUSTE SUELDOS NETOS "
    ''' <summary>
    ''' The capture replaces Total only when present, but the split below runs in every case. A
    ''' computed 50 is therefore also marked fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Capturado Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                .Item("50").Exento = 0.0
                ' Because Exento was just forced to 0, Gravado equals Total. For example, a Total
                ' of 1500 gives a Gravado of 1500.
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 53 - VALES DESPENSA "
    ''' <summary>
    ''' Keeps 53 and 45 equal. A capture on 53 is written to both concepts. Without a capture, 53
    ''' copies 45's current Total, so 45 must already be computed before this runs or 53 takes a
    ''' stale value.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#Region " 51 - ISR "
    ''' <summary>
    ''' Computes the period's ISR. The steps are: count days for the period and the month so far;
    ''' take the month's taxable base, either actual at month end or projected to DiasProyecta days
    ''' otherwise; apply the table tax and the employment credit, each brought back to this period;
    ''' split the net into 51 or 51A; adjust for absences at month end; and finally apply captures
    ''' on 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS
                    Dim mTablaIsrBruto As CLS_TABLAS_IMPUESTOS
                    Dim mTablasreditoIsrNeto As CLS_TABLAS_IMPUESTOS
                    Dim mLimiteInferior As Double
                    Dim mCuotaFija As Double
                    Dim mFactor As Double
                    Dim mImpuestoBruto As Double
                    Dim mImpuestoNeto As Double
                    Dim mIMPUESTO_T As Double

                    ' DiasProyecta serves both as the projection horizon and as the divisor that
                    ' brings projected monthly amounts back to the period's days. Being Double
                    ' arithmetic, a zero here yields Infinity or NaN rather than an exception.
                    Dim mNumDiasProyectados As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
                    Dim mDias As Double = 0.0
                    Dim mDiasAcumulados As Double = 0.0

                    ' Payable days for this period are DVIG, SEPD, DPEND, DVAC and DIASC minus
                    ' absences. For example, 15 + 0 + 0 + 0 + 0 - 2 = 13.
                    mDias = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                    mDias = mDias - .Item("DAUS").Total

                    ' Performs the same day count over the month-to-date accumulations, so the
                    ' projection divides by all days of the month covered so far.
                    mDiasAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + _
                                    mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                    mDiasAcumulados = mDiasAcumulados - mANUALES.Item("DAUS").AcumuladoMensual
                    '### Mantis# 273: 71.- Error con el ISR en el periodo de Vacaciones.
                    If .Item("PGR1").Total > 0.0 Then

                        'Gravado mantis #4869
                        If mPERIODO.IsMesFin Then
                            ' At month end the base is the real month total, with no projection:
                            ' accumulated plus current PGR1 and PSGR. For example, 6000 + 4000 =
                            ' 10000. The base is 0 when this period has no positive days.
                            mIMPUESTO_T = IIf(mDias > 0.0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual, 0)
                        Else
                            ' Outside month-end, the month's taxable income so far is projected to
                            ' DiasProyecta days. For example, 6000 accumulated over 15 days plus 4000
                            ' now over 15 days, with DiasProyecta 30.4, gives 10000 / 30 * 30.4 = 10133.33.
                            ' When mDias is zero or negative the base is 0.
                            mIMPUESTO_T = IIf(mDias > 0.0, ((mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual) / (mDias + mDiasAcumulados)) * mNumDiasProyectados, 0)
                        End If


                        ' A capture on PGR1, taken from the first nonzero of Cap1 to Cap3,
                        ' replaces both the concept's Total and the base, discarding the
                        ' accumulated or projected base. Outside month end the resulting tax is
                        ' still scaled by mDias / DiasProyecta below.
                        If .Item("PGR1").Cap1 <> 0.0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            mIMPUESTO_T = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0.0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            mIMPUESTO_T = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0.0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            mIMPUESTO_T = .Item("PGR1").Total
                        End If


                        ' All rows are chosen by the same base. The gross tax uses the row from
                        ' table 113 and the employment credit uses the CuotaFija of the row from
                        ' table 115.
                        mTablaIsrBruto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mIMPUESTO_T)
                        mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mIMPUESTO_T)
                        mTablasreditoIsrNeto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mIMPUESTO_T)

                        'Calcula el Impuesto Bruto
                        mLimiteInferior = mTablaIsrBruto.LimiteInferior
                        mCuotaFija = mTablaIsrBruto.CuotaFija
                        mFactor = mTablaIsrBruto.Excedente / 100
                        ' The tax is (base - LimiteInferior) * Excedente / 100 + CuotaFija. For
                        ' example, a base of 10133.33 with LimiteInferior 9000, Excedente 20 and
                        ' CuotaFija 1000 gives 1133.33 * 0.2 + 1000 = 1226.67.
                        mImpuestoBruto = (mIMPUESTO_T - mLimiteInferior) * mFactor + mCuotaFija
                        ' At month end only the part not yet withheld this month is charged.
                        ' Otherwise the projected monthly tax is brought back to this period:
                        ' 1226.67 / 30.4 * 15 = 605.26.
                        If mPERIODO.IsMesFin Then
                            mImpuestoBruto = mImpuestoBruto - mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            mImpuestoBruto = ((mImpuestoBruto) / mNumDiasProyectados) * mDias
                        End If
                        .Item("IMP1").Total = mImpuestoBruto

                        ' A captured IMP1 replaces the computed gross tax after proration, so the
                        ' capture is taken as the period amount.
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        End If

                        ' SUBS is cleared and never computed in this method.
                        .Item("SUBS").Total = 0.0

                        'Calcula el Credito para el Empleo
                        mCuotaFija = mTablasreditoIsrNeto.CuotaFija
                        ' At month end the credit is reduced by what was already granted this
                        ' month and then prorated by mDias over the period's days. For example,
                        ' with CuotaFija 400, 200 accumulated and 15 of 15 days: (400 - 200) / 15
                        ' * 15 = 200. Outside month end the credit is prorated over DiasProyecta
                        ' instead.
                        If mPERIODO.IsMesFin Then
                            mCuotaFija = mCuotaFija - mANUALES.Item("CRED").AcumuladoMensual
                            mCuotaFija = (mCuotaFija / mPERIODO.Dias) * mDias
                        Else
                            mCuotaFija = ((mCuotaFija) / mNumDiasProyectados) * mDias
                        End If


                        .Item("CRED").Total = mCuotaFija

                        ' A captured CRED replaces the computed credit.
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        End If
                    Else

                        ' With no positive PGR1 all three values are cleared. The net is then 0,
                        ' so neither 51 nor 51A is rewritten below.
                        .Item("IMP1").Total = 0.0
                        .Item("SUBS").Total = 0.0
                        .Item("CRED").Total = 0.0
                    End If

                    ' Net tax is gross tax minus credit. For example, 605.26 - 200 = 405.26 goes
                    ' to 51 and sets 51A to 0. A negative net goes into 51A with its sign kept. An
                    ' exact zero writes neither concept.
                    mImpuestoNeto = .Item("IMP1").Total - .Item("CRED").Total

                    If mImpuestoNeto > 0.0 Then
                        .Item("51").Total = mImpuestoNeto
                        .Item("51A").Total = 0.0
                    ElseIf mImpuestoNeto < 0.0 Then
                        .Item("51").Total = 0.0
                        .Item("51A").Total = mImpuestoNeto
                    End If
                    '========================================================
                    'Creditos por dias de ausencia.
                    '========================================================
                    If (mPERIODO.IsMesFin) And (.Item("PERC").Total > 0) Then
                        ' The calendar days of the month containing FechaInicial serve as the
                        ' divisor, so a 31-day month gives 31 whatever the period's own length.
                        Dim mDiasPeriodo As Integer
                        Dim mDiasMenosFaltas As Double = 0
                        mDiasPeriodo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Days worked in the month are the period plus month-to-date DVIG, SEPD,
                        ' DPEND and DVAC, minus absences and incapacity days. Incapacity is taken
                        ' as an absolute value so that either stored sign subtracts. DIASC is not
                        ' part of this count.
                        mDiasMenosFaltas += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        mDiasMenosFaltas -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)

                        mDiasMenosFaltas += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        mDiasMenosFaltas -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)
                        ' When the employee allows ISR refunds and IMP1 is negative, 800 receives
                        ' its magnitude and 51A is recomputed as the credit prorated by days
                        ' worked over calendar days, with a negative sign. For example, CRED 200
                        ' with 28 of 31 days gives -(200 / 31 * 28) = -180.65.
                        If mTRABAJADOR.Aplica_Dev_ISR = True Then
                            ' -valida la combinacion entre percepciones y Credito al empleo.
                            If (.Item("IMP1").Total < 0) Then
                                .Item("800").Total = .Item("IMP1").Total * -1
                                .Item("51").Total = 0.0
                                .Item("51A").Total = ((.Item("CRED").Total / mDiasPeriodo) * mDiasMenosFaltas) * -1

                                '2. si las percepciones e incapacidades son iguales a 0 entonces inicializa las variables del ISR a cero.
                                If .Item("PERC").Total <= 0 Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("800").Total = 0
                                End If

                            End If
                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False Then
                            ' When refunds are not allowed, a negative IMP1 clears the gross tax,
                            ' the credit and both result concepts, so nothing is withheld or
                            ' returned.
                            If (.Item("IMP1").Total < 0) Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If
                        End If
                    End If


                    ' Captures are applied last. A capture on 51 zeroes 51A. Because 51A is
                    ' checked afterwards, a capture on both leaves 51 at 0 and 51A at its Cap1.
                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0.0
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0.0
                        .Item("51A").Total = .Item("51A").Cap1
                    End If

                End With
            End With
        Catch ex As Exception
            ' The message carries the employee's trimmed Clave so a failing employee can be
            ' identified.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the ISR by projecting the current period over the periods still left in the month,
    ''' then spreads the month's outstanding tax and credit evenly across them. mSecuencia counts
    ''' the remaining periods including the current one. For example, 4 periods with current 2 gives
    ''' 3. It is floored at 1 so later divisions never use zero or a negative count.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mTablaSubsidio As CLS_TABLAS_IMPUESTOS
                    Dim mTablaIsrBruto As CLS_TABLAS_IMPUESTOS
                    Dim mTablasreditoIsrNeto As CLS_TABLAS_IMPUESTOS
                    Dim mLimiteInferior As Double
                    Dim mCuotaFija As Double
                    Dim mFactor As Double
                    Dim mImpuestoBruto As Double
                    Dim mImpuestoNeto As Double
                    Dim mIMPUESTO_T As Double
                    Dim mSecuencia As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If mSecuencia <= 0 Then mSecuencia = 1

                    ' A captured PGR1 becomes the whole base with no projection or accumulation.
                    ' Otherwise the current amount is repeated for each remaining period and added
                    ' to the month so far: 2500 * 3 + 2500 = 10000.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mIMPUESTO_T = .Item("PGR1").Total
                    Else
                        mIMPUESTO_T = .Item("PGR1").Total * mSecuencia + mANUALES.Item("PGR1").AcumuladoMensual
                    End If
                    ' The gate tests the current PGR1 Total, not the base. A period with zero
                    ' current PGR1 clears the tax even if earlier periods had income.
                    If .Item("PGR1").Total > 0.0 Then

                        'Busca la fila que corresponda el IMPUESTO_T
                        mTablaIsrBruto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mIMPUESTO_T)
                        mTablaSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mIMPUESTO_T)
                        mTablasreditoIsrNeto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mIMPUESTO_T)

                        'Calcula el Impuesto Bruto
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            mLimiteInferior = mTablaIsrBruto.LimiteInferior
                            mCuotaFija = mTablaIsrBruto.CuotaFija
                            mFactor = mTablaIsrBruto.Excedente / 100
                            mImpuestoBruto = (mIMPUESTO_T - mLimiteInferior) * mFactor + mCuotaFija
                            .Item("IMP1").Total = mImpuestoBruto - mANUALES.Item("IMP1").AcumuladoMensual
                        End If


                        'Calcula el Credito para el Empleo
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            mCuotaFija = mTablasreditoIsrNeto.CuotaFija
                            .Item("CRED").Total = mCuotaFija - mANUALES.Item("CRED").AcumuladoMensual
                        End If
                        ' For example, a monthly tax of 1226.67 with 300 already withheld and 3
                        ' periods left gives (1226.67 - 300) / 3 = 308.89 for this period.
                        .Item("IMP1").Total = .Item("IMP1").Total / mSecuencia
                        .Item("CRED").Total = .Item("CRED").Total / mSecuencia
                    Else
                        .Item("IMP1").Total = 0.0
                        .Item("CRED").Total = 0.0
                        .Item("SUBS").Total = 0.0
                    End If

                    ' Uses the same net split as the main ISR method. An exact zero leaves 51 and
                    ' 51A untouched.
                    mImpuestoNeto = .Item("IMP1").Total - .Item("CRED").Total

                    If mImpuestoNeto > 0.0 Then
                        .Item("51").Total = mImpuestoNeto
                        .Item("51A").Total = 0.0
                    ElseIf mImpuestoNeto < 0.0 Then
                        .Item("51").Total = 0.0
                        .Item("51A").Total = mImpuestoNeto
                    End If
                    ' Captures use the first nonzero of Cap1 to Cap3. If all three are zero, the
                    ' computed Total stays but the opposite concept is still zeroed. The 51A
                    ' capture is checked last and so wins when both are captured.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0.0
                    End If
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0.0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            ' Delegates the whole calculation to CalculaISRNominaIncisoCMixto, passing Operacion
            ' through unchanged. This wrapper only adds the error message.
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to CalculaISRNominaSegunTabla, which receives no month-to-date collection.
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 51B - ISR ART 148 y 142 "
    ''' <summary>
    ''' Concept 51B takes its Total from Cap1 only when captured, and its Exento and Gravado are
    ''' always cleared.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0.0
                .Item("51B").Gravado = 0.0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 51C - ISR INDEMNIZACION "
    ''' <summary>
    ''' Concept 51C follows the same rule: Total from Cap1 when captured, with Exento and Gravado
    ''' always cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0.0
                .Item("51C").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " 51D - ISR AJUSTE ANUAL "
    ''' <summary>
    ''' Concept 51D follows the same rule. d_51D_AjusteAnualIspt clears the capture, so if that
    ''' method runs first nothing is copied here.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0.0
                .Item("51D").Gravado = 0.0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " 51x- soloLAbo "

    ''' <summary>
    ''' Computes 51B for concepts 30, 21 and 29 whose Reglamento is 86. Each amount is spread as
    ''' amount / 365 * 30, added to 30 days of salary, and taxed. The extra tax over salary alone,
    ''' divided by the spread part, gives a rate that is applied to the whole amount. The three
    ''' results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first object holds the tax on salary alone. The second serves concept 30, and the
        ' third is reused for 21 and then 29, which works because its ISPT is read immediately
        ' after each calculation.
        Dim mImpuestosContraFecha As New CLS_IMPUESTOS
        Dim mImpuestos As New CLS_IMPUESTOS
        Dim mImpuestosOtros As New CLS_IMPUESTOS
        Try
            Dim mColConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Salary is always taken as 30 days. For example, SueldoDiario 300 gives 9000.
            Dim mDias As Integer = 30

            Dim mSueldoDiarioSin As Double = mTRABAJADOR.SueldoDiario * mDias
            mImpuestosContraFecha.CalculoReglamento113SinSubsEmp_(mSueldoDiarioSin)

            Dim mSueldoAfecta_30, mProporcional_30 As Double
            Dim mSueldoAfecta_21, mProporcional_21 As Double
            Dim mSueldoAfecta_29, mProporcional_29 As Double

            Dim mSueldoPlusProporcional As Double
            Dim mDiferencia, mFactorImp As Double


            With mColConceptos
                ' For concept 30 a capture on 51B is used directly as its part. Otherwise the
                ' taxable part is Total minus EX30. For example, 12000 spreads to 986.30. If the
                ' extra tax is 180, the rate is 180 / 986.30, so 12000 * that rate = 2190.
                If .Item("30").Reglamento = 86 Then
                    If .Item("51B").Capturado Then
                        mSueldoAfecta_30 = .Item("51B").Cap1
                    Else
                        mSueldoAfecta_30 = .Item("30").Total - .Item("EX30").Total
                        mProporcional_30 = (mSueldoAfecta_30 / 365) * mDias

                        mSueldoPlusProporcional = mSueldoDiarioSin + mProporcional_30
                        mImpuestos.CalculoReglamento113SinSubsEmp_(mSueldoPlusProporcional)

                        mDiferencia = mImpuestos.ISPT - mImpuestosContraFecha.ISPT
                        ' A zero spread amount makes the part 0 instead of dividing by zero.
                        If mProporcional_30 <> 0.0 Then
                            mFactorImp = mDiferencia / mProporcional_30
                            mSueldoAfecta_30 = mSueldoAfecta_30 * mFactorImp
                        Else
                            mSueldoAfecta_30 = 0
                        End If

                        ' Concept 30's part is dropped when 890Z or 590Z is captured and at least
                        ' one of them has a nonzero Cap1.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then mSueldoAfecta_30 = 0
                    End If
                Else
                    mSueldoAfecta_30 = 0.0
                End If

                ' Concept 21 uses the same method with its own exempt amount EX21, but it has no
                ' capture bypass and no 890Z/590Z check.
                If .Item("21").Reglamento = 86 Then
                    mSueldoAfecta_21 = .Item("21").Total - .Item("EX21").Total
                    mProporcional_21 = (mSueldoAfecta_21 / 365) * mDias

                    mSueldoPlusProporcional = mSueldoDiarioSin + mProporcional_21
                    mImpuestosOtros.CalculoReglamento113SinSubsEmp_(mSueldoPlusProporcional)

                    mDiferencia = mImpuestosOtros.ISPT - mImpuestosContraFecha.ISPT
                    If mProporcional_21 <> 0.0 Then
                        mFactorImp = mDiferencia / mProporcional_21
                        mSueldoAfecta_21 = mSueldoAfecta_21 * mFactorImp
                    Else
                        mSueldoAfecta_21 = 0
                    End If
                Else
                    mSueldoAfecta_21 = 0.0
                End If

                ' Concept 29 uses its full Total, with no exempt amount subtracted.
                If .Item("29").Reglamento = 86 Then
                    mSueldoAfecta_29 = .Item("29").Total
                    mProporcional_29 = (mSueldoAfecta_29 / 365) * mDias

                    mSueldoPlusProporcional = mSueldoDiarioSin + mProporcional_29
                    mImpuestosOtros.CalculoReglamento113SinSubsEmp_(mSueldoPlusProporcional)

                    mDiferencia = mImpuestosOtros.ISPT - mImpuestosContraFecha.ISPT
                    If mProporcional_29 <> 0.0 Then
                        mFactorImp = mDiferencia / mProporcional_29
                        mSueldoAfecta_29 = mSueldoAfecta_29 * mFactorImp
                    Else
                        mSueldoAfecta_29 = 0.0
                    End If
                Else
                    mSueldoAfecta_29 = 0.0
                End If

                ' A capture on 51B wins. Otherwise the sum is used, floored at 0 so negative rates
                ' never produce a refund here.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = mSueldoAfecta_30 + mSueldoAfecta_21 + mSueldoAfecta_29
                    If .Item("51B").Total < 0.0 Then .Item("51B").Total = 0.0
                End If

                ' In periods flagged IsEspecial but not IsEspecial2, the regular ISR concepts are
                ' cleared so only 51B carries tax. This holds only if no regular ISR method runs
                ' after this one, since those methods write these concepts again.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0.0
                    .Item("51").Total = 0.0
                    .Item("IMP1").Total = 0.0
                    .Item("CRED").Total = 0.0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual adjustment from 51D into the adjustment concepts. A negative Cap1
    ''' becomes a positive 890Z Total (-350 gives 350), and a positive Cap1 becomes a 590Z Total
    ''' (420 gives 420). 51D is then cleared and marked not captured, even when Cap1 was 0. Only
    ''' Total is set on 890Z and 590Z, so the capture checks in p_890Z_AJUSTE_, d_590Z_AJUSTE_ and
    ''' d_51x_REGLAMENTO_86_ do not see these amounts.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mAnual As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If mAnual.Capturado Then
                If mAnual.Cap1 <> 0.0 Then
                    If mAnual.Cap1 < 0.0 Then
                        mCONCEPTOS.Item("890Z").Total = mAnual.Cap1 * -1
                    ElseIf mAnual.Cap1 > 0.0 Then
                        mCONCEPTOS.Item("590Z").Total = mAnual.Cap1
                    End If
                End If
                mCONCEPTOS.Item("51D").Cap1 = 0.0
                mCONCEPTOS.Item("51D").Cap2 = 0.0
                mCONCEPTOS.Item("51D").Cap3 = 0.0

                mCONCEPTOS.Item("51D").Total = 0.0
                mCONCEPTOS.Item("51D").Exento = 0.0
                mCONCEPTOS.Item("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

#End Region
#End Region

#End Region

End Class
