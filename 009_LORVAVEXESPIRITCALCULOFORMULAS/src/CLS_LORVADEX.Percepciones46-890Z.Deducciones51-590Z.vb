' Computes payroll concepts for one worker and period by reading and writing entries of a concept
' collection keyed by codes such as "46", "51", "IMP1" and "CRED". Each entry carries captured
' amounts Cap1 to Cap3, a Capturado flag, a Total and an Exento/Gravado split. Most methods let a
' captured value override or feed the Total, taken in Cap1, Cap2, Cap3 order or through Capturado.
' The tax methods depend on totals left by other methods: d_51_ISPT_ and d_51_ISPT_Proyecta read
' PGR1, which p_50_AJUSTE_SUELDOS_NETOS_ adds to, together with monthly accumulations from a
' second collection. d_51D_AjusteAnualIspt fills 890Z or 590Z, so call order matters across these
' methods. Every method catches its own exceptions and shows them in a message box, keeping any
' writes made before the failure.
Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills concept 46 only when gPARAMS02.Subsidio_Incap is non-zero, and the first non-zero
    ''' capture wins. Cap1 multiplies 40% of SueldoDiario, Cap2 multiplies the full SueldoDiario,
    ''' and Cap3 is taken as a flat amount. For example, SueldoDiario 500 with Cap1 3 gives 500 *
    ''' 0.4 * 3 = 600.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With the setting at zero, the concept is left untouched, including any earlier
                ' Total, Exento and Gravado.
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = (mTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = (mTRABAJADOR.SueldoDiario) * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Setting 1 makes the whole total taxable and setting 2 makes it all exempt.
                    ' Any other non-zero setting computes Total but leaves the split as it was.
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
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 50 from the first non-zero capture and adds its Total into PGR1. The tax
    ''' methods later read PGR1 as taxable income, so this must run before them.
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
                ' If no capture is non-zero, the existing Total of 50 is kept and still added.
                ' Running this twice on the same collection therefore adds it to PGR1 twice.
                .Item("PGR1").Total += .Item("50").Total
                ' Concept 50 is fully taxable: Exento is forced to zero, so Gravado equals Total.
                .Item("50").Exento = 0.0R
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike concept 50, 50A is driven by the Capturado flag and reads only Cap1, and it does not
    ''' feed PGR1. When it is not captured, the earlier Total is kept and only the split is
    ''' recomputed, all of it taxable.
    ''' </summary>
    Public Function p_50A_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50A").Capturado = True Then
                    .Item("50A").Total = .Item("50A").Cap1
                End If
                .Item("50A").Exento = 0.0R
                .Item("50A").Gravado = .Item("50A").Total - .Item("50A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50A_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 50A for concept 813: a captured Cap1 becomes the Total, and the whole Total
    ''' is reported as taxable.
    ''' </summary>
    Public Function p_813_Ajuste_Fonacot(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("813").Capturado = True Then
                    .Item("813").Total = .Item("813").Cap1
                End If
                .Item("813").Exento = 0.0R
                .Item("813").Gravado = .Item("813").Total - .Item("813").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_813_Ajuste_Fonacot : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured Cap1 of 890Z into its Total. 890Z is also written by
    ''' d_51D_AjusteAnualIspt, and its capture state is checked in d_51x_REGLAMENTO_86_.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of 890Z on the deduction side. d_51D_AjusteAnualIspt writes positive 51D
    ''' captures into this Total.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the extra tax caused by several irregular taxable amounts and stores their sum in
    ''' 51B. For each source concept marked Reglamento 86, the taxable amount is spread to a monthly
    ''' figure (amount / 365 * 30.4) and added to a month of daily wage. That base is taxed with
    ''' CalculoReglamento113SinSubsEmp_, and the rise over the wage-only tax, divided by the monthly
    ''' figure, gives a rate applied to the full amount. Concepts not marked 86 contribute zero.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCONCEPTOS1
                ' DiasMes is the actual number of days in the month where the period starts, for
                ' example 28 in February. The other two reglamento methods for 30 and 21 use a
                ' fixed 30 instead.
                Dim x As Double, xISRPTU As Double, DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mImpuestosDiasPago As New CLS_IMPUESTOS
                ' One calculator instance is reused for all four sources. Each call gets a new
                ' base, and its ISPT is read right away, before the next call.
                Dim mImpuestosDiasPagoPTU As New CLS_IMPUESTOS
                Dim mImpuestosDiasPTU As New CLS_IMPUESTOS
                Dim SBruto As Double, DiasPTU As Double, SdoGrav As Double, CoefSdoGravado As Double
                Dim ISRPTU As Double, ISRDiasPago As Double, Coef As Double
                Dim ISR04A As Double, ISR28 As Double
                '31 AGUINALDO GRAVADO PROYECTADO
                '31B AGUINALDO GRAVADO REAL

                '31A AGUINALDO PROPORCIONAL GRAVADO
                '31C AGUINALDO EXTRAORDINARIO SIN ISR
                '04A ARRASTRE DE GRAVADO
                '28 RETROACTIVO GRAVADO
                '51B AJUSTE A ISPT

                SBruto = (mTRABAJADOR.SueldoDiario * DiasMes)

                ' Tax on the plain monthly wage. This baseline is subtracted in each of the four
                ' blocks below, so it must be computed first.
                mImpuestosDiasPago.CalculoReglamento113SinSubsEmp_(SBruto)
                If .Item("31").Reglamento = 86 Then
                    ' Taxable base for 31 is its Total, less the EX31 exempt amount, plus 31A,
                    ' whose own Reglamento is not checked. Example: SdoGrav 3650 spreads to 3650 /
                    ' 365 * 30.4 = 304. If tax rises by 60.8, the rate is 60.8 / 304 = 0.2 and the
                    ' result is 3650 * 0.2 = 730.
                    SdoGrav = .Item("31").Total - .Item("EX31").Total + .Item("31A").Total
                    DiasPTU = CDbl(SdoGrav) / 365 * 30.4
                    SBruto = (mTRABAJADOR.SueldoDiario * DiasMes) + DiasPTU
                    mImpuestosDiasPagoPTU.CalculoReglamento113SinSubsEmp_(SBruto)
                    ISRPTU = mImpuestosDiasPagoPTU.ISPT - mImpuestosDiasPago.ISPT

                    ' Guards the division when the taxable amount is zero. A negative amount is
                    ' not guarded and still goes through the formula.
                    If DiasPTU <> 0 Then
                        Coef = ISRPTU / DiasPTU
                        xISRPTU = (SdoGrav * Coef)
                    Else
                        xISRPTU = 0
                    End If
                Else
                    xISRPTU = 0.0R
                End If
                '----------------------------
                If .Item("31C").Reglamento = 86 Then
                    ' 31C, 04A and 28 repeat the same steps with their own Total as the taxable
                    ' base, and no exempt amount is subtracted.
                    SdoGrav = .Item("31C").Total
                    DiasPTU = CDbl(SdoGrav) / 365 * 30.4
                    SBruto = (mTRABAJADOR.SueldoDiario * DiasMes) + DiasPTU
                    mImpuestosDiasPagoPTU.CalculoReglamento113SinSubsEmp_(SBruto)
                    ISRPTU = mImpuestosDiasPagoPTU.ISPT - mImpuestosDiasPago.ISPT

                    If DiasPTU <> 0 Then
                        Coef = ISRPTU / DiasPTU
                        ISRDiasPago = (SdoGrav * Coef)
                    Else
                        ISRDiasPago = 0
                    End If
                Else
                    ISRDiasPago = 0.0R
                End If
                '--------------
                If .Item("04A").Reglamento = 86 Then
                    SdoGrav = .Item("04A").Total
                    DiasPTU = CDbl(SdoGrav) / 365 * 30.4
                    SBruto = (mTRABAJADOR.SueldoDiario * DiasMes) + DiasPTU
                    mImpuestosDiasPagoPTU.CalculoReglamento113SinSubsEmp_(SBruto)
                    ISRPTU = mImpuestosDiasPagoPTU.ISPT - mImpuestosDiasPago.ISPT

                    If DiasPTU <> 0 Then
                        Coef = ISRPTU / DiasPTU
                        ISR04A = (SdoGrav * Coef)
                    Else
                        ISR04A = 0
                    End If
                Else
                    ISR04A = 0.0R
                End If
                '---------
                If .Item("28").Reglamento = 86 Then
                    SdoGrav = .Item("28").Total
                    DiasPTU = CDbl(SdoGrav) / 365 * 30.4
                    SBruto = (mTRABAJADOR.SueldoDiario * DiasMes) + DiasPTU
                    mImpuestosDiasPagoPTU.CalculoReglamento113SinSubsEmp_(SBruto)
                    ISRPTU = mImpuestosDiasPagoPTU.ISPT - mImpuestosDiasPago.ISPT

                    If DiasPTU <> 0 Then
                        Coef = ISRPTU / DiasPTU
                        ISR28 = (SdoGrav * Coef)
                    Else
                        ISR28 = 0
                    End If
                Else
                    ISR28 = 0.0R
                End If
                ' The four partial taxes are summed into 51B, replacing whatever 51B held. This
                ' includes a value d_51B_AJUSTE_ISPT_ took from capture if that method ran
                ' earlier.
                .Item("51B").Total = xISRPTU + ISR04A + ISRDiasPago + ISR28
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the whole calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla with the same three
    ''' arguments. Because it is Overridable, a derived formula class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the period's tax (IMP1) and credit (CRED), then splits their net into 51 (positive)
    ''' or 51A (zero or negative). In the month's first period, income is scaled up to a month,
    ''' taxed, and scaled back by days. In later periods, this period's income is added to the
    ''' month-to-date accumulations from mANUALES and taxed as a whole, and what was already charged
    ''' is subtracted. Captured values on 51, 51A, IMP1 and CRED override the results at the end.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS

                            ' Days used for scaling in this period: the DVIG, DVAC, DPEND and DPXP
                            ' totals from the current collection.
                            Dim DiasTotales As Double = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total)
                            Dim AcuDiasTotales As Double = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual)
                            Dim AcuDPXP As Double = mANUALES.Item("DPXP").AcumuladoMensual
                            Dim PercGravada As Double, BaseIMSS As Double
                            Dim LimiteInferior As Double, CuotaFija As Double, ExcedenteLI As Double, BaseISR As Double
                            Dim ISR As Double, SubsAlEmpleo As Double, PagoProvSubs As Double, PagoProvCaptura As Double, PagoProv As Double
                            Dim ISRCreditoAlSalario As Double, ISRCreditoAlSalarioACompensar As Double
                            Dim MesInicio As Boolean

                            'Si es mes de inicio, divide el sueldo entre los días del mes (30) y finalmente lo multiplica por los días que se trabajo.
                            If mPERIODO.IsMesInicio = True Then
                                If DiasTotales > 0.0R Then
                                    ' Example: PGR1 + PSGR of 7500 over 15 days gives 7500 / 15 *
                                    ' 30.4166 = 15208.3 as monthly income. With zero days, income
                                    ' is treated as zero rather than dividing by zero.
                                    PercGravada = ((.Item("PGR1").Total + .Item("PSGR").Total) / DiasTotales) * 30.4166
                                    BaseIMSS = 0
                                Else
                                    PercGravada = 0
                                    BaseIMSS = 0
                                End If
                            Else 'Si bien los acumulados vienen mensuales, hay que sumarle lo que se calculó la primer quincena.
                                ' Later periods tax the month-to-date total. The accumulations
                                ' must therefore exclude the current period, or it would be
                                ' counted twice.
                                PercGravada = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual 'Se sumaron PSGR Mayo 2019
                                BaseIMSS = 0
                            End If

                            '21/ENE/2019 SE AGREGO EL PGR1 CON CAPTURA POR EL BONO 
                            If .Item("PGR1").Cap1 <> 0.0R Then
                                ' A captured PGR1 replaces its Total and always uses per-day
                                ' scaling, even in later periods. In that case PSGR and the
                                ' month-to-date accumulations are left out of the figure.
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                PercGravada = If(DiasTotales > 0.0R, (.Item("PGR1").Total / DiasTotales) * 30.4166, 0.0R)
                                BaseIMSS = 0
                            ElseIf .Item("PGR1").Cap2 <> 0.0R Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                PercGravada = If(DiasTotales > 0.0R, (.Item("PGR1").Total / DiasTotales) * 30.4166, 0.0R)
                                BaseIMSS = 0
                            ElseIf .Item("PGR1").Cap3 <> 0.0R Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                PercGravada = If(DiasTotales > 0.0R, (.Item("PGR1").Total / DiasTotales) * 30.4166, 0.0R)
                                BaseIMSS = 0
                            End If

                            ' The 113 table row for the monthly income supplies the lower limit,
                            ' fixed fee and marginal percentage. The 115 row supplies the credit
                            ' amount used below.
                            Dim ISR113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercGravada)
                            Dim ISR114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PercGravada)
                            Dim ISR115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PercGravada)
                            LimiteInferior = ISR113.LimiteInferior
                            CuotaFija = ISR113.CuotaFija
                            ' Excedente is stored as a percentage, hence the division by 100.
                            ' Example: income 15208.3 with lower limit 10000, fee 1000 and 20%
                            ' gives (5208.3 * 0.2) + 1000 = 2041.66.
                            ExcedenteLI = ISR113.Excedente / 100.0R
                            BaseISR = PercGravada - LimiteInferior
                            ISR = (BaseISR * ExcedenteLI) + CuotaFija
                            If mPERIODO.IsMesInicio = True Then
                                ' In the first month, the monthly tax is brought back to this
                                ' period's days: 2041.66 / 30.4166 * 15 is about 1006.9. In later
                                ' periods, it is the month tax minus the IMP1 already accumulated
                                ' this month.
                                .Item("IMP1").Total = ((ISR / 30.4166) * DiasTotales)
                            Else
                                .Item("IMP1").Total = (ISR - mANUALES.Item("IMP1").AcumuladoMensual)
                            End If
                            .Item("SUBS").Total = 0 'UTILIZAR UNA TABLA DE SUBSIDIO.
                            ' The credit is the fixed fee of the 115 row. It is prorated or netted
                            ' against the accumulation in the same way as IMP1.
                            ISRCreditoAlSalario = ISR115.CuotaFija
                            If mPERIODO.IsMesInicio = True Then
                                .Item("CRED").Total = ((ISRCreditoAlSalario / 30.4166) * DiasTotales)
                            Else
                                .Item("CRED").Total = ISRCreditoAlSalario - mANUALES.Item("CRED").AcumuladoMensual
                            End If

                            'APOYO PARA PROYECTAR VARIAS NOMINAS.
                            If .Item("CRED").Cap1 <> 0.0R Then
                                ' A captured CRED replaces the computed credit before the net is
                                ' taken. The override block at the end repeats this only when
                                ' Capturado is set.
                                .Item("CRED").Total = .Item("CRED").Cap1
                            ElseIf .Item("CRED").Cap2 <> 0.0R Then
                                .Item("CRED").Total = .Item("CRED").Cap2
                            ElseIf .Item("CRED").Cap3 <> 0.0R Then
                                .Item("CRED").Total = .Item("CRED").Cap3
                            End If


                            ' Net = IMP1 - CRED. A positive net goes to 51 and clears 51A. A zero
                            ' or negative net goes to 51A as a non-positive number and clears 51.
                            PagoProv = .Item("IMP1").Total - .Item("CRED").Total
                            If PagoProv > 0 Then
                                .Item("51").Total = PagoProv
                                .Item("51A").Total = 0.0R
                            Else
                                .Item("51").Total = 0.0R
                                .Item("51A").Total = PagoProv
                            End If

                            'PERCEPCIONES PROPORCIONALES. 29/DIC/2014
                            If mPERIODO.IsMesFin = True And .Item("PERC").Total > 0 Then
                                Dim DIASMES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                Dim DIASPERCEPCIONES As Double = 0.0R

                                ' Days with income for the whole month: current plus accumulated
                                ' DVIG, SEPD, DPEND and DVAC, minus DAUS and the absolute value of
                                ' DINCAP. Incapacity days therefore subtract whether stored as
                                ' positive or negative. Example: 30 days minus 2 DAUS and a DINCAP
                                ' of -1 gives 27.
                                DIASPERCEPCIONES = DIASPERCEPCIONES + .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                DIASPERCEPCIONES = DIASPERCEPCIONES - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, (.Item("DINCAP").Total * -1), .Item("DINCAP").Total))

                                DIASPERCEPCIONES = DIASPERCEPCIONES + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                DIASPERCEPCIONES = DIASPERCEPCIONES - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, (mANUALES.Item("DINCAP").AcumuladoMensual * -1), mANUALES.Item("DINCAP").AcumuladoMensual))


                                ' When Aplica_Dev_ISR is set and IMP1 is negative, the negative
                                ' tax becomes a positive 800 refund and 51 is cleared. 51A becomes
                                ' the credit prorated over income days, as a negative amount.
                                ' Example: CRED 300 in a 30-day month with 27 days gives -270.
                                If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                                    .Item("800").Total = (.Item("IMP1").Total * -1)
                                    .Item("51").Total = 0

                                    .Item("51A").Total = ((.Item("CRED").Total / DIASMES) * DIASPERCEPCIONES) * -1
                                    If .Item("PERC").Total <= 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0
                                    End If
                                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                                    ' Without Aplica_Dev_ISR, a negative IMP1 sets tax, credit and
                                    ' both net concepts to zero.
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0
                                End If
                            End If


                            '18/04/2019
                            If (.Item("51").Capturado = True) Then
                                ' Captured overrides run last, so they win over everything above,
                                ' including the month-end handling. A captured concept whose three
                                ' Cap fields are all zero is forced to zero rather than keeping
                                ' the computed value.
                                If .Item("51").Cap1 <> 0.0R Then
                                    .Item("51").Total = .Item("51").Cap1
                                ElseIf .Item("51").Cap2 <> 0.0R Then
                                    .Item("51").Total = .Item("51").Cap2
                                ElseIf .Item("51").Cap3 <> 0.0R Then
                                    .Item("51").Total = .Item("51").Cap3
                                Else
                                    .Item("51").Total = 0.0R
                                End If
                            End If
                            If (.Item("51A").Capturado = True) Then
                                If .Item("51A").Cap1 <> 0.0R Then
                                    .Item("51A").Total = .Item("51A").Cap1
                                ElseIf .Item("51A").Cap2 <> 0.0R Then
                                    .Item("51A").Total = .Item("51A").Cap2
                                ElseIf .Item("51A").Cap3 <> 0.0R Then
                                    .Item("51A").Total = .Item("51A").Cap3
                                Else
                                    .Item("51A").Total = 0.0R
                                End If
                            End If
                            ' Overriding IMP1 or CRED here does not recompute 51 or 51A, which
                            ' were already derived from the earlier values.
                            If (.Item("IMP1").Capturado = True) Then
                                If .Item("IMP1").Cap1 <> 0.0R Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                ElseIf .Item("IMP1").Cap2 <> 0.0R Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap2
                                ElseIf .Item("IMP1").Cap3 <> 0.0R Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap3
                                Else
                                    .Item("IMP1").Total = 0.0R
                                End If
                            End If
                            If (.Item("CRED").Capturado = True) Then
                                If .Item("CRED").Cap1 <> 0.0R Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                ElseIf .Item("CRED").Cap2 <> 0.0R Then
                                    .Item("CRED").Total = .Item("CRED").Cap2
                                ElseIf .Item("CRED").Cap3 <> 0.0R Then
                                    .Item("CRED").Total = .Item("CRED").Cap3
                                Else
                                    .Item("CRED").Total = 0.0R
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Projects the period's tax by assuming the current PGR1 repeats in every remaining period of
    ''' the month. It taxes the projected month total, subtracts what was already charged, and
    ''' spreads the rest evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' Remaining periods, counting this one: SecuenciasMes 2 and
                            ' SecuenciaActual 1 give 2. The next line keeps this at least 1, so
                            ' the divisions below are never by zero.
                            Dim QnasFaltan As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
                            Dim PercGravada As Double, BaseIMSS As Double
                            Dim ISR113 As CLS_TABLAS_IMPUESTOS, ISR114 As CLS_TABLAS_IMPUESTOS, ISR115 As CLS_TABLAS_IMPUESTOS
                            Dim LimiteInferior As Double, CuotaFija As Double, ExcedenteLI As Double
                            Dim ISR As Double, SubsAlEmpleo As Double, PagoProvSubs As Double, PagoProvCaptura As Double, PagoProv As Double
                            Dim ISRCreditoAlSalario As Double, ISRCreditoAlSalarioACompensar As Double

                            If QnasFaltan <= 0 Then QnasFaltan = 1

                            If .Item("PGR1").Capturado = True Then
                                ' A captured PGR1 is taken as the whole month figure. It is not
                                ' multiplied by the remaining periods, and no accumulation is
                                ' added.
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                PercGravada = .Item("PGR1").Total
                            Else
                                ' Example: PGR1 5000 with 2 periods left and 4000 accumulated
                                ' projects 5000 * 2 + 4000 = 14000.
                                PercGravada = (.Item("PGR1").Total * QnasFaltan) + mANUALES.Item("PGR1").AcumuladoMensual
                            End If

                            ' The test is on this period's PGR1, not on the projected amount. With
                            ' no income this period, IMP1, CRED and SUBS are zeroed even if
                            ' earlier periods had income.
                            If .Item("PGR1").Total > 0.0R Then
                                ISR113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PercGravada)
                                ISR114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PercGravada)
                                ISR115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PercGravada)

                                If .Item("IMP1").Capturado = True Then
                                    ' Captured IMP1 and CRED are still divided by QnasFaltan
                                    ' below. A captured value therefore stands for all remaining
                                    ' periods, not just this one.
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    LimiteInferior = ISR113.LimiteInferior
                                    CuotaFija = ISR113.CuotaFija
                                    ExcedenteLI = ISR113.Excedente / 100.0R

                                    ISR = ((PercGravada - LimiteInferior) * ExcedenteLI) + CuotaFija
                                    .Item("IMP1").Total = (ISR - mANUALES.Item("IMP1").AcumuladoMensual)
                                End If

                                If .Item("CRED").Capturado = True Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    ISRCreditoAlSalario = ISR115.CuotaFija
                                    .Item("CRED").Total = ISRCreditoAlSalario - mANUALES.Item("CRED").AcumuladoMensual
                                End If

                                ' Example: a remaining month tax of 1200 with 2 periods left
                                ' charges 600 now.
                                .Item("IMP1").Total = .Item("IMP1").Total / QnasFaltan
                                .Item("CRED").Total = .Item("CRED").Total / QnasFaltan
                            Else
                                .Item("IMP1").Total = 0.0R
                                .Item("CRED").Total = 0.0R
                                .Item("SUBS").Total = 0.0R
                            End If

                            ' Unlike d_51_ISPT_, a net of exactly zero leaves 51 and 51A as they
                            ' were.
                            PagoProv = .Item("IMP1").Total - .Item("CRED").Total
                            If PagoProv > 0 Then
                                .Item("51").Total = PagoProv
                                .Item("51A").Total = 0.0R
                            ElseIf PagoProv < 0 Then
                                .Item("51").Total = 0.0R
                                .Item("51A").Total = PagoProv
                            End If

                            'AQUI EL CONCEPTO 51 SE ¡CAPTURA!
                            If .Item("51").Capturado = True Then
                                ' A captured 51 or 51A takes its Cap1 and clears the other. If
                                ' both are captured, 51A is applied last and wins.
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0.0R
                            End If
                            If .Item("51A").Capturado = True Then
                                .Item("51A").Total = .Item("51A").Cap1
                                .Item("51").Total = 0.0R
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing Operacion
    ''' through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            'CalculaISRNominaIncisoCMixto
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the extra tax on concepts 30 and 21 when marked Reglamento 86 and stores the sum in
    ''' 51B. It spreads each amount to a month as d_51x_REGLAMENTO_86_PTU_ does, but uses a fixed
    ''' 30-day month for both the wage base and the spread.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim x As Double, xISRvac As Double, DiasMes = 30
                Dim mImpuestosDiasPago As New CLS_IMPUESTOS
                Dim mImpuestosVac As New CLS_IMPUESTOS
                Dim mImpuestosDiasPTU As New CLS_IMPUESTOS
                Dim SBruto As Double, DiasVac As Double, SdoGrav As Double, CoefSdoGravado As Double
                Dim ISRVac As Double, SDiario As Double, BIMSS As Double, ISRdiasPago As Double, Coef As Double
                '30 VACACIONES GRAVADOS
                '21 PRIMA VACACIONAL GRAVADO
                '51B ISR POR AJUSTE

                SBruto = (mTRABAJADOR.SueldoDiario * DiasMes)
                'ISRDiasPago
                mImpuestosDiasPago.CalculoReglamento113SinSubsEmp_(SBruto)
                If .Item("30").Reglamento = 86 Then
                    '-------PARA EL CAPTURADOR
                    If (.Item("51B").Capturado = True) Then
                        ' A captured 51B, or failing that a captured 51D, replaces the computed
                        ' tax for concept 30 only. Concept 21 is still computed and added on top.
                        ISRVac = .Item("51B").Cap1
                    ElseIf (.Item("51D").Capturado = True) Then
                        ISRVac = .Item("51D").Cap1
                        '-------PARA CALCULO ISR
                    Else

                        SdoGrav = .Item("30").Total - .Item("EX30").Total
                        ' Example: SdoGrav 3650 spreads to 3650 / 365 * 30 = 300, which is added
                        ' to the 30-day wage.
                        DiasVac = CDbl(SdoGrav) / 365 * 30
                        SBruto = (mTRABAJADOR.SueldoDiario * DiasMes) + DiasVac
                        mImpuestosVac.CalculoReglamento113SinSubsEmp_(SBruto)
                        ISRdiasPago = mImpuestosVac.ISPT - mImpuestosDiasPago.ISPT

                        If DiasVac <> 0 Then
                            Coef = ISRdiasPago / DiasVac
                            ISRVac = (SdoGrav * Coef)
                        Else
                            ISRVac = 0
                        End If
                    End If
                Else
                    ISRVac = 0.0R
                End If
                '----------------------------
                If .Item("21").Reglamento = 86 Then

                    SdoGrav = .Item("21").Total - .Item("EX21").Total
                    DiasVac = CDbl(SdoGrav) / 365 * 30
                    SBruto = (mTRABAJADOR.SueldoDiario * DiasMes) + DiasVac
                    mImpuestosDiasPTU.CalculoReglamento113SinSubsEmp_(SBruto)
                    ISRdiasPago = mImpuestosDiasPTU.ISPT - mImpuestosDiasPago.ISPT

                    If DiasVac <> 0 Then
                        Coef = ISRdiasPago / DiasVac
                        x = (SdoGrav * Coef)
                    Else
                        x = 0
                    End If
                Else
                    x = 0.0R
                End If
                ' 51B is overwritten here. A captured 51B survives only through the concept-30
                ' path above, plus whatever concept 21 adds.
                .Item("51B").Total = ISRVac + x

                ' In periods flagged IsEspecial but not IsEspecial2, the regular tax concepts are
                ' cleared, so only 51B carries tax for that period.
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0.0R
                    .Item("51").Total = 0.0R
                    .Item("IMP1").Total = 0.0R
                    .Item("CRED").Total = 0.0R
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX.d_51x_REGLAMENTO_142_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Taxes PGR3 at the worker's average rate on a month of wage and writes the result to 51C. It
    ''' uses CalculoReglamento113_ and the actual days of the month. Example: a wage of 15000 taxed
    ''' 1500 gives a 10% rate, so PGR3 of 2000 yields 200.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '51C ::: ISR PTU GRAVADO PROYECTADO
            Dim DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim SBruto As Double = (mTRABAJADOR.SueldoDiario * DiasMes)
            Dim PorISR As Double = 0.0R
            Dim ISRPtu As Double
            Dim mImpuestos As New CLS_IMPUESTOS
            mImpuestos.CalculoReglamento113_(SBruto)
            PorISR = mImpuestos.ISPT / SBruto
            ISRPtu = (mCONCEPTOS1.Item("PGR3").Total * PorISR)
            mCONCEPTOS1.Item("51C").Total = ISRPtu
        Catch ex As Exception
            MessageBox.Show("CLS_LORVADEX.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same calculation as d_51x_REGLAMENTO_142_, with two differences. Only a captured 51B, not
    ''' 51D, overrides concept 30. The computed concept-30 tax is also dropped when an annual
    ''' adjustment is captured in 890Z or 590Z.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim x As Double, xISRvac As Double, DiasMes = 30
                Dim mImpuestosDiasPago As New CLS_IMPUESTOS
                Dim mImpuestosVac As New CLS_IMPUESTOS
                Dim mImpuestosDiasPTU As New CLS_IMPUESTOS
                Dim SBruto As Double, DiasVac As Double, SdoGrav As Double, CoefSdoGravado As Double
                Dim ISRVac As Double, SDiario As Double, BIMSS As Double, ISRdiasPago As Double, Coef As Double
                '30 VACACIONES GRAVADOS
                '21 PRIMA VACACIONAL GRAVADO
                '51B ISR POR AJUSTE

                SBruto = (mTRABAJADOR.SueldoDiario * DiasMes)
                'ISRDiasPago
                mImpuestosDiasPago.CalculoReglamento113SinSubsEmp_(SBruto)
                If .Item("30").Reglamento = 86 Then
                    '-------PARA EL CAPTURADOR
                    If (.Item("51B").Capturado = True) Then
                        ISRVac = .Item("51B").Cap1
                        '-------PARA CALCULO ISR
                    Else
                        SdoGrav = .Item("30").Total - .Item("EX30").Total
                        DiasVac = CDbl(SdoGrav) / 365 * 30
                        SBruto = (mTRABAJADOR.SueldoDiario * DiasMes) + DiasVac
                        mImpuestosVac.CalculoReglamento113SinSubsEmp_(SBruto)
                        ISRdiasPago = mImpuestosVac.ISPT - mImpuestosDiasPago.ISPT

                        If DiasVac <> 0 Then
                            Coef = ISRdiasPago / DiasVac
                            ISRVac = (SdoGrav * Coef)
                        Else
                            ISRVac = 0
                        End If
                        ' The computed tax for concept 30 is zeroed if 890Z or 590Z is captured
                        ' and either has a non-zero Cap1. d_51D_AjusteAnualIspt fills their Totals
                        ' but not their capture flags, so only direct captures trigger this.
                        If (.Item("890Z").Capturado = True Or .Item("590Z").Capturado = True) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            ISRVac = 0
                        End If
                    End If
                Else
                    ISRVac = 0.0R
                End If
                '----------------------------
                If .Item("21").Reglamento = 86 Then
                    SdoGrav = .Item("21").Total - .Item("EX21").Total
                    DiasVac = CDbl(SdoGrav) / 365 * 30
                    SBruto = (mTRABAJADOR.SueldoDiario * DiasMes) + DiasVac
                    mImpuestosDiasPTU.CalculoReglamento113SinSubsEmp_(SBruto)
                    ISRdiasPago = mImpuestosDiasPTU.ISPT - mImpuestosDiasPago.ISPT

                    If DiasVac <> 0 Then
                        Coef = ISRdiasPago / DiasVac
                        x = (SdoGrav * Coef)
                    Else
                        x = 0
                    End If
                Else
                    x = 0.0R
                End If
                ' As in the 142 method, concept 21 is still added when 51B was captured.
                .Item("51B").Total = ISRVac + x

                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0.0R
                    .Item("51").Total = 0.0R
                    .Item("IMP1").Total = 0.0R
                    .Item("CRED").Total = 0.0R
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a captured 51D amount into a one-sided annual adjustment. A negative Cap1 becomes a
    ''' positive 890Z Total, and a positive Cap1 becomes the 590Z Total; for example, -350 gives
    ''' 890Z = 350. A zero Cap1 leaves both untouched.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Concepto As CLS_CONCEPTO

            Concepto = mCONCEPTOS.Item("51D")

            If (Concepto.Capturado = True) Then
                If (Concepto.Cap1 <> 0.0R) Then
                    If Concepto.Cap1 < 0.0R Then
                        mCONCEPTOS.Item("890Z").Total = (Concepto.Cap1 * -1)
                    ElseIf Concepto.Cap1 > 0.0R Then
                        mCONCEPTOS.Item("590Z").Total = Concepto.Cap1
                    End If
                End If

                ' 51D is then fully reset, including its Capturado flag. A second call in the same
                ' run does nothing, and d_51x_REGLAMENTO_142_ no longer sees 51D as captured.
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51B from the first non-zero capture, and with none the existing Total is kept. The
    ''' reglamento methods overwrite 51B, so call order decides which value remains.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0.0R Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0.0R Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0.0R Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
End Class
