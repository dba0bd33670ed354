' Computes income-tax withholding concepts for one worker and one payroll period by writing Totals
' into a concept collection keyed by string codes such as PGR1, IMP1, CRED, SUBS, 51, 51A and 51B.
' Most routines build a taxable base from current-period Totals and month-to-date AcumuladoMensual
' values, pick bracket rows from CLS_TABLAS_IMPUESTOS, and compute tax as (base − LimiteInferior)
' × Excedente/100 + CuotaFija, with the table-115 CuotaFija as the credit. They then net IMP1
' against CRED into 51 when positive or 51A when negative, and let nonzero captured values
' override the result, checked in the order Cap1, Cap2, Cap3. Every routine catches its own
' exceptions and shows them in a MessageBox, so a failure mid-calculation leaves whatever Totals
' were already written. Two routines only delegate to other calculations of the class.
Imports System.Math
Imports System.Windows.Forms
Imports ESPIRIT.WinterNOM
Imports ESPIRIT

Imports Core.Extensions.DateTimeExtensions
Imports Core.Extensions.ObjectExtensions


Imports ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes 51B as the extra tax that concepts 21, 31 and 31A add to a 30-day salary, for each
    ''' whose Reglamento is 86. Tax is computed on the salary alone and on the salary plus a monthly
    ''' share of the extra income. The difference divided by that share gives a marginal rate, which
    ''' is applied to the whole extra amount. Example: SueldoDiario 300 gives 9000; 21 net 36500
    ''' over a 31-day month gives 3100; if tax at 12100 exceeds tax at 9000 by 620, the factor is
    ''' 0.2 and the result is 7300. The function returns Nothing.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mDiasYear As Integer = 0
        Dim mDiasPeriodo As Integer = 0
        Dim mSueldoDiario As Double = 0.0
        Dim mPercepciones_Y As Double = 0.0
        Dim mPercepciones_Diario_Y As Double = 0.0
        Dim mSueldoDiaroProyec_Y As Double = 0.0
        Dim mISRDiferencia_Y As Double = 0.0
        Dim mFactor_Y As Double = 0.0
        Dim mISRCorrespondiente As Double = 0.0

        Dim mPercepciones_X As Double = 0.0
        Dim mPercepciones_Diario_X As Double = 0.0
        Dim mSueldoDiaroProyec_X As Double = 0.0
        Dim mISRDiferencia_X As Double = 0.0
        Dim mFactor_X As Double = 0.0
        Dim mISRCorrespondiente_X As Double = 0.0
        Dim mDIASMES As Integer
        ' ESPTU holds the baseline tax on salary alone and is the subtrahend of every difference;
        ' ESASIST is reused for 31 and then 31A, so its ISPT must be read right after each call.
        Dim ESPTU = New CLS_IMPUESTOS
        Dim ESASIST = New CLS_IMPUESTOS
        Dim ESPTUAGR = New CLS_IMPUESTOS

        Try

            With mCONCEPTOS

                ' Days in the month of the period start, used only to prorate concept 21; 31 and
                ' 31A use a fixed 30.4 instead.
                mDIASMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Despite its name, mSueldoDiario holds thirty times the worker's SueldoDiario;
                ' every projected base below adds onto this amount.
                mSueldoDiario = mTRABAJADOR.SueldoDiario * 30

                mISRCorrespondiente_X = 0
                ' This baseline must be computed before any difference is taken, since ESPTU.ISPT
                ' is subtracted in all three branches.
                ESPTU.CalculoReglamento113SinSubsEmp_(mSueldoDiario)
                'PARA PERCEPCIONES DEL AÑO
                If .Item("21").Reglamento = 86 Then

                    ' A non-zero 51B Cap1 skips the 21 projection and is used as
                    ' mISRCorrespondiente.
                    If .Item("51B").Cap1 <> 0 Then
                        mISRCorrespondiente = .Item("51B").Cap1
                    Else

                        ' Only the part of 21 not covered by EX21 is treated as taxable income for
                        ' this projection.
                        mPercepciones_Y = .Item("21").Total - .Item("EX21").Total
                        ' Evaluated left to right: divide by 365, then multiply by the month's
                        ' days; 36500/365*30 = 3000.
                        mPercepciones_Diario_Y = mPercepciones_Y / 365 * mDIASMES
                        mSueldoDiaroProyec_Y = mSueldoDiario + mPercepciones_Diario_Y
                        ' para esto se ocupan las tablas vigentes
                        ESPTUAGR.CalculoReglamento113SinSubsEmp_(mSueldoDiaroProyec_Y)
                        ' Marginal tax caused by adding the prorated extra income on top of the
                        ' salary.
                        mISRDiferencia_Y = ESPTUAGR.ISPT - ESPTU.ISPT
                        ' Guards the division; when 21 and EX21 net to zero the extra income has
                        ' no tax.
                        If mPercepciones_Diario_Y <> 0 Then
                            mFactor_Y = mISRDiferencia_Y / mPercepciones_Diario_Y
                            mISRCorrespondiente = mPercepciones_Y * mFactor_Y
                        Else
                            mISRCorrespondiente = 0
                        End If

                    End If

                Else


                    ' Concept 21 outside Reglamento 86 contributes nothing to 51B.
                    mISRCorrespondiente = 0

                End If


                'PARA PERCEPCIONES DEL AÑO
                If .Item("31").Reglamento = 86 Then

                    ' Same projection as for 21, but prorated with 30.4 days: 3650/365*30.4 = 304.
                    mPercepciones_X = .Item("31").Total - .Item("EX31").Total
                    mPercepciones_Diario_X = mPercepciones_X / 365 * 30.4
                    mSueldoDiaroProyec_X = mSueldoDiario + mPercepciones_Diario_X
                    ' para esto de ocupan las tablas vigentes
                    ESASIST.CalculoReglamento113SinSubsEmp_(mSueldoDiaroProyec_X)

                    mISRDiferencia_X = ESASIST.ISPT - ESPTU.ISPT


                    If mPercepciones_Diario_X <> 0 Then
                        mFactor_X = mISRDiferencia_X / mPercepciones_Diario_X

                        ' Accumulates rather than assigns, so the 31 and 31A results add together;
                        ' the accumulator was zeroed before the 21 branch.
                        mISRCorrespondiente_X += mPercepciones_X * mFactor_X
                    Else
                        mISRCorrespondiente_X += 0
                    End If

                Else

                    mISRCorrespondiente_X += 0

                End If


                If .Item("31A").Reglamento = 86 Then   'Agregado 18-mar-2020

                    ' 31A uses its whole Total with no exempt part subtracted, and it overwrites
                    ' the 31 intermediates; only mISRCorrespondiente_X carries the 31 result
                    ' forward.
                    mPercepciones_X = .Item("31A").Total
                    mPercepciones_Diario_X = mPercepciones_X / 365 * 30.4
                    mSueldoDiaroProyec_X = mSueldoDiario + mPercepciones_Diario_X
                    ' para esto de ocupan las tablas vigentes
                    ESASIST.CalculoReglamento113SinSubsEmp_(mSueldoDiaroProyec_X)

                    mISRDiferencia_X = ESASIST.ISPT - ESPTU.ISPT


                    If mPercepciones_Diario_X <> 0 Then
                        mFactor_X = mISRDiferencia_X / mPercepciones_Diario_X

                        mISRCorrespondiente_X += mPercepciones_X * mFactor_X
                    Else
                        mISRCorrespondiente_X += 0
                    End If

                Else

                    mISRCorrespondiente_X += 0

                End If

                ' Always overwrites 51B, even when no branch applies; the 51B Cap1 was already
                ' read earlier in the method, so that read is unaffected.
                .Item("51B").Total = mISRCorrespondiente_X + mISRCorrespondiente

                ' A negative sum, which can occur when the projected tax difference is negative,
                ' is clamped to zero.
                If .Item("51B").Total < 0 Then .Item("51B").Total = 0

            End With

        Catch ex As Exception

            ' The method returns normally after the message; 51B keeps whatever value it had if
            ' the failure came before the write.
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla; its exceptions are shown to
    ''' the user instead of propagating to the caller.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes monthly-adjusted ISR for the period. The base is the month-to-date PGR1 and PSGR at
    ''' month end or once the month's days are covered; otherwise, the current amounts are
    ''' extrapolated to the whole month. Bracket tax and the table-115 credit are then reduced by
    ''' what was already withheld this month, or scaled back to the days worked. The results are
    ''' netted into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim DiasProyecta As Integer
        Dim TOTALDIAS_MES As Integer
        Dim CALC_TRABAJADOR_ACTUAL As CLS_TRABAJADORc
        Try
            CALC_TRABAJADOR_ACTUAL = mTRABAJADOR
            With mCONCEPTOS

                DiasProyecta = gPARAMS02.DiasProyecta
                Dim DiasBase As Integer
                Dim Buscar As Integer
                Dim DIASCOTIZADOS As Double
                Dim ISPT_PROYEC As Double

                Dim ISRTOTAL As Double
                Dim ISRMES As Double
                Dim SUBSEMP As Double
                Dim DIASPAGADOS As Double

                DiasBase = mPERIODO.Dias
                Dim mSEMS As Integer
                Dim mDIASMES As Integer
                Dim COTIZA2 As Double

                Dim IMP As Double, CRED As Double, ImpSUBS As Double, impNeto As Double

                ' Month span in days: 7 per sequence when Categoria starts with "S", else 15; four
                ' weekly sequences give 28, two others give 30.
                mSEMS = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7 * mPERIODO.SecuenciasMes, 15 * mPERIODO.SecuenciasMes)

                If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                    DiasBase = DiasBase + 1
                End If

                ' Days counted for the current period: seven day concepts minus absences in DAUS.
                DIASCOTIZADOS = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total + .Item("DIASX").Total
                DIASCOTIZADOS = DIASCOTIZADOS - .Item("DAUS").Total

                ' Same day count taken from the month-to-date accumulators, so the sum with
                ' DIASCOTIZADOS tells whether the month span has been covered.
                COTIZA2 = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DFXV").AcumuladoMensual + mANUALES.Item("DIASX").AcumuladoMensual
                COTIZA2 = COTIZA2 - mANUALES.Item("DAUS").AcumuladoMensual

                If (DIASCOTIZADOS + COTIZA2) > (mSEMS) Then
                    DIASPAGADOS = DiasBase
                End If

                ' A PGR1 Total of zero or less skips the tax calculation; IMP1, SUBS and CRED are
                ' zeroed instead.
                If .Item("PGR1").Total > 0 Then

                    If mPERIODO.IsMesFin Then
                        ' At month end the base is the month's full PGR1 plus PSGR, accumulated
                        ' and current, or 0 when no days were counted this period.
                        ISPT_PROYEC = IIf(DIASCOTIZADOS > 0,
                                     mANUALES.Item("PGR1").AcumuladoMensual +
                                     .Item("PGR1").Total +
                                     mANUALES.Item("PSGR").AcumuladoMensual +
                                     .Item("PSGR").Total, 0)
                    Else
                        If (DIASCOTIZADOS + COTIZA2) > (mSEMS) Then
                            ISPT_PROYEC = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total
                        Else
                            ' Extrapolates the period to the month: PGR1 plus PSGR of 5000 over 7
                            ' days with mSEMS 28 gives 20000. IIf evaluates both arguments, but
                            ' Double division by zero yields a non-finite value rather than
                            ' throwing, and the 0 branch is then taken.
                            ISPT_PROYEC = IIf(DIASCOTIZADOS > 0, (.Item("PGR1").Total + .Item("PSGR").Total) / DIASCOTIZADOS * mSEMS, 0)
                        End If
                    End If

                    ' A nonzero captured PGR1 replaces both the Total and the taxable base. The
                    ' first nonzero of Cap1, Cap2, Cap3 wins, and the Capturado flag is not
                    ' checked here.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ISPT_PROYEC = .Item("PGR1").Total
                    Else
                        If .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            ISPT_PROYEC = .Item("PGR1").Total
                        Else
                            If .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                ISPT_PROYEC = .Item("PGR1").Total
                            End If
                        End If
                    End If

                    ' All table rows are chosen by the same projected base.
                    Dim mTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISPT_PROYEC)
                    Dim mTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISPT_PROYEC)
                    Dim mTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISPT_PROYEC)

                    Dim mLimiteInferior115 As Double = mTablaImpuestos113.LimiteInferior
                    Dim mCuotaFija115 As Double = mTablaImpuestos113.CuotaFija
                    Dim mPorcentaje115 As Double = mTablaImpuestos113.Excedente / 100
                    ' Example with assumed row values: base 20000, LimiteInferior 15000, Excedente
                    ' 20, CuotaFija 1500 gives 5000 × 0.2 + 1500 = 2500.
                    Dim mImpuesto115 As Double = ((ISPT_PROYEC - mLimiteInferior115) * mPorcentaje115) + mCuotaFija115
                    ' The monthly tax becomes this period's part: at month end it is reduced by
                    ' the accumulated 51; mid-month past the month span, by the accumulated IMP1;
                    ' otherwise it is scaled to days worked, e.g. 2500/28*7 = 625.
                    If mPERIODO.IsMesFin Then
                        mImpuesto115 = mImpuesto115 - mANUALES.Item("51").AcumuladoMensual   ' A+B-C 
                    Else
                        If (DIASCOTIZADOS + COTIZA2) > (mSEMS) Then
                            mImpuesto115 = mImpuesto115 - mANUALES.Item("IMP1").AcumuladoMensual ' A+B-C
                        Else
                            mImpuesto115 = mImpuesto115 / mSEMS * DIASCOTIZADOS 'A/D*E
                        End If
                    End If

                    .Item("IMP1").Total = mImpuesto115

                    ' Unlike the PGR1 and CRED overrides, the IMP1 override applies only when the
                    ' concept is marked Capturado.
                    If .Item("IMP1").Capturado = True Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            If .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            Else
                                If .Item("IMP1").Cap3 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap3
                                End If
                            End If
                        End If
                    End If
                    ' This routine never computes a subsidy; SUBS is always zero.
                    .Item("SUBS").Total = 0

                    Dim mCuotaFija116 As Double = mTablaImpuestos115.CuotaFija
                    If mPERIODO.IsMesFin Then
                        ' At month end the accumulated 51A is added; since this routine stores
                        ' negative nets in 51A, a negative accumulation lowers the credit.
                        mCuotaFija116 = mCuotaFija116 + mANUALES.Item("51A").AcumuladoMensual
                    Else

                        If (DIASCOTIZADOS + COTIZA2) > (mSEMS) Then
                            mCuotaFija116 = mCuotaFija116 - mANUALES.Item("CRED").AcumuladoMensual
                        Else
                            ' Same day scaling as the tax, so tax and credit stay proportional to
                            ' days worked.
                            mCuotaFija116 = mCuotaFija116 / mSEMS * DIASCOTIZADOS
                        End If
                    End If

                    .Item("CRED").Total = mCuotaFija116

                    ' The CRED override is applied regardless of the Capturado flag.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        If .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        Else
                            If .Item("CRED").Cap3 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap3
                            End If
                        End If
                    End If

                Else

                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0

                End If

                ' The sign of the net decides which concept carries it. When it is exactly zero,
                ' neither 51 nor 51A is written, and both keep their prior Totals.
                impNeto = (.Item("IMP1").Total) - (.Item("CRED").Total)


                If impNeto > 0 Then
                    .Item("51").Total = impNeto
                    .Item("51A").Total = 0
                ElseIf impNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = impNeto
                End If

                ' Capturing 51 clears 51A even when no Cap is nonzero. The 51A check runs
                ' afterwards, so when both are captured, 51A wins and 51 becomes 0.
                If .Item("51").Capturado = True Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    Else
                        If .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        Else
                            If .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If
                    End If

                End If

                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    Else
                        If .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        Else
                            If .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                        End If
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & CALC_TRABAJADOR_ACTUAL.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Applies the table-113 bracket tax to the 45A Total as a single amount. There is no credit,
    ''' no proration, no month-to-date adjustment and no captured override. IMP1 and 51 receive the
    ''' tax, while CRED and 51A are zeroed. Example with assumed row values: 8000 against
    ''' LimiteInferior 7000, Excedente 10, CuotaFija 400 gives 500.
    ''' </summary>
    Public Overridable Function d_51_ISPTSINSUBS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim CALC_TRABAJADOR_ACTUAL As CLS_TRABAJADORc
        Try
            CALC_TRABAJADOR_ACTUAL = mTRABAJADOR
            With mCONCEPTOS
                Dim BRUTO As Double
                Dim LIMINF As Double, CTAFIJ As Double, PORSIM As Double
                Dim COLCHON7 As Double
                Dim BASEISR As Double
                Dim IMSS As Double
                Dim ISRCOMPLETO As Double
                Dim DiasProyecta As Integer


                BRUTO = .Item("45A").Total

                ' Cleared before the table lookup, so IMP1 and CRED are already zero if the lookup
                ' throws.
                .Item("IMP1").Total = 0
                .Item("CRED").Total = 0
                Dim mTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BRUTO)

                LIMINF = mTablaImpuestos113.LimiteInferior
                CTAFIJ = mTablaImpuestos113.CuotaFija
                PORSIM = mTablaImpuestos113.Excedente / 100
                COLCHON7 = (BRUTO - LIMINF) * PORSIM + CTAFIJ
                .Item("IMP1").Total = COLCHON7

                ISRCOMPLETO = .Item("IMP1").Total

                .Item("51").Total = ISRCOMPLETO

                .Item("51A").Total = 0

            End With
        Catch ex As Exception

            MessageBox.Show("d_51_ISPTSINSUBS_ (" & CALC_TRABAJADOR_ACTUAL.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Projects the month's income as current PGR1 plus the month-to-date PGR1 plus SueldoDiario
    ''' for the pay days still to come. It then takes bracket tax and credit on that projection
    ''' minus what was already accumulated. The net goes to 51 or 51A, prorated by days at month end
    ''' and, for TipoNomina "6", by non-absent days mid-month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim CALC_TRABAJADOR_ACTUAL As CLS_TRABAJADORc
        Try
            CALC_TRABAJADOR_ACTUAL = mTRABAJADOR
            With mCONCEPTOS

                Dim DiasDesdeHoy As Integer
                Dim DiasProyectados As Integer
                Dim SUELDOBASE As Double
                Dim COLCHON6 As Double
                Dim diasp As Double

                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim PorcentajeExedente As Double
                Dim ProyectadoImpuesto As Double


                Dim SUELDOBASEP As Double
                Dim ISRCOMPLETO As Double
                Dim IVASCRED As Double
                Dim IMPCRED As Double
                Dim SUMAPRO = 0
                Dim ProyectadoCredito As Double


                ' Sequences left in the month including the current one: SecuenciasMes 4 and
                ' SecuenciaActual 2 give 3; values of zero or less are raised to 1 below.
                DiasDesdeHoy = mPERIODO.SecuenciasMes - (mPERIODO.SecuenciaActual) + 1

                ' DEP counts the current period's paid days from three concepts; PasadoAcumDep
                ' adds the month-to-date accumulations of the same three.
                Dim DEP As Integer = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                Dim PasadoAcumDep As Integer = DEP + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                If DiasDesdeHoy <= 0 Then DiasDesdeHoy = 1
                Dim DiasDesdePagoF As Integer
                Dim mDiasPago As Integer
                Dim TOTALDEPS As Integer

                ' For TipoNomina other than "6", days per payment come from Categoria, with an
                ' exact match on "SEMANAL" giving 7; for "6", DEP itself is used.
                If (mPERIODO.TipoNomina.ToString.Trim <> "6") Then

                    mDiasPago = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                Else
                    mDiasPago = DEP

                End If


                ' At month end nothing is projected. Otherwise the current payment is subtracted
                ' back out, since it is already in PGR1: 3 sequences of 7 days give 21, then 14.
                DiasDesdePagoF = IIf(mPERIODO.IsMesFin, 0, DiasDesdeHoy * mDiasPago)

                If DiasDesdePagoF > 0 Then DiasDesdePagoF = DiasDesdePagoF - mDiasPago 'se resto el 16/oct/2012


                ' The month's total days always come from Categoria, including for TipoNomina "6":
                ' 2 sequences × 15 = 30.
                TOTALDEPS = mPERIODO.SecuenciasMes * (IIf(mPERIODO.Categoria = "SEMANAL", 7, 15))


                ' A captured PGR1 takes Cap1 as the entire monthly base, without accumulation or
                ' projection; only Cap1 is consulted here.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    ProyectadoImpuesto = .Item("PGR1").Total
                Else
                    ' Example: PGR1 3000, accumulated 3000, SueldoDiario 200, 14 days ahead gives
                    ' 8800.
                    ProyectadoImpuesto = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * DiasDesdePagoF
                End If
                ' Tested after the possible override, so a captured PGR1 whose Cap1 is 0 zeroes
                ' IMP1, CRED and SUBS.
                If .Item("PGR1").Total > 0 Then

                    Dim mTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ProyectadoImpuesto)
                    Dim mTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ProyectadoImpuesto)
                    Dim mTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ProyectadoImpuesto)


                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LimiteInferior = mTablaImpuestos113.LimiteInferior

                        CuotaFija = mTablaImpuestos113.CuotaFija
                        PorcentajeExedente = mTablaImpuestos113.Excedente / 100

                        ' ProyectadoImpuesto is reused: from here on it holds the monthly tax, not
                        ' the base.
                        ProyectadoImpuesto = ((ProyectadoImpuesto - LimiteInferior) * PorcentajeExedente) + CuotaFija 'ProyectadoImpuesto ME DA EL ISR

                        ' Subtracting the tax already accumulated this month leaves only this
                        ' period's increment in IMP1.
                        .Item("IMP1").Total = ProyectadoImpuesto - mANUALES.Item("IMP1").AcumuladoMensual
                    End If
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ProyectadoCredito = mTablaImpuestos115.CuotaFija
                        ' The credit is made incremental the same way as the tax.
                        .Item("CRED").Total = ProyectadoCredito - mANUALES.Item("CRED").AcumuladoMensual
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                Dim IMPNETO As Double = .Item("IMP1").Total - .Item("CRED").Total

                If IMPNETO > 0 Then
                    If mPERIODO.IsMesFin = False Then
                        ' Mid-month, the accumulated 51A is subtracted; a negative accumulation
                        ' therefore raises 51.
                        .Item("51").Total = IMPNETO - mANUALES.Item("51A").AcumuladoMensual
                    Else

                        ' At month end the net is prorated by non-absent days over the month's
                        ' days: 600/30*(30−2) = 560.
                        .Item("51").Total = (IMPNETO - mANUALES.Item("51A").AcumuladoMensual) / TOTALDEPS * (PasadoAcumDep - .Item("DAUS").Total)
                    End If
                    .Item("51A").Total = 0
                ElseIf IMPNETO < 0 Then
                    If mPERIODO.IsMesFin = False Then
                        If (mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                            .Item("51A").Total = IMPNETO
                        Else

                            ' For TipoNomina "6" mid-month, the negative net keeps only its
                            ' non-absent share: −300/15*(15−3) = −240.
                            .Item("51A").Total = (IMPNETO / DEP * (DEP - .Item("DAUS").Total))


                        End If

                    Else


                        .Item("51A").Total = (IMPNETO / TOTALDEPS * (PasadoAcumDep - .Item("DAUS").Total))

                    End If
                    .Item("51").Total = 0

                End If

                ' Overrides run 51 first and 51A second, so when both are captured 51A is kept and
                ' 51 becomes 0.
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado = True Then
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
            MessageBox.Show("d_51_ISPT_Proyecta (" & CALC_TRABAJADOR_ACTUAL.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through; its exceptions are
    ''' shown instead of propagated.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal Operacion As String)

        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Annualizes nothing and accumulates nothing. It projects the period's PGR1 to the global
    ''' DiasProyecta, takes bracket tax and the table-115 credit on that amount, and scales both
    ''' back to the days counted. Example: PGR1 1500 over 5 days with DiasProyecta 30 gives a base
    ''' of 9000, whose tax and credit are each multiplied by 5/30.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim CALC_TRABAJADOR_ACTUAL As CLS_TRABAJADORc
        Try
            CALC_TRABAJADOR_ACTUAL = mTRABAJADOR
            With mCONCEPTOS
                Dim DiasProyecta As Double
                Dim DiasParaPago As Integer
                Dim DIASCOTIZADOS As Double
                Dim SUELDOBASE As Double
                Dim COLCHON6 As Double

                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim PorcentajeExedente As Double
                Dim ProyectadoImpuesto As Double

                Dim TIE1 As Double
                Dim SUELDOBASEP As Double
                Dim ISRCOMPLETO As Double
                Dim IVASCRED As Double
                Dim IMPCRED As Double

                Dim ProyectadoCredito As Double
                DiasProyecta = gPARAMS02.DiasProyecta


                ' Unlike d_51_ISPT_, the day count excludes DIASX.
                DIASCOTIZADOS = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total
                DIASCOTIZADOS = DIASCOTIZADOS - .Item("DAUS").Total

                If .Item("PGR1").Total > 0 Then
                    ' No counted days gives a base of 0, unless a captured PGR1 replaces it.
                    ProyectadoImpuesto = IIf(DIASCOTIZADOS > 0, .Item("PGR1").Total / DIASCOTIZADOS * DiasProyecta, 0)
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ProyectadoImpuesto = .Item("PGR1").Total
                    Else
                        If .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            ProyectadoImpuesto = .Item("PGR1").Total
                        Else
                            If .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                ProyectadoImpuesto = .Item("PGR1").Total
                            End If
                        End If

                    End If

                    Dim mTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ProyectadoImpuesto)
                    Dim mTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ProyectadoImpuesto)
                    Dim mTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ProyectadoImpuesto)

                    LimiteInferior = mTablaImpuestos113.LimiteInferior

                    CuotaFija = mTablaImpuestos113.CuotaFija
                    PorcentajeExedente = mTablaImpuestos113.Excedente / 100

                    ProyectadoImpuesto = ((ProyectadoImpuesto - LimiteInferior) * PorcentajeExedente) + CuotaFija
                    ' Scales the projected monthly tax back to counted days, e.g. 900/30*5 = 150;
                    ' with zero counted days the tax becomes 0 even when a captured base was used.
                    ProyectadoImpuesto = ProyectadoImpuesto / DiasProyecta * DIASCOTIZADOS

                    .Item("IMP1").Total = ProyectadoImpuesto

                    If .Item("IMP1").Capturado = True Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            If .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            Else
                                If .Item("IMP1").Cap3 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap3
                                End If
                            End If
                        End If
                    End If
                    .Item("SUBS").Total = 0

                    ProyectadoCredito = mTablaImpuestos115.CuotaFija

                    ' The credit uses the same DiasProyecta-to-days scaling as the tax, keeping
                    ' the net proportional.
                    ProyectadoCredito = ProyectadoCredito / DiasProyecta * DIASCOTIZADOS

                    .Item("CRED").Total = ProyectadoCredito
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        If .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        Else
                            If .Item("CRED").Cap3 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap3
                            End If
                        End If
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0

                End If
                ' SUBS enters the subtraction but is always zero in this routine; a net of exactly
                ' zero leaves 51 and 51A untouched.
                Dim IMPNETO As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If IMPNETO > 0 Then
                    .Item("51").Total = IMPNETO
                    .Item("51A").Total = 0


                ElseIf IMPNETO < 0 Then

                    .Item("51").Total = 0
                    .Item("51A").Total = IMPNETO

                End If


                ' Capturing 51 clears 51A; the later 51A check overrides 51 when both are
                ' captured.
                If .Item("51").Capturado = True Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    Else
                        If .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        Else
                            If .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If
                    End If
                End If

                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    Else
                        If .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        Else
                            If .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & CALC_TRABAJADOR_ACTUAL.Clave.Trim & "): " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Runs two projections of the month: the current one includes SueldoDiario for the remaining
    ''' pay days, and the previous one has only what was paid so far. Mid-month, IMP1 and CRED are
    ''' the differences between the two; at month end they are the current values minus the
    ''' accumulated IMP1 and CRED. A first payment of the month is then prorated by days, and the
    ''' net is adjusted at month end according to TipoNomina "6" and whether the tax exceeded the
    ''' credit.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProporcionInversa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim CALC_TRABAJADOR_ACTUAL As CLS_TRABAJADORc
        Try
            CALC_TRABAJADOR_ACTUAL = mTRABAJADOR
            With mCONCEPTOS

                Dim DiasDesdeHoy As Integer
                Dim DiasParaPago As Integer
                Dim DiasProyectados As Integer
                Dim DIASRESTANTES As Integer
                Dim SUELDOBASE As Double
                Dim COLCHON6 As Double

                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim PorcentajeExedente As Double
                Dim ProyectadoImpuesto As Double
                Dim ProyectadoImpuestoAnt As Double

                Dim TIE1 As Double
                Dim SUELDOBASEP As Double
                Dim ISRCOMPLETO As Double
                Dim IVASCRED As Double
                Dim IMPCRED As Double

                Dim ProyectadoCredito As Double
                Dim ProyectadoCreditoANT As Double

                DiasDesdeHoy = mPERIODO.SecuenciasMes - (mPERIODO.SecuenciaActual) + 1

                Dim DEP As Integer = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                Dim PasadoAcumDep As Integer = DEP + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                ' Days paid before this period; zero marks the first payment of the month, which
                ' triggers the advance-payment proration.
                Dim PasadoAcumDepAnt As Integer = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                If DiasDesdeHoy <= 0 Then DiasDesdeHoy = 1
                Dim DiasDesdePagoF As Integer
                Dim DiasDesdePagoFAnt As Integer


                Dim mDiasPago As Integer
                Dim TOTALDEPS As Integer
                Dim mDiasPagoAnt As Integer ' no usado
                ' Pay days come only from Categoria here. Unlike d_51_ISPT_Proyecta, the current
                ' payment is not subtracted from the projected days: 3 sequences × 15 = 45.
                mDiasPago = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)
                DiasDesdePagoF = IIf(mPERIODO.IsMesFin, 0, DiasDesdeHoy * mDiasPago)
                mDiasPagoAnt = mDiasPago
                TOTALDEPS = mPERIODO.SecuenciasMes * mDiasPago

                'Periodo Actual
                ProyectadoImpuesto = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mTRABAJADOR.SueldoDiario * DiasDesdePagoF
                'Periodo Anterior
                ProyectadoImpuestoAnt = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual


                ' IMPMAS records whether the current projection's tax exceeds its credit; only the
                ' negative-net month-end branch reads it.
                Dim IMPMAS As Boolean = False
                If .Item("PGR1").Total > 0 Then

                    Dim mTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ProyectadoImpuesto)
                    Dim mTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ProyectadoImpuesto)
                    Dim mTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ProyectadoImpuesto)

                    'Hay ISR a Retener Periodo Actual
                    LimiteInferior = mTablaImpuestos113.LimiteInferior
                    CuotaFija = mTablaImpuestos113.CuotaFija
                    PorcentajeExedente = mTablaImpuestos113.Excedente / 100
                    ProyectadoImpuesto = ((ProyectadoImpuesto - LimiteInferior) * PorcentajeExedente) + CuotaFija 'ProyectadoImpuesto ME DA EL ISR

                    ' The credit comes from the table-115 row of the current projection.
                    IMPCRED = mTablaImpuestos115.CuotaFija


                    ' DIFERENIS2 first holds tax minus credit to set IMPMAS, then is reused as the
                    ' IMP1 increment.
                    Dim DIFERENIS2 As Double = ProyectadoImpuesto - IMPCRED
                    Dim IMPAcumuladoMes As Double = mANUALES.Item("IMP1").AcumuladoMensual
                    Dim CREDAcumuladoMes As Double = mANUALES.Item("CRED").AcumuladoMensual


                    If DIFERENIS2 > 0 Then
                        IMPMAS = True
                    End If

                    Dim CRED As Double
                    'ISR del Mes Anterior
                    If mPERIODO.IsMesFin = False Then
                        ' Rows are looked up again for the previous-only base. Example with
                        ' assumed values: current tax 1000 against previous 250 gives IMP1 750;
                        ' current credit 200 against previous 300 gives CRED −100.
                        Dim mTablaImpuestosAnt113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ProyectadoImpuestoAnt)
                        Dim mTablaImpuestosAnt114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ProyectadoImpuestoAnt)
                        Dim mTablaImpuestosAnt115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ProyectadoImpuestoAnt)

                        LimiteInferior = mTablaImpuestosAnt113.LimiteInferior
                        CuotaFija = mTablaImpuestosAnt113.CuotaFija
                        PorcentajeExedente = mTablaImpuestosAnt113.Excedente / 100
                        ProyectadoImpuestoAnt = ((ProyectadoImpuestoAnt - LimiteInferior) * PorcentajeExedente) + CuotaFija 'ProyectadoImpuestoAnt ME DA EL ISR

                        ProyectadoCreditoANT = mTablaImpuestosAnt115.CuotaFija

                        DIFERENIS2 = ProyectadoImpuesto - ProyectadoImpuestoAnt
                        CRED = IMPCRED - ProyectadoCreditoANT


                    Else
                        ' At month end the increment is taken against what was actually
                        ' accumulated rather than against a recomputed previous projection.
                        DIFERENIS2 = ProyectadoImpuesto - mANUALES.Item("IMP1").AcumuladoMensual
                        CRED = IMPCRED - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    .Item("IMP1").Total = DIFERENIS2
                    .Item("CRED").Total = CRED
                    .Item("SUBS").Total = 0

                    ' The IMP1 override is applied before netting, but is applied again after
                    ' netting using Cap1 only.
                    If .Item("IMP1").Capturado = True Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If
                    ' The CRED override is applied regardless of Capturado here, and again after
                    ' netting when Capturado is set.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' pagos adelantados

                If PasadoAcumDepAnt = 0 Then
                    ' A first payment of the month keeps only its share of the monthly tax and
                    ' credit: 750/30*15 = 375. This runs after the overrides, so captured values
                    ' are scaled too.
                    .Item("IMP1").Total = .Item("IMP1").Total / TOTALDEPS * (DEP)
                    .Item("CRED").Total = .Item("CRED").Total / TOTALDEPS * (DEP)


                End If
                ' fin de pagos adelantado


                Dim IMPNETO As Double = .Item("IMP1").Total - .Item("CRED").Total

                If IMPNETO > 0 Then

                    ' At month end, TipoNomina other than "6" leaves a positive net unchanged when
                    ' both accumulated 51 and 51A are nonzero, and otherwise subtracts the
                    ' accumulated 51A; type "6" is prorated by DEP over TOTALDEPS.
                    If mPERIODO.IsMesFin = True Then
                        If (mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                            If mANUALES.Item("51").AcumuladoMensual <> 0 And mANUALES.Item("51A").AcumuladoMensual <> 0 Then
                                IMPNETO += 0

                            Else
                                IMPNETO = IMPNETO - mANUALES.Item("51A").AcumuladoMensual
                            End If
                        Else
                            IMPNETO = IMPNETO / TOTALDEPS * (DEP)
                        End If
                    End If

                    .Item("51").Total = IMPNETO
                    .Item("51A").Total = 0
                ElseIf IMPNETO < 0 Then

                    If mPERIODO.IsMesFin = True Then

                        ' A negative net at month end stays as is for non-"6" payrolls when tax
                        ' exceeded credit, and type "6" is prorated. Otherwise, the accumulated 51
                        ' is subtracted first; for non-"6" payrolls that subtraction is skipped
                        ' when both accumulations are nonzero.
                        If IMPMAS = True Then
                            If (mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                                IMPNETO += 0
                            Else
                                IMPNETO = IMPNETO / TOTALDEPS * (DEP)
                            End If

                        Else
                            If (mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                                If mANUALES.Item("51").AcumuladoMensual <> 0 And mANUALES.Item("51A").AcumuladoMensual <> 0 Then
                                    IMPNETO += 0

                                Else
                                    IMPNETO = IMPNETO - mANUALES.Item("51").AcumuladoMensual
                                End If
                            Else
                                IMPNETO = IMPNETO - mANUALES.Item("51").AcumuladoMensual
                                IMPNETO = IMPNETO / TOTALDEPS * (DEP)
                            End If

                        End If

                    End If

                    .Item("51").Total = 0
                    .Item("51A").Total = IMPNETO

                End If

                ' Same override order as the other routines: a captured 51A wins over a captured
                ' 51.
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado = True Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If

                ' These final overrides run after 51 and 51A are set, so they change only the
                ' reported IMP1 and CRED, not the net; they take Cap1 even when it is zero.
                If .Item("IMP1").Capturado = True Then
                    .Item("IMP1").Total = .Item("IMP1").Cap1
                End If

                If .Item("CRED").Capturado = True Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                End If

            End With

        Catch ex As Exception
            ' The message includes the worker's Clave so the failing record can be identified in a
            ' batch run.
            MessageBox.Show("d_51_ISPT_ProporcionInversa (" & CALC_TRABAJADOR_ACTUAL.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
End Class
