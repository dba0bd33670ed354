' Computes payroll concept amounts for one worker and period by reading and writing entries of the
' keyed concept collection mCONCEPTOS, so each method's output is the input of a later one. The
' perception methods add their taxable share into "PGR1" (and, for vouchers, their exempt share
' into "EXEN"), and d_51_ISPT_ and d_51_ISPT_SegunTabla then read "PGR1", so perceptions have to
' run before the tax methods. Where values were captured by hand, the first nonzero of Cap1, Cap2
' and Cap3 usually replaces the computed Total. Every method catches its own exception, shows it
' in a message box and returns Nothing, so after a failure the collection can be left partly
' updated.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports ESPIRIT.MINETRA_FUNCTIONS
Imports ESPIRIT.MINETRA_UTILS.CALCULOS
Imports ESPIRIT.CATALOGOS.ESTRUCTURAS
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINAS
Imports LORVAVEX.ESPIRIT.CATALOGOS.ESTRUCTURAS

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is not captured, the total is concept "54"'s annual accumulation minus half
    ''' of concept "71"'s current total. For example, 10,000 accumulated and 800 in "71" give 9,600.
    ''' When it is captured, the first nonzero of Cap1, Cap2 and Cap3 wins, and all zero gives 0.
    ''' Neither "PGR1" nor "EXEN" is touched here.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("43A")
            With mCONCEPTO

                If Not .Capturado Then
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                Else
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Finds the voucher amount, either captured or as a per-day rate from the extra-data table
    ''' times the days. It caps and rounds that amount, stores it in "45", then splits it into an
    ''' exempt part and a taxable part. The exempt part goes to "EX49" and "EXEN", and the taxable
    ''' part is added to "PGR1".
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
            With mTRABAJADOR
            With mCONCEPTOS

                ' Days here are "DVIG" plus "DVAC" only, with no "DPEND". Assigning the sum to
                ' Integer rounds any fractional day total.
                Dim diasVigPeriodo As Integer = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total)

                ' The same salary value feeds both the cap below and the exempt limit computed
                ' later.
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                ' The cap is the salary times 15.2, rounded to whole units, e.g. 200 gives 3,040.
                Dim ValesDespensaEXENTOS_ As Double = SalarioMinimo * 15.2
                ValesDespensaEXENTOS_ = Math.Round(ValesDespensaEXENTOS_, 0)
                Dim Vales_Despensa_ As Double
                Dim Suma_Vales_Despensa As Double = 0

                If mCONCEPTOS("45").Capturado Then
                    ' A captured amount comes only from Cap1, unlike most other concepts in this
                    ' class, which fall through to Cap2 and Cap3.
                    Vales_Despensa_ = mCONCEPTOS("45").Cap1

                Else
                    Dim dt As DataRow()
                    ' Looks up the worker's row by trimmed key. Single quotes are doubled so the
                    ' key stays inside the filter's string literal. Only the first match is used,
                    ' and with no match the sum stays 0.
                    dt = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    If dt.Length > 0 Then
                        ' A DBNull rate counts as 0. The per-day rate is multiplied by the period
                        ' days, e.g. 50 per day for 15 days gives 750.
                        Suma_Vales_Despensa = CDbl(IIf(Not IsDBNull(dt(0).Item("vales_despensa")), dt(0).Item("vales_despensa"), 0))
                        Suma_Vales_Despensa *= (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total)
                    End If

                    Vales_Despensa_ = Suma_Vales_Despensa

                End If

                'VALIDACION DE TOPE
                If Vales_Despensa_ > ValesDespensaEXENTOS_ Then
                    ' Above the cap, the amount becomes the cap itself, e.g. 3,200 against a cap
                    ' of 3,040 becomes 3,040.
                    Vales_Despensa_ = ValesDespensaEXENTOS_
                End If

                ' ---------------REDONDEO HACIA ARRIBA -----------------

                If Vales_Despensa_ - Math.Truncate(CDec(Vales_Despensa_)) > 0.5 Then
                    ' Rounds up only when the fraction is strictly above one half. For example,
                    ' 750.6 becomes 751, while 750.5 and 750.4 truncate to 750.
                    Vales_Despensa_ = Math.Truncate(CDec(Vales_Despensa_)) + 1
                Else
                    Vales_Despensa_ = Math.Truncate(CDec(Vales_Despensa_))
                End If

                ' The rounded, capped amount is what the exempt split below measures against.
                mCONCEPTOS("45").Total = Vales_Despensa_

                ' The variable is reused as the exempt limit for this period: the salary times the
                ' period days, e.g. 200 × 15 = 3,000.
                ValesDespensaEXENTOS_ = SalarioMinimo * diasVigPeriodo

                ' The exempt part is the smaller of the total and the limit. For example, a total
                ' of 3,040 against a limit of 3,000 makes 3,000 exempt and leaves 40 taxable.
                Dim mExentoCalculo As Double = IIf(mCONCEPTOS("45").Total <= ValesDespensaEXENTOS_, mCONCEPTOS("45").Total, ValesDespensaEXENTOS_)

                mCONCEPTOS("EX49").Total = mExentoCalculo
                ' "EXEN" and "PGR1" are accumulated with +=, so running this method twice for the
                ' same worker adds its amounts twice.
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX49").Total
                mCONCEPTOS("PGR1").Total += (mCONCEPTOS("45").Total - mCONCEPTOS("EX49").Total)

                ' The exempt part is also stored on concept "49", and its Gravado is worked out
                ' from "49"'s own Total, not from "45".
                mCONCEPTOS("49").Exento = mExentoCalculo
                mCONCEPTOS("49").Gravado = mCONCEPTOS("49").Total - mCONCEPTOS("49").Exento
            End With
            End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is treated as a number of days and paid at 40% of the daily wage, e.g. 500 per day for
    ''' 3 days gives 600. Cap2 or Cap3 are taken as plain amounts. When all are zero, Total keeps
    ''' whatever value it already had. The whole total is added to "PGR1" and marked fully taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero captured value as the total, or keeps the prior total when none is
    ''' set. It then adds the total to "PGR1" with nothing exempt.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies only when concept "31" has Reglamento 86. It takes the taxable part of "31", scales
    ''' it to a monthly share, and finds the tax increase that this share causes on a month of
    ''' salary. That increase per unit of share is then applied to the whole taxable part, and the
    ''' result is written to "51B". In any other case, "51B" becomes 0.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mImpuestos_SIN_PTU As New CLS_IMPUESTOS
        Dim mImpuestos_CON_PTU As New CLS_IMPUESTOS
        Dim mImpuestos_AUX As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                ' Month length comes from the period's start date, e.g. 28 for February in a
                ' non-leap year. The base is the daily wage times that many days.
                Dim mdiasXaguinaldo As Integer = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO.FechaInicial))
                Dim SueldoXdiasXaguinaldo As Double = mTRABAJADOR.SueldoDiario * mdiasXaguinaldo
                'Calcular sin considerar PTU  
                mImpuestos_SIN_PTU.CalculoReglamento113SinSubsEmp_(SueldoXdiasXaguinaldo)

                Dim AjustedeISPTPTU As Double
                If .Item("31").Reglamento = 86 Then
                    'CALCULAR PAGO CON REGLAMENTO 86    
                    Dim AguinaxlimiteEXENTO As Double = .Item("31").Total - .Item("EX31").Total
                    ' The taxable part is turned into a per-day amount and multiplied by 30.4,
                    ' e.g. 3,650 gives 10 per day and a share of 304.
                    Dim PTU_X_Dias_X_Limite As Double = (AguinaxlimiteEXENTO / 365) * 30.4 'a 31 dia son 366
                    Dim SueldoXdiasXaguinaldoXPTU As Double = SueldoXdiasXaguinaldo + PTU_X_Dias_X_Limite

                    'Calcular el ISPT =   Calculo del impuesto con el PTU
                    mImpuestos_CON_PTU.CalculoReglamento113SinSubsEmp_(SueldoXdiasXaguinaldoXPTU)

                    'diferencia del ispt con y sin PTU proporcional entre el PTU y lo dividimos entre el total del PTU
                    Dim AjuestXISPT_SIN_PTU As Double = (mImpuestos_CON_PTU.ISPT - mImpuestos_SIN_PTU.ISPT)
                    If PTU_X_Dias_X_Limite <> 0 Then
                        ' If adding the share of 304 raises the tax by 30.4, the factor is 0.1,
                        ' and the adjustment on the full 3,650 is 365.
                        Dim X_factor_X_PTU = (AjuestXISPT_SIN_PTU / PTU_X_Dias_X_Limite)
                        AjustedeISPTPTU = AguinaxlimiteEXENTO * X_factor_X_PTU
                    Else
                        ' A zero share means nothing of "31" is taxable, so no adjustment is made,
                        ' and the division is skipped.
                        AjustedeISPTPTU = 0
                    End If
                Else
                    AjustedeISPTPTU = 0
                End If
                'Ajuste de ISPT
                .Item("51B").Total = AjustedeISPTPTU

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_JALSARA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns the taxable income into a monthly-equivalent base and prices it with table 113, taking
    ''' the credit from table 115. Both are prorated to the days, and in months after the first they
    ''' are made cumulative against what was already accumulated. The net result goes to "51"
    ''' (positive) or "51A" (not positive). Being Overridable, it can be replaced in a derived
    ''' class.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Period days here include "DPEND", unlike the voucher calculation. The
                        ' accumulated days come from the monthly accumulations in mANUALES.
                        Dim diasVigPeriodo As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                        Dim diasVigAcumulados As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                        Dim mSUELDO_BASE_ As Double

                        If mPERIODO.IsMesInicio Then
                            If diasVigPeriodo > 0 Then
                                ' In the first month the base is the per-day taxable income scaled
                                ' by 30.4166, e.g. 6,000 over 15 days gives about 12,166.64.
                                mSUELDO_BASE_ = (.Item("PGR1").Total / diasVigPeriodo) * 30.4166
                            Else
                                mSUELDO_BASE_ = 0
                            End If
                        Else
                            'CALCULO DEL ISPT CONSIDERANDO LOS DIAS VIGENTES PLAZA 
                            mSUELDO_BASE_ = .Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual
                            ' The base uses current plus accumulated taxable income over current
                            ' plus accumulated days. VB treats a nonzero Double as True, so a zero
                            ' day total sets the base to 0 instead of dividing.
                            If diasVigPeriodo + diasVigAcumulados Then
                                mSUELDO_BASE_ /= (diasVigPeriodo + diasVigAcumulados)
                                mSUELDO_BASE_ *= 30.4166
                            Else
                                mSUELDO_BASE_ = 0
                            End If
                        End If

                        ' A captured "PGR1" replaces the taxable total. The base is then rebuilt
                        ' from this period's days alone, even outside the first month.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            mSUELDO_BASE_ = (.Item("PGR1").Total / diasVigPeriodo) * 30.4166
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            mSUELDO_BASE_ = (.Item("PGR1").Total / diasVigPeriodo) * 30.4166
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            mSUELDO_BASE_ = (.Item("PGR1").Total / diasVigPeriodo) * 30.4166
                        End If

                        ' All lookups are keyed by the monthly base. Table 113 supplies the tax
                        ' bracket, and table 115 supplies the credit.
                        Dim mTABLA_IMPUESTO_TRABAJADOR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSUELDO_BASE_)
                        Dim mTABLA_IMPUESTO_TRABAJADORsubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSUELDO_BASE_)
                        Dim mTABLA_IMPUESTO_TRABAJADORcredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSUELDO_BASE_)

                        Dim mLimInf, mCoutaFija, mfactorPorIncrem, mImpuestoMensual As Double
                        mLimInf = mTABLA_IMPUESTO_TRABAJADOR.LimiteInferior
                        mCoutaFija = mTABLA_IMPUESTO_TRABAJADOR.CuotaFija
                        mfactorPorIncrem = mTABLA_IMPUESTO_TRABAJADOR.Excedente / 100
                        ' Tax is the excess over the bracket's lower limit times its percentage,
                        ' plus the fixed fee. For example, a base of 12,166.64, a limit of 10,000,
                        ' 20% and a fee of 1,000 give about 1,433.33.
                        mImpuestoMensual = ((mSUELDO_BASE_ - mLimInf) * mfactorPorIncrem) + mCoutaFija

                        If mPERIODO.IsMesInicio Then
                            ' The monthly tax is brought down to the period's days, e.g. 1,433.33
                            ' / 30.4166 × 15 ≈ 706.84.
                            .Item("IMP1").Total = (mImpuestoMensual / 30.4166) * diasVigPeriodo
                        Else
                            ' After the first month, the tax owed for all days so far minus the
                            ' tax already accumulated is this period's amount. It goes negative
                            ' when earlier periods withheld too much.
                            .Item("IMP1").Total = ((mImpuestoMensual / 30.4166) * (diasVigPeriodo + diasVigAcumulados)) - mANUALES("IMP1").AcumuladoMensual
                        End If

                        ' The tax is overridden only when the concept is flagged Capturado, and
                        ' then by the first nonzero captured value.
                        If .Item("IMP1").Capturado Then
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If

                        ' Both are reset on every run and not computed again in this method.
                        .Item("SUBS").Total = 0
                        .Item("SUBN").Total = 0

                        Dim mCredito As Double
                        mCredito = mTABLA_IMPUESTO_TRABAJADORcredito.CuotaFija
                        ' The credit is the fixed fee from table 115, prorated the same way as the
                        ' tax. After the first month it is also reduced by the accumulated "CRED".
                        ' The first nonzero captured value replaces it below, without checking the
                        ' Capturado flag.
                        If mPERIODO.IsMesInicio Then
                            .Item("CRED").Total = (mCredito / 30.4166) * diasVigPeriodo
                        Else
                            .Item("CRED").Total = ((mCredito / 30.4166) * (diasVigPeriodo + diasVigAcumulados)) - mANUALES("CRED").AcumuladoMensual
                        End If

                        'CREDITO
                        'MANUAL
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If

                        ' A positive net goes to "51" and clears "51A". A zero or negative net is
                        ' stored as is in "51A", and "51" is cleared.
                        Dim mISR As Double = .Item("IMP1").Total - .Item("CRED").Total

                        If mISR > 0 Then
                            .Item("51").Total = mISR
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = mISR
                        End If

                        If .Item("IMP1").Total < 0 Then
                            ' A negative tax amount means earlier months over-withheld. Its
                            ' absolute value goes to "800", and both "51" and "51A" are cleared.
                            ' "800" is written only in this case.
                            .Item("800").Total = (.Item("IMP1").Total) * (-1)
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If

                        ' The "51" override needs the Capturado flag, while the "51A" override
                        ' below does not. Because neither clears the other, both can end up
                        ' nonzero.
                        If .Item("51").Capturado Then
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            Else
                                'no ha sido capturado
                            End If
                        End If
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        Else
                            'no ha sido capturado
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices the period's taxable total directly with the table named by the period, with no day
    ''' scaling or accumulation. When the taxable total is zero or negative, tax and subsidy are
    ''' both 0.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim ImpuestoxTabla As Double
        Dim SubsidioxTabla As Double

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim mGravable As Double = .Item("PGR1").Total
                    ImpuestoxTabla = 0.0
                    SubsidioxTabla = 0.0
                    If mGravable > 0 Then
                        ImpuestoxTabla = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mGravable)
                        SubsidioxTabla = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mGravable)
                    End If

                    .Item("IMP1").Total = ImpuestoxTabla
                    .Item("CRED").Total = SubsidioxTabla


                    Dim mISR As Double = .Item("IMP1").Total - .Item("CRED").Total
                    ' A net of exactly 0 leaves "51" and "51A" unchanged from before.
                    If mISR > 0 Then
                        .Item("51").Total = mISR
                        .Item("51A").Total = 0
                    ElseIf mISR < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mISR
                    End If
                    'MANUAL
                    If .Item("51").Capturado Then
                        ' A captured "51" forces "51A" to 0. The "51A" check below runs later, so
                        ' when both are captured, "51A" keeps its value and "51" ends at 0.
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        Else
                            'no ha sido capturado
                        End If
                    End If
                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        Else
                            'no ha sido capturado
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out two adjustments on a fixed 30-day salary base, both measured against the same tax
    ''' without extras, and writes their sum to "51B". One is for the taxable part of concept "30",
    ''' and the other is for the taxable part of "21". Each applies only when that concept has
    ''' Reglamento 86. In special periods that are not IsEspecial2, it also clears the regular tax
    ''' results.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mImpuestos_SIN_PTU As New CLS_IMPUESTOS
        Dim mImpuestos_CON_PTU As New CLS_IMPUESTOS
        Dim mImpuestos_CON_DESCANSO As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' Unlike the other method, the base always uses 30 days, whatever the month.
                Dim mdiasXaguinaldo As Integer = 30
                Dim SueldoXdiasXaguinaldo As Double = mTRABAJADOR.SueldoDiario * mdiasXaguinaldo
                'Calcular sin considerar PTU  
                mImpuestos_SIN_PTU.CalculoReglamento113SinSubsEmp_(SueldoXdiasXaguinaldo)

                Dim AjustedeISPT_LimiteExento As Double

                If .Item("30").Reglamento = 86 Then
                    'CALCULAR PAGO CON REGLAMENTO 86
                    If .Item("51B").Capturado Then
                        ' A captured "51B" takes precedence over a captured "51D". Either way only
                        ' Cap1 is read, and the computed adjustment for "30" is skipped.
                        AjustedeISPT_LimiteExento = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        AjustedeISPT_LimiteExento = .Item("51D").Cap1
                    Else
                        Dim AguinaxlimiteEXENTO As Double = .Item("30").Total - .Item("EX30").Total
                        ' The taxable part is spread over 365 days and multiplied by 30, e.g.
                        ' 7,300 gives a share of 600.
                        Dim AguinaxEXENTOXLIMdias As Double = (AguinaxlimiteEXENTO / 365) * mdiasXaguinaldo 'a 31 dia son 366 
                        Dim SueldoXdiasXaguinaldoXLIMITEuEXENTO As Double = SueldoXdiasXaguinaldo + AguinaxEXENTOXLIMdias

                        'Calcular el ISPT =   Calculo del impuesto con el monto del aguinaldo exento
                        mImpuestos_CON_PTU.CalculoReglamento113SinSubsEmp_(SueldoXdiasXaguinaldoXLIMITEuEXENTO)

                        'diferencia del ispt con y sin PTU proporcional entre el PTU y lo dividimos entre el total del PTU  
                        Dim AjuestXISPT_SIN_PTU As Double = (mImpuestos_CON_PTU.ISPT - mImpuestos_SIN_PTU.ISPT)
                        If AguinaxEXENTOXLIMdias <> 0 Then
                            Dim X_factor_X_PTU = (AjuestXISPT_SIN_PTU / AguinaxEXENTOXLIMdias)
                            ' If a share of 600 raises the tax by 60, the factor is 0.1, and the
                            ' adjustment on the full 7,300 is 730.
                            AjustedeISPT_LimiteExento = AguinaxlimiteEXENTO * X_factor_X_PTU
                        Else
                            AjustedeISPT_LimiteExento = 0
                        End If
                    End If
                Else
                    AjustedeISPT_LimiteExento = 0
                End If
                '--------------exento de P.T.U.---------------------------
                Dim AjustedeISPT_Descanso As Double
                ' Uses the same formula on "21" minus "EX21", with its own tax object. It is
                ' compared to the same baseline, so neither adjustment includes the other's
                ' amount.
                If .Item("21").Reglamento = 86 Then
                    'CALCULAR PAGO CON REGLAMENTO 86
                    Dim AguinaxlimiteEXENTO As Double = .Item("21").Total - .Item("EX21").Total
                    Dim AguinaxEXENTOXLIMdias As Double = (AguinaxlimiteEXENTO / 365) * mdiasXaguinaldo 'a 31 dia son 366
                    Dim SueldoXdiasXaguinaldoXLIMITEuEXENTO As Double = SueldoXdiasXaguinaldo + AguinaxEXENTOXLIMdias

                    'Calcular el ISPT =   Calculo del impuesto con el monto del aguinaldo exento
                    mImpuestos_CON_DESCANSO.CalculoReglamento113SinSubsEmp_(SueldoXdiasXaguinaldoXLIMITEuEXENTO)

                    'diferencia del ispt con y sin PTU proporcional entre el PTU y lo dividimos entre el total del PTU 
                    Dim AjuestXISPT_SIN_PTU As Double = (mImpuestos_CON_DESCANSO.ISPT - mImpuestos_SIN_PTU.ISPT)
                    If AguinaxEXENTOXLIMdias <> 0 Then
                        Dim X_factor_X_PTU = (AjuestXISPT_SIN_PTU / AguinaxEXENTOXLIMdias)
                        AjustedeISPT_Descanso = AguinaxlimiteEXENTO * X_factor_X_PTU
                    Else
                        AjustedeISPT_Descanso = 0
                    End If
                Else
                    AjustedeISPT_Descanso = 0
                End If '---------------------------------- total
                ''''''''''''''''''''  51B
                .Item("51B").Total = AjustedeISPT_LimiteExento + AjustedeISPT_Descanso
                ' These four are cleared after "51B" is set, so "51B" survives. Any earlier
                ' results from d_51_ISPT_ are wiped, which only holds if this method runs after
                ' it.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_JALSARA.d__REGLAMENTO_86_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Takes a CLS_TRABAJADOR, not the CLS_TRABAJADORc the other methods use. It derives an
    ''' effective rate as the tax on a month of salary over that salary, then applies it to "PGR3"
    ''' and writes the result to "51C". For example, 1,500 of tax on 15,000 gives 0.1, and a "PGR3"
    ''' of 4,000 gives 400. When the salary base is zero or negative, "51C" is left untouched.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim ImpuestoPTU As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim Prop As Double = 0


                Dim mdiasXaguinaldo As Integer = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO.FechaInicial))
                Dim SueldoXdiasXaguinaldo As Double = mTRABAJADOR.SueldoDiario * mdiasXaguinaldo

                If SueldoXdiasXaguinaldo > 0 Then
                    ' This calls CalculoReglamento113_, not the SinSubsEmp_ variant used by the
                    ' Reglamento 86 methods.
                    ImpuestoPTU.CalculoReglamento113_(SueldoXdiasXaguinaldo)
                    Prop = ImpuestoPTU.ISPT / SueldoXdiasXaguinaldo

                    'con este valor ahora ajustamos el ejercicio -------------------------------
                    Dim ImpuestoAjuste As Double = .Item("PGR3").Total * Prop

                    ''''''---  51C
                    .Item("51C").Total = ImpuestoAjuste

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_JALSARA.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("51D")

            With mCONCEPTO
                ' Only a captured concept is changed, and an uncaptured one keeps its prior total.
                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        ' When Cap3 is nonzero, a fixed 0.01 is stored and Cap1 is ignored.
                        .Total = 0.01
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces "51B" with the first nonzero captured value. Otherwise it keeps what the Reglamento
    ''' 86 methods wrote, so it needs to run after them for the override to stick.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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


    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            Dim mSalDif As Double
            ' A captured concept takes Cap1, or 0, and the balances are not consulted.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    ' Each matching balance row adds the smaller of its installment and its
                    ' remaining balance to the existing total. The remainder, floored at 0, is
                    ' stored as Saldo. For example, a balance of 1,000 with 300 due adds 300 and
                    ' leaves 700. A balance of 200 with 300 due adds 200 and leaves 0. With
                    ' several rows, Total accumulates, but Saldo reflects only the last one.
                    For Each mSALDO As CLS_SALDOS In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            mSalDif = mSALDO.Saldo - mSALDO.Descuento
                            mCONCEPTOS("51C").Total += IIf(mSalDif > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mSalDif > 0, mSalDif, 0)
                        End If
                    Next
                Else
                    'el concepto no se afecta
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount overrides everything. Otherwise no fee is charged below UMA * 1.0452.
    ''' Rates come from the newest dbPORCIMSS row dated no later than the period's end. With no row, every rate
    ''' and limit stays 0 and the total is 0.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            ' Percentage rates are read from the rates row. The two Integer values are multipliers
            ' of the daily UMA that cap the bases of the last two parts.
            Dim PdtCPT, PdtPDT, PdtCPR, PdtIVT, PdtCVT As Double
            Dim mIvSal, mCSVal As Integer

            Dim mSALARIO_MINIMO As Double = gPARAMS02.UMA_Diario
            Dim mSALARIO_MINIMO_10 As Double = gPARAMS02.UMA_Diario

            With mCONCEPTOS
                With mTRABAJADOR
                    Dim DVIGper As Integer

                    ' Absence days ("DAUS") are added only to the first three parts below.
                    DVIGper = mCONCEPTOS("DVIG").Total

                    'BUSCAR EL CONCEPTO 52-IMSS
                    mCONCEPTO = mCONCEPTOS("52")
                    With mCONCEPTO
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            'SOLO SI NO ES SALARIO MINIMO CARCULA EL IMSS

                            If mTRABAJADOR.SueldoIntegrado < (mSALARIO_MINIMO * 1.0452) Then
                                '18 09 2015 se cambia el sbcporpers por SueldoIntegrado
                                mCONCEPTOS("52").Total = 0
                            Else
                                Dim mSBC As Double =
                                 ((mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total) +
                                mCONCEPTOS("30").Total) / 365
                                mSBC = ((mCONCEPTOS("10").Total +
                                        mCONCEPTOS("19").Total +
                                        mCONCEPTOS("18").Total +
                                        mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / mTRABAJADOR.DiasTrabajados)
                                ' Every part below is based on the worker's integrated daily
                                ' salary.
                                Dim mSBCxlimites As Double = mTRABAJADOR.SueldoIntegrado
                                'OBTENER LOS PORCENTAJES PARA EL CALCULO DEL IMSS
                                Dim mPORCIMSS As DataRow()
                                mPORCIMSS = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                                If mPORCIMSS.Length > 0 Then
                                    With mPORCIMSS(0)
                                        PdtCPT = CDbl(IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0))
                                        PdtPDT = CDbl(IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0))
                                        PdtCPR = CDbl(IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0))
                                        PdtIVT = CDbl(IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0))
                                        PdtCVT = CDbl(IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0))
                                        ' CInt rounds these multipliers to whole numbers.
                                        mCSVal = CInt(IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0))
                                        mIvSal = CInt(IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0))

                                    End With
                                End If

                                Dim DVIG As Double = DVIGper
                                Dim DPEND As Double = mCONCEPTOS("DPEND").Total
                                Dim DVAC As Double = mCONCEPTOS("DVAC").Total
                                Dim DPXP As Double = mCONCEPTOS("DPXP").Total
                                ' The day total sums the current, pending, vacation and "DPXP"
                                ' days, and assigning it to Integer rounds it.
                                Dim TotDias As Integer = DVIG + DPEND + DVAC + DPXP
                                Dim DINCAP As Integer = mCONCEPTOS("DINCAP").Total
                                Dim DAUS As Integer = mCONCEPTOS("DAUS").Total

                                'calculo del cpt RAMO partida
                                Dim mCPT = (mSBCxlimites - (mSALARIO_MINIMO * 3)) * (PdtCPT / 100) * (TotDias + DAUS)
                                ' This part charges only the salary above three times the UMA, and
                                ' never goes below 0. For example, with a salary of 400, a UMA of
                                ' 100, a rate of 1%, 15 days and no absences, it is (400 − 300) ×
                                ' 0.01 × 15 = 15.
                                If mCPT < 0 Then mCPT = 0
                                ' These two parts apply their rates to the full salary over the
                                ' days plus absences.
                                Dim mPENS = (mSBCxlimites) * (PdtPDT / 100) * (TotDias + DAUS)
                                Dim mPren = (mSBCxlimites) * (PdtCPR / 100) * (TotDias + DAUS)
                                Dim mSSalaTOT As Double
                                ' The base is capped at the multiplier times the UMA. For example,
                                ' with a multiplier of 25 and a UMA of 100, a salary of 3,000 is
                                ' charged on 2,500, while a salary of 2,000 is charged on itself.
                                If mTRABAJADOR.SueldoIntegrado >= mIvSal * mSALARIO_MINIMO Then
                                    mSSalaTOT = mSALARIO_MINIMO * mIvSal * (PdtIVT / 100) * TotDias
                                Else
                                    mSSalaTOT = mTRABAJADOR.SueldoIntegrado * (PdtIVT / 100) * TotDias
                                End If
                                Dim mCsalt As Double
                                ' The same cap rule applies, using the other multiplier and rate.
                                If mTRABAJADOR.SueldoIntegrado >= mCSVal * mSALARIO_MINIMO Then
                                    mCsalt = mSALARIO_MINIMO * mCSVal * (PdtCVT / 100) * TotDias
                                Else
                                    mCsalt = mTRABAJADOR.SueldoIntegrado * (PdtCVT / 100) * TotDias
                                End If
                                If mCPT < 0 Then mCPT = 0
                                ' The concept total is the sum of the five parts. "52A" is zeroed
                                ' only on this computed path, and the captured and below-threshold
                                ' paths leave it as it was.
                                mCONCEPTOS("52").Total = mCPT + mPENS + mPren + mSSalaTOT + mCsalt
                                mCONCEPTOS("52A").Total = 0
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

End Class
