' Computes payroll concepts for one worker and period: several perception and deduction amounts,
' plus the ISR withholding variants. Every method reads and writes entries of mCONCEPTOS by
' concept code, so the methods share state only through that collection. mANUALES supplies
' month-to-date values (AcumuladoMensual) and gPARAMS02 supplies global parameters. Perceptions 50
' and 56B add into PGR1, which the ISR methods use as their taxable base, so those perceptions
' must run first for their amounts to be taxed. Captured values (Capturado, Cap1 to Cap3) override
' computed totals, no method assigns a return value so each returns Nothing, and each method shows
' its own exceptions in a message box instead of rethrowing them.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets 45A to an amount prorated by the days paid in this period. Total is reset to zero
    ''' first, so a worker who has no capture and is not of type CER ends with 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim KARDEX As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO

                .Item("45A").Total = 0.0
                TRABAJADOR.LoadKardexBasico()

                Dim DiasMes As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                ' Days paid this period are DVIG + DVAC + SEPD + DPEND, minus DAUS, plus DIASO.
                ' For example, 15 + 0 + 0 + 0 − 2 + 1 gives 14.
                Dim DIAS As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DIAS = DIAS - .Item("DAUS").Total
                DIAS = DIAS + .Item("DIASO").Total
                Dim DIAS_MES As Double = KARDEX.Item("DVIG").AcumuladoMensual + KARDEX.Item("DVAC").AcumuladoMensual + KARDEX.Item("SEPD").AcumuladoMensual + KARDEX.Item("DPEND").AcumuladoMensual
                DIAS_MES = DIAS_MES - KARDEX.Item("DAUS").AcumuladoMensual
                DIAS_MES = DIAS_MES + KARDEX.Item("DIASO").AcumuladoMensual

                Dim SalMen As Double

                ' AplicaUma must equal "SI" exactly to pick UMA_Diario; any other value, including
                ' lower case or padded text, selects SalarioMinimoDf. IIf returns Object, which is
                ' converted to Double here.
                SalMen = (IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                ' A captured 45A is treated as a 30-day amount and prorated: Cap1 900 with DIAS 15
                ' gives 900 / 30 × 15 = 450.
                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1 / 30 * DIAS
                Else

                    If TRABAJADOR.TipoTrabajador.Trim = "CER" Then
                        ' The ×30 and /30 cancel, so the total is SalMen × DIAS minus whatever
                        ' concept 45 already holds. With SalMen 100, DIAS 14 and 45 at 600, this
                        ' yields 800. No floor is applied, so the result is negative when 45 is
                        ' larger.
                        .Item("45A").Total = ((SalMen * 30) / 30 * DIAS) - .Item("45").Total
                    End If
                End If


                ' The whole amount is taxable: Exento is fixed at 0, so Gravado equals Total.
                .Item("45A").Exento = 0.0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            ' Any exception is only displayed. Values assigned before it stay in the collection,
            ' and the caller gets no signal.
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes incapacity subsidy 46 from whichever capture field is set, then marks it exempt or
    ''' taxable according to gPARAMS02.Subsidio_Incap.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' With the parameter at 0, the method leaves 46 untouched, including any earlier
                ' Total.
                If gPARAMS02.Subsidio_Incap = 0 Then Exit Function
                'Calculo del subsidio x incapacidades |  .Item("46").Cap1 <-adquiere la Cantidad de dias
                If .Item("46").Cap1 <> 0 Then
                    ' Cap1 holds days and pays 0.4 of the daily wage per day: SueldoDiario 300 and
                    ' 5 days give 300 × 0.4 × 5 = 600. Only the first nonzero of Cap1, Cap2 and
                    ' Cap3 is used; if all three are zero, Total keeps its previous value.
                    .Item("46").Total = TRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ' Cap2 is also a day count, but paid at the full daily wage.
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = TRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    ' Cap3 is taken as a ready amount.
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' Setting 1 makes the whole subsidy taxable and setting 2 makes it exempt. Any
                ' other nonzero setting leaves Exento and Gravado as they were.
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
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes adjustment 50 from the first nonzero capture field and adds it to the taxable base
    ''' PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                If .Item("50").Cap1 <> 0.0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0.0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0.0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If


                ' PGR1 is accumulated, not assigned, so running this twice on the same collection
                ' adds the adjustment twice. When no capture field is set, whatever Total 50
                ' already held is added.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0.0
                ' Exento is 0, so the whole adjustment is taxable.
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 50, for reimbursement 56B: the first nonzero capture field wins,
    ''' and the amount is added into PGR1.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0.0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0.0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0.0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If


                ' This is an additive update to PGR1, so a repeated call adds the amount again.
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0.0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 890Z sets its Total, from Cap1; otherwise the concept is left as is.
    ''' d_51x_REGLAMENTO_86_ also checks this capture to cancel the tax on concept 30.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Mirrors 890Z for deduction 590Z: a capture copies Cap1 into Total, and nothing else changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Computes tax 51B by a marginal rate for concepts flagged Reglamento 86. It taxes the monthly
    ''' base S30 alone, then taxes S30 again with the concept amount spread over 30.4 of 365 days
    ''' added, and applies the per-peso difference to the full amount. The shares for 08A, 08B, 31
    ''' (net of EX31) and 31A are summed.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim isr01 As New CLS_IMPUESTOS
        Dim isr02 As New CLS_IMPUESTOS
        Dim isr03 As New CLS_IMPUESTOS

        Dim S30 As Double
        Dim D_X365 As Double
        Dim D_PROY As Double
        Dim Ab_365 As Double
        Dim isr_dif As Double

        Dim isr30 As Double
        Dim isr_dia_proy As Double
        Dim isr21 As Double
        Dim isr_dia_21 As Double
        Try


            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim DIA_MES As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

                ' The base is 30 days of daily wage. isr01 keeps the tax on this base for every
                ' comparison below, while isr02 is reused for each concept.
                S30 = TRABAJADOR.SueldoDiario * 30
                isr30 = 0.0
                isr21 = 0.0
                isr01.CalculoReglamento113SinSubsEmp_(S30)

                ' A captured 51B skips all the computation and uses Cap1.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    ''PTU
                    If .Item("08A").Reglamento = 86 Then
                        D_X365 = .Item("08A").Total
                        ' Worked example: an 08A total of 7300 gives 7300 / 365 × 30.4 = 608,
                        ' which is added to S30 before the second table lookup. If the two ISPT
                        ' values differ by 121.6, the rate is 121.6 / 608 = 0.2, and the tax on
                        ' 08A is 7300 × 0.2 = 1460.
                        D_PROY = D_X365 / 365 * 30.4
                        Ab_365 = S30 + D_PROY

                        isr02.CalculoReglamento113SinSubsEmp_(Ab_365)
                        isr_dif = isr02.ISPT - isr01.ISPT
                        ' A zero amount gives D_PROY 0. This guard avoids the division and yields
                        ' no tax for that concept.
                        If D_PROY <> 0.0 Then
                            isr_dia_proy = isr_dif / D_PROY
                            isr21 = D_X365 * isr_dia_proy
                        Else
                            isr21 = 0.0
                        End If
                    Else
                        isr21 = 0.0
                    End If

                    If .Item("08B").Reglamento = 86 Then
                        D_X365 = .Item("08B").Total
                        D_PROY = D_X365 / 365 * 30.4
                        Ab_365 = S30 + D_PROY

                        isr02.CalculoReglamento113SinSubsEmp_(Ab_365)
                        isr_dif = isr02.ISPT - isr01.ISPT
                        If D_PROY <> 0.0 Then
                            isr_dia_proy = isr_dif / D_PROY
                            ' The 08B share is kept in its own variable and joins the 08A share in
                            ' the final sum.
                            isr_dia_21 = D_X365 * isr_dia_proy
                        Else
                            isr_dia_21 = 0.0
                        End If
                    Else
                        isr_dia_21 = 0.0
                    End If
                    ''--- PTU

                    If .Item("31").Reglamento = 86 Then

                        ' For 31, only the part above its exempt amount EX31 is spread and taxed.
                        D_X365 = .Item("31").Total - .Item("EX31").Total
                        D_PROY = D_X365 / 365 * 30.4
                        Ab_365 = S30 + D_PROY

                        isr02.CalculoReglamento113SinSubsEmp_(Ab_365)
                        isr_dif = isr02.ISPT - isr01.ISPT

                        If D_PROY <> 0.0 Then
                            isr_dia_proy = isr_dif / D_PROY
                            ' isr30 accumulates both 31 and 31A, starting from the 0 set at the
                            ' top of the method.
                            isr30 += D_X365 * isr_dia_proy
                        Else
                            isr30 += 0.0
                        End If
                    Else
                        isr30 += 0.0
                    End If

                    If .Item("31A").Reglamento = 86 Then

                        D_X365 = .Item("31A").Total
                        D_PROY = D_X365 / 365 * 30.4
                        Ab_365 = S30 + D_PROY

                        isr02.CalculoReglamento113SinSubsEmp_(Ab_365)
                        isr_dif = isr02.ISPT - isr01.ISPT

                        If D_PROY <> 0.0 Then
                            isr_dia_proy = isr_dif / D_PROY
                            isr30 += D_X365 * isr_dia_proy
                        Else
                            isr30 += 0.0
                        End If
                    Else
                        isr30 += 0.0
                    End If

                    ' The sum is floored at zero, so a negative difference between table results
                    ' never produces a negative 51B.
                    .Item("51B").Total = isr30 + isr21 + isr_dia_21
                    If .Item("51B").Total < 0.0 Then
                        .Item("51B").Total = 0.0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla with the same collection; any
    ''' error it raises is only shown in a message box.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period ISR IMP1 and the credit CRED from the tax tables, then nets them into 51
    ''' (tax to withhold) or 51A (negative balance). At month end it taxes the month-to-date income
    ''' and subtracts the tax already accrued. In other periods it projects the income to
    ''' DIASPROYECTA days, taxes that, and scales the result back to the days paid.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try

            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim MOV As CLS_COLLECTION_CONCEPTOS = mANUALES

                'Obtenemos los Topes de este Reglamento
                Dim CRED As Double = CLS_TABLAS_IMPUESTOS.GetTopeCRED()
                '***********************************************************************

                Dim lim_mensual As Double
                Dim cuota_mensual As Double
                Dim exedente As Double
                Dim AB As Double
                Dim ISPT As Double
                Dim CREDITO As Double
                Dim IsptSaldo As Double
                Dim DIAS As Double
                Dim DIAS_MES As Double

                Dim DIASPROYECTA As Double = gPARAMS02.DiasProyecta

                ' Days paid here include DIASC but not DIASO, unlike the 45A calculation. DIAS_MES
                ' repeats the same sum over month-to-date values.
                DIAS = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                DIAS = DIAS - .Item("DAUS").Total

                DIAS_MES = MOV.Item("DVIG").AcumuladoMensual + MOV.Item("SEPD").AcumuladoMensual + MOV.Item("DPEND").AcumuladoMensual + MOV.Item("DVAC").AcumuladoMensual + MOV.Item("DIASC").AcumuladoMensual
                DIAS_MES = DIAS_MES - MOV.Item("DAUS").AcumuladoMensual

                ' Tax is computed only when PGR1 plus PSGR is positive this period; otherwise
                ' IMP1, SUBS and CRED are zeroed.
                If (.Item("PGR1").Total + .Item("PSGR").Total) > 0.0 Then

                    If PERIODO.IsMesFin Then

                        ' At month end the base is the full month's income, accumulated plus
                        ' current, for both PGR1 and PSGR. A period with no positive DIAS gets a
                        ' base of 0.
                        AB = IIf(DIAS > 0, (MOV.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + MOV.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)

                    Else

                        ' Projection example: accumulated 6000 plus current 4000, with DIAS 15 and
                        ' DIASPROYECTA 30, gives 10000 / 15 × 30 = 20000. IIf evaluates both
                        ' branches, so zero DIAS still divides. That Double division yields
                        ' Infinity or NaN rather than an exception, and the result is discarded in
                        ' favour of 0.
                        AB = IIf(DIAS > 0, ((MOV.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + MOV.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / DIAS * DIASPROYECTA), 0)

                    End If

                    'Obtenemos la tabla de impuesto
                    If .Item("PGR1").Cap1 <> 0 Then
                        ' A nonzero capture replaces both PGR1 and the base outright, bypassing
                        ' the month-to-date and projection logic above.
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        AB = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        AB = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        AB = .Item("PGR1").Total
                    End If
                    ' Each table row is looked up by the base; only the 113 and 115 rows are used
                    ' below.
                    Dim Tabla_Imp113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AB)
                    Dim Tabla_Imp114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AB)
                    Dim Tabla_Imp115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AB)
                    'calculo de ISR
                    lim_mensual = Tabla_Imp113.LimiteInferior
                    cuota_mensual = Tabla_Imp113.CuotaFija
                    exedente = Tabla_Imp113.Excedente / 100.0
                    ' Tax = (base − LimiteInferior) × Excedente% + CuotaFija. A base of 20000, a
                    ' limit of 15000, a rate of 20% and a fixed amount of 1500 give 2500.
                    ISPT = ((AB - lim_mensual) * (exedente)) + cuota_mensual

                    'mensualizamos el saldo
                    If PERIODO.IsMesFin Then
                        ' At month end, the tax already accrued this month is subtracted, so IMP1
                        ' is the remaining amount and may be negative.
                        ISPT -= MOV.Item("IMP1").AcumuladoMensual
                    Else
                        ' The projected tax is brought back to the days paid: 2500 / 30 × 15 =
                        ' 1250.
                        ISPT = ((ISPT / DIASPROYECTA) * DIAS)
                    End If

                    .Item("IMP1").Total = ISPT

                    ' A captured IMP1 overrides the computed value but is still netted against
                    ' CRED below.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    'Calculo de Subsidio al Trabajo
                    .Item("SUBS").Total = 0

                    'Obtenemos el Credito al salario 
                    CREDITO = Tabla_Imp115.CuotaFija
                    'Aqui se Proporciona el Credito o Subsidio al empleo
                    If PERIODO.IsMesFin Then
                        CREDITO -= MOV.Item("CRED").AcumuladoMensual
                        ' At month end, the remaining credit is prorated by DIAS over
                        ' PERIODO.Dias: a remaining 400 with 15 of 15 days stays 400.
                        CREDITO = (CREDITO / PERIODO.Dias * DIAS)
                    Else
                        ' Other periods prorate the full table credit by DIAS over DIASPROYECTA.
                        CREDITO = ((CREDITO / DIASPROYECTA) * DIAS)
                    End If
                    .Item("CRED").Total = CREDITO
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If


                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A positive net goes to 51, and a negative net goes to 51A as a negative number.
                ' An exact zero assigns neither, so both keep their earlier values.
                IsptSaldo = .Item("IMP1").Total - .Item("CRED").Total

                If IsptSaldo > 0.0 Then
                    .Item("51").Total = IsptSaldo
                    .Item("51A").Total = 0.0
                ElseIf IsptSaldo < 0.0 Then
                    .Item("51").Total = 0.0
                    .Item("51A").Total = IsptSaldo
                End If

                ' Month-end settlement for a worker with perceptions. diasmensual counts current
                ' plus accumulated days, less absences and the absolute value of DINCAP in each.
                If (PERIODO.IsMesFin = True And .Item("PERC").Total > 0.0) Then
                    Dim diasmesp As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

                    Dim diasmensual As Double = 0.0
                    diasmensual += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    diasmensual = (diasmensual - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0.0, .Item("DINCAP").Total * (-1.0), .Item("DINCAP").Total)))
                    diasmensual += MOV.Item("DVIG").AcumuladoMensual + MOV.Item("SEPD").AcumuladoMensual + MOV.Item("DPEND").AcumuladoMensual + MOV.Item("DVAC").AcumuladoMensual
                    diasmensual = (diasmensual - (MOV.Item("DAUS").AcumuladoMensual + IIf(MOV.Item("DINCAP").AcumuladoMensual < 0.0, MOV.Item("DINCAP").AcumuladoMensual * (-1.0), MOV.Item("DINCAP").AcumuladoMensual)))

                    ' With refunds enabled and negative tax, the excess goes to 800 as a positive
                    ' amount. 51A becomes the credit prorated by diasmensual over calendar days,
                    ' negated.
                    If TRABAJADOR.Aplica_Dev_ISR = True And (.Item("IMP1").Total < 0.0) Then
                        .Item("800").Total = .Item("IMP1").Total * (-1.0)
                        .Item("51").Total = 0.0
                        .Item("51A").Total = (.Item("CRED").Total / diasmesp * diasmensual) * (-1.0)
                        If .Item("PERC").Total <= 0.0 Then
                            .Item("IMP1").Total = 0.0
                            .Item("CRED").Total = 0.0
                            .Item("800").Total = 0.0
                        End If
                    ElseIf TRABAJADOR.Aplica_Dev_ISR = False And (.Item("IMP1").Total < 0.0) Then
                        .Item("IMP1").Total = 0.0
                        .Item("CRED").Total = 0.0
                        .Item("51").Total = 0.0
                        .Item("51A").Total = 0.0

                    End If


                End If
                ' Captured nets are applied last and override everything above. If both 51 and 51A
                ' are captured, 51A wins and 51 ends at 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0.0
                End If
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0.0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads the month's tax evenly over the remaining sequences. The projected month income is
    ''' taxed, the tax and credit already accrued are subtracted, and the remainder is divided by
    ''' the number of sequences left.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try

            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim MOV As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim lim_mensual As Double
                Dim cuota_mensual As Double
                Dim exedente As Double
                Dim Ab As Double
                Dim Ispt As Double
                Dim Cred As Double
                Dim dife As Double
                Dim MESES_PROYECTA As Integer

                ' Counts the sequences left, including the current one: 4 in the month with
                ' current 2 gives 3. Values of 0 or less are raised to 1, so the later division
                ' never divides by zero.
                MESES_PROYECTA = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                If MESES_PROYECTA <= 0 Then MESES_PROYECTA = 1

                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Ab = .Item("PGR1").Total
                Else
                    ' Projected month income: current PGR1 of 4000 × 3 sequences left, plus 5000
                    ' accumulated, gives 17000. A captured PGR1 is used as the whole base instead,
                    ' without the accumulation.
                    Ab = (.Item("PGR1").Total * MESES_PROYECTA) + MOV.Item("PGR1").AcumuladoMensual
                End If
                ' This check runs after any capture, so a captured PGR1 of 0 also zeroes the
                ' taxes.
                If .Item("PGR1").Total > 0.0 Then
                    'Obtenemos la tabla de impuesto
                    Dim Tabla_Imp113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ab)
                    Dim Tabla_Imp114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ab)
                    Dim Tabla_Imp115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ab)
                    'calculo de ISR
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        lim_mensual = Tabla_Imp113.LimiteInferior
                        cuota_mensual = Tabla_Imp113.CuotaFija
                        exedente = Tabla_Imp113.Excedente / 100.0
                        ' Table tax on the projected base. The accrued IMP1 is then subtracted,
                        ' leaving what the remaining sequences must cover.
                        Ispt = ((Ab - lim_mensual) * (exedente)) + cuota_mensual
                        'mensualizamos el saldo
                        .Item("IMP1").Total = Ispt - MOV.Item("IMP1").AcumuladoMensual
                    End If
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        'Obtenemos el Credito al salario 
                        Cred = Tabla_Imp115.CuotaFija

                        'mensualizamos el saldo
                        .Item("CRED").Total = Cred - MOV.Item("CRED").AcumuladoMensual
                    End If

                    ' The division applies to captured IMP1 and CRED as well, so a captured value
                    ' is also spread. For example, a remaining tax of 900 with 3 sequences left
                    ' gives 300 now.
                    .Item("IMP1").Total = (.Item("IMP1").Total / MESES_PROYECTA)
                    .Item("CRED").Total = (.Item("CRED").Total / MESES_PROYECTA)

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' The net is split as in d_51_ISPT_; an exact zero leaves 51 and 51A unchanged.
                dife = .Item("IMP1").Total - .Item("CRED").Total

                If dife > 0.0 Then
                    .Item("51").Total = dife
                    .Item("51A").Total = 0.0
                ElseIf dife < 0.0 Then
                    .Item("51").Total = 0.0
                    .Item("51A").Total = dife
                End If

                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0.0
                End If
                ' This runs after the 51 capture, so a captured 51A takes precedence.
                If .Item("51A").Capturado Then
                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0.0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String) As Object
        'A     = Activo
        'B     = Baja 
        'L     = Licencia
        'VF    = Vacaciones
        'PF    = Prima de Vacaciones
        'IF    = Incapacidad
        'CS    = Cierre Sueldos
        'FT    = Faltas
        'RV    = Reserva de Vacaciones
        'GR    = Gratificacion
        'RS    = Reinstalacion  

        Try

            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR with subsidy for the days in the period. PGR1 is turned into a daily rate,
    ''' scaled to 30.4166 days and taxed by table. The tax, subsidy and credit are each scaled back
    ''' to the period's days before netting into 51 or 51A.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try


            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim lim_mensual As Double
                Dim cuota_mensual As Double
                Dim exedente As Double
                Dim ISPT As Double
                Dim lim_subsidio As Double
                Dim cuota_subsidio As Double
                Dim exedente_subsidio As Double
                Dim SubsNo As Double
                Dim CREDITO As Double
                Dim DIFERENCIA As Double
                Dim Ab As Double
                Dim SALDO_DIAS As Double
                Dim DIASPROYECTA As Double = gPARAMS02.DiasProyecta

                ' The fixed constant replaces the parameter read just above, so
                ' gPARAMS02.DiasProyecta has no effect in this method.
                DIASPROYECTA = 30.4166
                SALDO_DIAS = .Item("DNOM").Total + .Item("DPEND").Total

                ' Example: PGR1 of 7000 over SALDO_DIAS of 14 is 500 a day, giving a base of 500 ×
                ' 30.4166 ≈ 15208.3.
                Ab = (.Item("PGR1").Total / SALDO_DIAS) * DIASPROYECTA

                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Ab = (.Item("PGR1").Total / SALDO_DIAS) * DIASPROYECTA
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    Ab = (.Item("PGR1").Total / SALDO_DIAS) * DIASPROYECTA
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    Ab = (.Item("PGR1").Total / SALDO_DIAS) * DIASPROYECTA
                End If
                ' With no days, the divisions above give Infinity or NaN on Double rather than an
                ' exception. The base is reset to 0 so the table lookup gets a finite value.
                If SALDO_DIAS = 0.0 Then Ab = 0.0
                'Obtenemos la tabla de impuesto
                Dim Tabla_Imp113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ab)
                Dim Tabla_Imp114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ab)
                Dim Tabla_Imp115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ab)
                'calculo de ISR
                lim_mensual = Tabla_Imp113.LimiteInferior
                cuota_mensual = Tabla_Imp113.CuotaFija
                exedente = Tabla_Imp113.Excedente / 100.0
                ISPT = ((Ab - lim_mensual) * (exedente)) + cuota_mensual

                ' The tax is scaled back to the period: a 30.4166-day tax of 1520.83 over 14 days
                ' gives about 700.
                .Item("IMP1").Total = (ISPT / DIASPROYECTA) * SALDO_DIAS

                If .Item("IMP1").Capturado Then
                    ' Within a capture, the first nonzero of Cap1, Cap2 and Cap3 wins; a capture
                    ' with all three zero keeps the computed tax.
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                'Calculo de Subsidio al Trabajo
                lim_subsidio = Tabla_Imp114.LimiteInferior
                cuota_subsidio = Tabla_Imp114.CuotaFija
                exedente_subsidio = Tabla_Imp114.Excedente / 100.0
                ' The subsidy multiplies the base above the subsidy limit by both the 113 rate and
                ' the 114 rate, then adds the 114 fixed amount. Only the FactorSubcidio share of
                ' that result is kept.
                SubsNo = (((Ab - lim_subsidio) * exedente * exedente_subsidio) + cuota_subsidio) * gPARAMS02.FactorSubcidio

                .Item("SUBS").Total = (SubsNo / DIASPROYECTA) * SALDO_DIAS
                ' SUBN receives the part of the full subsidy not kept by FactorSubcidio, prorated
                ' the same way; with a factor of 1 it is 0.
                .Item("SUBN").Total = ((((Ab - lim_subsidio) * exedente * exedente_subsidio) + cuota_subsidio) - SubsNo) / DIASPROYECTA * SALDO_DIAS

                'Obtenemos el Credito al salario 
                CREDITO = Tabla_Imp115.CuotaFija
                'Aqui se Proporciona el Credito o Subsidio al empleo


                .Item("CRED").Total = (CREDITO / DIASPROYECTA) * SALDO_DIAS
                ' Unlike IMP1 and 51, the credit override needs no Capturado flag: any nonzero Cap
                ' field replaces the prorated credit.
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If


                ' Both the subsidy and the credit reduce the tax here.
                DIFERENCIA = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' Zero falls into the Else branch, so both 51 and 51A end at 0 instead of keeping
                ' earlier values.
                If DIFERENCIA > 0.0 Then
                    .Item("51").Total = DIFERENCIA
                    .Item("51A").Total = 0.0
                Else
                    .Item("51").Total = 0.0
                    .Item("51A").Total = DIFERENCIA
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

                ' 51A is overridden without checking Capturado and without clearing 51, so a
                ' nonzero 51A capture can leave both concepts set.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax 51B for aguinaldo 30, concept 21 and concept 29 when each is flagged Reglamento
    ''' 86. It uses the same marginal-rate approach as d_51x_REGLAMENTO_86_PTU_, but spreads each
    ''' amount over 30 of 365 days. Concepts 30 and 21 are taxed only above their exempt parts, EX30
    ''' and EX21.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim isr01 As New CLS_IMPUESTOS
        Dim isr02 As New CLS_IMPUESTOS
        Dim isr03 As New CLS_IMPUESTOS

        Dim S30 As Double
        Dim D_X365 As Double
        Dim D_PROY As Double
        Dim Ab_365 As Double
        Dim isr_dif As Double

        Dim isr_dia_30 As Double
        Dim isr_dia_proy As Double
        Dim isr_dia_21 As Double
        Dim isrptu_dia_31 As Double
        Dim DiasIsr86 As Integer
        Try


            With mCONCEPTOS
                CONCEPTOS = mCONCEPTOS
                isrptu_dia_31 = 0.0
                isr_dia_30 = 0.0
                isr_dia_21 = 0.0

                ' The same 30 days sets both the base month and the spreading, so changing
                ' DiasIsr86 changes both together.
                DiasIsr86 = 30
                S30 = mTRABAJADOR.SueldoDiario * DiasIsr86
                isr01.CalculoReglamento113SinSubsEmp_(S30)
                'Aguinaldo EX30
                If .Item("30").Reglamento = 86 Then

                    ' With 51B captured, the aguinaldo share is Cap1. The final step also sets 51B
                    ' to Cap1, so the computed shares for 21 and 29 are then discarded.
                    If .Item("51B").Capturado Then
                        isr_dia_30 = .Item("51B").Cap1
                    Else
                        D_X365 = (.Item("30").Total - .Item("EX30").Total)
                        ' Example: SueldoDiario 500 gives S30 of 15000. An aguinaldo of 10000 with
                        ' EX30 of 2700 leaves 7300, spread as 7300 / 365 × 30 = 600. If the two
                        ' table taxes differ by 120, the rate is 0.2 and the share is 7300 × 0.2 =
                        ' 1460.
                        D_PROY = D_X365 / 365 * DiasIsr86
                        Ab_365 = S30 + D_PROY

                        isr02.CalculoReglamento113SinSubsEmp_(Ab_365)
                        isr_dif = isr02.ISPT - isr01.ISPT

                        If D_PROY <> 0.0 Then
                            isr_dia_proy = isr_dif / D_PROY
                            isr_dia_30 = D_X365 * isr_dia_proy
                        Else
                            isr_dia_30 = 0.0
                        End If
                        'Validacion 20230824
                        If .Item("890Z").Capturado Or .Item("590Z").Capturado Then
                            If .Item("890Z").Cap1 <> 0.0 Or .Item("590Z").Cap1 <> 0.0 Then
                                isr_dia_30 = 0.0
                            End If
                        End If
                    End If
                Else
                    'si viene en cero el Aguinaldo 
                    isr_dia_30 = 0.0
                End If

                'PV REG 

                If .Item("21").Reglamento = 86 Then

                    D_X365 = (.Item("21").Total - .Item("EX21").Total)
                    D_PROY = D_X365 / 365 * DiasIsr86
                    Ab_365 = S30 + D_PROY

                    ' isr03 holds the comparison tax for 21 and is reused for 29, while isr01
                    ' stays as the base for all three concepts.
                    isr03.CalculoReglamento113SinSubsEmp_(Ab_365)
                    isr_dif = isr03.ISPT - isr01.ISPT

                    If D_PROY <> 0.0 Then
                        isr_dia_proy = isr_dif / D_PROY
                        isr_dia_21 = D_X365 * isr_dia_proy
                    Else
                        isr_dia_21 = 0.0
                    End If

                Else
                    'si viene en cero la vacacions
                    isr_dia_21 = 0.0
                End If

                If .Item("29").Reglamento = 86 Then
                    ' Concept 29 is taxed on its full total, with no exempt part subtracted.
                    D_X365 = .Item("29").Total

                    D_PROY = D_X365 / 365 * DiasIsr86
                    Ab_365 = S30 + D_PROY

                    isr03.CalculoReglamento113SinSubsEmp_(Ab_365)
                    isr_dif = isr03.ISPT - isr01.ISPT

                    If D_PROY <> 0.0 Then
                        isr_dia_proy = isr_dif / D_PROY

                        isrptu_dia_31 = D_X365 * isr_dia_proy
                    Else
                        isrptu_dia_31 = 0.0
                    End If
                Else
                    isrptu_dia_31 = 0.0
                End If

                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' The three shares are summed and floored at zero.
                    .Item("51B").Total = isr_dia_30 + isr_dia_21 + isrptu_dia_31
                    If .Item("51B").Total < 0.0 Then
                        .Item("51B").Total = 0.0
                    End If
                End If

                ' In a period marked IsEspecial but not IsEspecial2, only 51B remains; the regular
                ' tax concepts are cleared.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    .Item("51A").Total = 0.0
                    .Item("51").Total = 0.0
                    .Item("IMP1").Total = 0.0
                    .Item("CRED").Total = 0.0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_LORROREN.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

End Class
