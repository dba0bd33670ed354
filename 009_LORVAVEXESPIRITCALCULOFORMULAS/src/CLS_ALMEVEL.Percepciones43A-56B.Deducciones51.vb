' Works out one worker's payroll concepts for one period by reading and writing entries of a
' concept collection keyed by code strings. Most methods set a concept's Total from the first
' nonzero of Cap1, Cap2 and Cap3, or else from a formula. The percepción methods add their taxable
' part to the running "PGR1" total, so they must run before d_51_ISPT_, d_51_ISPT_SegunTabla or
' d_51_ISPT_Proyecta if the tax base is to include them. The tax methods put IMP1 minus credits
' into "51" when positive or "51A" when negative, and mANUALES supplies month-to-date amounts.
' Every method catches its own exceptions and shows them in a message box, so a failure leaves the
' collection partly updated.
Imports System.Windows.Forms

Partial Public Class CLS_ALMEVEL : Implements I_FORMULARIO


    ''' <summary>
    ''' Sets 43A only and does not touch PGR1, Exento or Gravado. A captured entry takes the first
    ''' nonzero capture, or 0 if all three are zero. Otherwise the value is derived from concept
    ''' 54's annual accumulation and concept 71's current total.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                '-----------------------------------------
                'Liquidacion de % Empresa
                '-----------------------------------------
                With .Item("43A")
                    ' When captured, the order is Cap1, then Cap2, then Cap3, so a nonzero Cap1
                    ' hides any value in the other two.
                    If .Capturado Then
                        '-----------------------------------------
                        'REALIZMOS LA CAPTURA
                        '-----------------------------------------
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
                        ' For example, 54 accumulated 10000 for the year and 71 totalling 3000
                        ' gives 10000 - 1500 = 8500.
                        .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Folds concepts 44, 44A and 28 into 44Z. When 44Z is captured but all three captures are
    ''' zero, no branch assigns a value, so 44Z keeps whatever Total it already had.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '-----------------------------------------
            With mCONCEPTOS
                '-----------------------------------------
                'el nuevo concepto de FA - 44Z, debe contener el acumulado de los siguientes conceptos
                '-----------------------------------------
                '44 - Liquidacion Parcial de F.A - Trabajador
                '44A - Cuota aportada por el trabajador
                '28 - Cuota Aportada por el Trabajador

                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 44 = 100, 44A = 200 and 28 = 300 give 44Z = 600.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The three source totals are cleared on both paths, so from here on only 44Z
                ' carries the amount and a captured 44Z discards them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' 44Z is not split into exempt and taxed parts and is not added to PGR1 here.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes grocery vouchers (45) from days worked, caps them at an exempt limit and rounds
    ''' them. It then splits the result into an exempt part, recorded in EX49, EXEN and 49.Exento,
    ''' and a taxable part added to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        'el calculo del los vales de despensa debe cumplir con lo siguiente de acuerdo al tipo de calculo
                        Dim Limite_Exento As Double
                        Dim Total_Percepciones As Double

                        '-----------------------------------------
                        'SE CONSIDERAN DIAS VIGENTES, VACACIONES O SEPTIMOS
                        '-----------------------------------------
                        Dim Dias As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("02").Total
                        ' The minimum wage drives both the 15.2-multiple ceiling below and the
                        ' per-day exempt ceiling further down.
                        Dim SalarioMinimo As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                        ' For example, a minimum wage of 200 gives 200 * 15.2 = 3040, and rounding
                        ' to 0 decimals keeps 3040.
                        Limite_Exento = SalarioMinimo * 15.2
                        Limite_Exento = Math.Round(Limite_Exento, 0)

                        Dim Vales As Double
                        Dim Aux As Double

                        ' Only Cap1 counts for a captured 45, and a zero Cap1 gives 0 vouchers
                        ' instead of falling back to the formula.
                        If .Item("45").Capturado Then
                            If .Item("45").Cap1 <> 0 Then
                                Vales = .Item("45").Cap1
                            Else
                                Vales = 0
                            End If
                        Else
                            ' The rate comes from gPARAMS02 and depends on whether the worker
                            ' type, after trimming, starts with "S". For example, a daily wage of
                            ' 500 over 15 days at a rate of 0.1 gives 750.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Aux = gPARAMS02.ValesDespensaSp
                                Vales = mTRABAJADOR.SueldoDiario * Dias * Aux
                            Else
                                Aux = gPARAMS02.ValesDespensaCp
                                Vales = mTRABAJADOR.SueldoDiario * Dias * Aux
                            End If
                        End If

                        ' Captured and computed amounts are both clipped to the ceiling.
                        If Vales > Limite_Exento Then Vales = Limite_Exento

                        '-----------------------------------------
                        'AQUI LO REDHONDEAMOS 
                        '-----------------------------------------
                        If Vales - Decimal.Truncate(Vales) > 0.5 Then
                            ' Only a fraction strictly above .5 rounds up: 750.6 becomes 751,
                            ' while 750.5 truncates to 750. Decimal.Truncate is applied to the
                            ' Double value and the result is stored back as Double.
                            Vales = Decimal.Truncate(Vales) + 1
                        Else
                            Vales = Decimal.Truncate(Vales)
                        End If

                        .Item("45").Total = Vales

                        ' This ceiling is minimum wage times days, a second limit separate from
                        ' the 15.2 multiple used above.
                        Total_Percepciones = SalarioMinimo * Dias
                        ' The exempt amount is the smaller of the vouchers and that ceiling. For
                        ' example, a minimum wage of 200 and 15 days give 3000, so 750 in vouchers
                        ' is fully exempt and adds 0 to PGR1.
                        Dim MontoExento = CDbl(IIf(.Item("45").Total <= Total_Percepciones, .Item("45").Total, Total_Percepciones))

                        .Item("EX49").Total = MontoExento


                        '-----------------------------------------
                        'SE AGREGO AL CONCEPTO 
                        .Item("EXEN").Total += .Item("EX49").Total
                        ' EXEN and PGR1 are running totals, so running this method twice in one
                        ' calculation counts the vouchers twice.
                        .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)


                        '-----------------------------------------
                        'SE AGREGO ESTE PARA SEPARAR EXENTO DEL DINERO
                        '-----------------------------------------
                        .Item("49").Exento = MontoExento
                        ' Gravado here is taken from concept 49's own Total, not from 45, while
                        ' Exento is the voucher exempt amount.
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            ' The message includes the worker's Clave so the failing record can be found.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            '-----------------------------------------
            With mCONCEPTOS
                ' The total is reset first so that an uncaptured run yields 0 rather than a
                ' leftover value; only Cap1 is read.
                .Item("45A").Total = 0
                If .Item("45A").Capturado Then .Item("45A").Total = .Item("45A").Cap1
                ' The whole amount is taxable: it goes to PGR1 in full and Exento is fixed at 0.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '-----------------------------------------
            With mCONCEPTOS
                ' No Capturado check is made here. Cap1 is a day count paid at 40% of the daily
                ' wage, Cap2 is days at the full wage, and Cap3 is a direct amount. For example, a
                ' daily wage of 500 and Cap1 = 3 give 600.
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' If all captures are zero, Total keeps its previous value, and that value is
                ' still added to PGR1 as fully taxable.
                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '-----------------------------------------
            With mCONCEPTOS

                ' The first nonzero capture is used as a direct amount without checking Capturado;
                ' if none is set, Total keeps its previous value.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' The whole amount is added to PGR1 and recorded as taxed.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '-----------------------------------------
            With mCONCEPTOS

                ' This follows the same pattern as concept 50: the first nonzero capture is a
                ' direct amount, and the total is added to PGR1 as fully taxable.
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the tax on concepts 31 and 31A when their Reglamento is 86, using a marginal rate.
    ''' Each amount is spread to a monthly share and added to a 30-day base wage, the tax difference
    ''' with and without the share is divided by the share, and the full amount is taxed at that
    ''' rate. The sum goes to 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ISR_Q As New CLS_IMPUESTOS
        Dim ISR_V As New CLS_IMPUESTOS
        Dim ISR_S As New CLS_IMPUESTOS
        Try
            '-----------------------------------------
            With mCONCEPTOS
                Dim Dias_Mes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim Ingreso_Actual As Double
                Dim Ingreso_Diario As Double
                ' The base income is always 30 daily wages, regardless of the period's own length.
                ' ISR_Q is then computed once on this base and serves as the reference for both
                ' concepts.
                Ingreso_Actual = mTRABAJADOR.SueldoDiario * 30

                Dim ISPT As Double
                Dim ISPT_Ingreso_Proyectado As Double
                Dim Ingreso_AdicionalProyectado As Double
                Dim ISPT_Proyectado As Double
                Dim Ingreso_Proyectado As Double
                Dim Tasa_Ipr As Double
                Dim Ingreso_a_Cobrar As Double
                Dim ISPT_Total As Double

                'Inicializamos 
                ISPT_Total = 0

                'CALCULO DE ISR x PTU
                ISR_Q.CalculoReglamento113SinSubsEmp_(Ingreso_Actual)

                If .Item("31").Reglamento = 86 Then
                    ' Only the non-exempt part of 31 is taxed, so EX31 must already be set.
                    Ingreso_a_Cobrar = .Item("31").Total - .Item("EX31").Total
                    ' This converts the yearly amount into a monthly share. For example, 36500 /
                    ' 365 * 30.4 = 3040.
                    ISPT = Ingreso_a_Cobrar / 365 * 30.4

                    Ingreso_Proyectado = Ingreso_Actual + ISPT


                    ISR_V.CalculoReglamento113SinSubsEmp_(Ingreso_Proyectado)
                    ' ISR_V is reused for 31A below, so its ISPT is read right after each
                    ' recalculation.
                    ISPT_Proyectado = ISR_V.ISPT - ISR_Q.ISPT 'lo que sale de InBase -Lo que sale sin incluir el bono 

                    If ISPT <> 0 Then
                        ' The marginal rate is the extra tax per unit of monthly share. For
                        ' example, 600 / 3040 ≈ 0.1974, and 36500 * 0.1974 ≈ 7204 of tax. A zero
                        ' share skips the division and adds nothing.
                        Tasa_Ipr = ISPT_Proyectado / ISPT
                        ISPT_Total = ISPT_Total + (Ingreso_a_Cobrar * Tasa_Ipr)
                    Else
                        ISPT_Total = ISPT_Total + 0
                    End If
                Else
                    ISPT_Total = ISPT_Total + 0
                End If


                'A los pagados por separado
                If .Item("31A").Reglamento = 86 Then
                    ' For 31A the whole total is taxed, with no exempt part subtracted.
                    Ingreso_a_Cobrar = .Item("31A").Total
                    ISPT = Ingreso_a_Cobrar / 365 * 30.4

                    Ingreso_Proyectado = Ingreso_Actual + ISPT


                    ISR_V.CalculoReglamento113SinSubsEmp_(Ingreso_Proyectado)
                    ISPT_Proyectado = ISR_V.ISPT - ISR_Q.ISPT 'lo que sale de InBase -Lo que sale sin incluir el bono 

                    If ISPT <> 0 Then
                        Tasa_Ipr = ISPT_Proyectado / ISPT
                        ISPT_Total = ISPT_Total + (Ingreso_a_Cobrar * Tasa_Ipr)
                    Else
                        ISPT_Total = ISPT_Total + 0
                    End If
                Else
                    ISPT_Total = ISPT_Total + 0
                End If

                ' 51B is overwritten, not added to, and ends at 0 when neither concept uses
                ' Reglamento 86.
                .Item("51B").Total = ISPT_Total

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out tax and subsidy from the period's named table on PGR1 alone, with no projection or
    ''' accumulation. It then sets 51 or 51A from their difference and lets captured 51 or 51A
    ''' values override the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTE SE USARA CUANDO EL MES NO TENGA UNA TABLA ESTABLECIDA Y SE APLICAR LO DE LA TABLA DEL SAT 
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ingresoGravado As Double = .Item("PGR1").Total
                    Dim ISPT As Double = 0
                    Dim CREDITO As Double = 0
                    Dim Total_ISR_93 As Double
                    '-----------------------------------------
                    If ingresoGravado > 0 Then
                        ' When PGR1 is zero or negative, neither call is made, so IMP1 and CRED
                        ' are both stored as 0.
                        ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, ingresoGravado)
                        CREDITO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, ingresoGravado)
                    End If

                    .Item("IMP1").Total = ISPT
                    .Item("CRED").Total = CREDITO
                    Total_ISR_93 = .Item("IMP1").Total - .Item("CRED").Total
                    ' A net of exactly 0 matches neither branch, so 51 and 51A keep their earlier
                    ' values.
                    If Total_ISR_93 > 0 Then
                        .Item("51").Total = Total_ISR_93
                        .Item("51A").Total = 0
                    ElseIf Total_ISR_93 < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = Total_ISR_93
                    End If
                    ' A captured 51 forces 51A to 0. If all three captures are zero, 51 keeps the
                    ' table result.
                    If .Item("51").Capturado Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            '-----------------------------------------
                            .Item("51").Total = .Item("51").Cap1

                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    ' 51A is checked after 51, so when both are captured 51A wins and 51 ends at
                    ' 0.
                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            '-----------------------------------------
                            .Item("51A").Total = .Item("51A").Cap1

                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function



    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Works out tax for the period from PGR1. At month end it uses month-to-date totals
            ' and subtracts what has already been withheld; in other periods it projects income
            ' over DiasProyecta days and prorates the tax and credit back to the days worked. The
            ' result goes to IMP1, CRED, 51/51A and, for a negative tax, to 800.
            With mTRABAJADOR
                With mCONCEPTOS
                    '-----------------------------------------
                    Dim DiasProyecta As Double = gPARAMS02.DiasProyecta



                    '-----------------------------------------
                    Dim Total_Dias_Acumulado As Double
                    '--------------------------------------------------
                    'AQUI SE VA A SUMAR ||DVIG DPEND DVAC DIASC SEPD||
                    '--------------------------------------------------
                    Dim TotalDE As Double = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total
                    '-----------------------------------------
                    'AQUI se trae el total de días acumulados ||DVIG DPEND DVAC||
                    '-----------------------------------------
                    Total_Dias_Acumulado = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                    Dim DiasEfectivos As Double
                    ' This adds the current period's days to the month's accumulated days. For
                    ' example, 15 now plus 15 accumulated gives 30, which is used for the
                    ' projection and the month-end 51A scaling.
                    DiasEfectivos = TotalDE + Total_Dias_Acumulado
                    '-----------------------------------------
                    'calculamos isr
                    '-----------------------------------------

                    'si no tiene percepciones se limpian isr y subsisio



                    Dim Limite_Inferior As Double
                    Dim Couta_Fija As Double
                    Dim Excedente As Double
                    Dim Base_Impuesto As Double
                    Dim Ingreso_Gravable As Double
                    Dim ImpuestoC As Double
                    Dim SubsidioC As Double
                    Dim Total_ISR_93 As Double


                    '-----------------------------------------
                    'CALCULO ISR
                    '-----------------------------------------
                    'SI HAY PERCEPCIONES SE HAYA 
                    If .Item("PGR1").Total > 0 Then
                        If mPERIODO.IsMesFin Then

                            ' At month end the base is the whole month's taxable income, for
                            ' example 15000 accumulated plus 7500 now = 22500. It becomes 0 when
                            ' the period has no days.
                            Ingreso_Gravable = IIf(TotalDE > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                        Else
                            ' Outside month end, income is annualised to DiasProyecta days:
                            ' (accumulated PGR1 + current PGR1) / DiasEfectivos * DiasProyecta. With
                            ' nothing accumulated, 7500 over 15 days and DiasProyecta 30.4 gives
                            ' 15200. IIf evaluates both arguments, so with DiasEfectivos zero this
                            ' Double division yields Infinity or NaN instead of throwing, and the
                            ' 0 branch is then taken.
                            Ingreso_Gravable = IIf(TotalDE > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total) / DiasEfectivos * DiasProyecta, 0)
                        End If

                        ' A nonzero capture on PGR1 replaces both its total and the tax base,
                        ' bypassing the projection; Capturado is not checked.
                        If .Item("PGR1").Cap1 <> 0 Then
                            '-----------------------------------------
                            'ASEGURADO POR RECURSOS HUMANOS
                            '-----------------------------------------
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            Ingreso_Gravable = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            Ingreso_Gravable = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            Ingreso_Gravable = .Item("PGR1").Total
                        End If

                        Limite_Inferior = 0
                        Couta_Fija = 0
                        Excedente = 0
                        Base_Impuesto = 0
                        ImpuestoC = 0
                        SubsidioC = 0
                        Total_ISR_93 = 0
                        ' All table lookups use the final base, and the bracket from
                        ' GetTablaImpuestos113 gives the limit, fixed fee and percentage.
                        Dim TablaReglamentoN As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ingreso_Gravable)
                        'Obtenemos la tabla de impuestos SS
                        Dim TablaReglamento114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ingreso_Gravable)
                        Dim TablaReglamento115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ingreso_Gravable)

                        Limite_Inferior = TablaReglamentoN.LimiteInferior
                        Couta_Fija = TablaReglamentoN.CuotaFija
                        Excedente = TablaReglamentoN.Excedente / 100
                        ' For example, income of 15200 in a bracket with a lower limit of 10000,
                        ' 20% and a fixed fee of 800 gives 5200 * 0.2 + 800 = 1840.
                        Base_Impuesto = (Ingreso_Gravable - Limite_Inferior) * Excedente + Couta_Fija

                        If mPERIODO.IsMesFin Then
                            ' At month end only the part not yet charged this month is kept, so
                            ' this value can be negative.
                            ImpuestoC = Base_Impuesto - mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            ' Outside month end, the projected tax is prorated to the period's
                            ' days. For example, 1840 / 30.4 * 15 ≈ 907.89.
                            ImpuestoC = Base_Impuesto / DiasProyecta * TotalDE
                        End If

                        .Item("IMP1").Total = ImpuestoC
                        '-----------------------------------------
                        'CONCEPTOS YA CAPTUARDOS
                        '-----------------------------------------
                        If .Item("IMP1").Capturado Then
                            ' A captured IMP1 overrides the computed tax; if all three captures
                            ' are zero, the computed value stays.
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If

                        ' SUBS is cleared so that only CRED acts as the credit in the net below.
                        .Item("SUBS").Total = 0

                        ' The subsidy is the fixed amount from table 115 for the same base. It is
                        ' reduced by the month's accumulated CRED, or prorated by days, in the
                        ' same way as the tax.
                        SubsidioC = TablaReglamento115.CuotaFija  'aqui la sacamos de la tabla

                        If mPERIODO.IsMesFin Then
                            SubsidioC = SubsidioC - mANUALES.Item("CRED").AcumuladoMensual
                        Else
                            SubsidioC = SubsidioC / DiasProyecta * TotalDE
                        End If
                        .Item("CRED").Total = SubsidioC

                        ' CRED captures override the subsidy without checking Capturado.
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If
                    Else
                        '-----------------------------------------
                        'no tiene percepciones
                        '-----------------------------------------
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If

                    'la suma
                    Total_ISR_93 = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                    ' A net of exactly 0 leaves 51 and 51A as they were.
                    If Total_ISR_93 > 0 Then
                        .Item("51").Total = Total_ISR_93
                        .Item("51A").Total = 0
                    ElseIf Total_ISR_93 < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = Total_ISR_93
                    End If

                    ' A negative tax, possible after subtracting the accumulated IMP1 at month
                    ' end, is moved as a positive amount to 800. For example, -120 becomes 120,
                    ' and both 51 and 51A are cleared.
                    If .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                    ' At month end a negative 51A is scaled by effective days over DiasProyecta.
                    ' For example, -300 / 30.4 * 15.2 = -150.
                    If (mPERIODO.IsMesFin) And .Item("51A").Total < 0 Then
                        .Item("51A").Total = .Item("51A").Total / DiasProyecta * DiasEfectivos
                    End If

                    '-----------------------------------------
                    'CONCEPTOS YA CAPTUARDOS
                    '-----------------------------------------
                    If .Item("51").Capturado Then
                        ' A captured 51 clears 51A first, then takes the first nonzero capture; if
                        ' all are zero, the computed 51 stays.
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            '-----------------------------------------
                            .Item("51").Total = .Item("51").Cap1

                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    ' 51A is handled last, so when both are captured 51A prevails and 51 ends at
                    ' 0.
                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    '-----------------------------------------
    'ESTE APLICA CUANDO SE PROYECTA CUANDO SE QUIERE LIQUIDAR UN MES 
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projects this period's taxable income over the periods left in the month and works out
        ' the month's tax and credit net of what has already accumulated. It then spreads both
        ' evenly over the remaining periods and sets 51 or 51A, with captured values overriding.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Limite_Inferior As Double
                    Dim Couta_Fija As Double
                    Dim Excedente As Double
                    Dim Base_Impuesto As Double
                    Dim SubsidioC As Double
                    Dim Total_ISR_93 As Double
                    Dim Ingreso_Proyectado As Double

                    '-----------------------------------------
                    'periodos que faltan para terminar el mes
                    '-----------------------------------------
                    Dim PeriodosRestantes As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    ' This counts the current period as one of those remaining. For example, 4
                    ' periods in the month with the current one being 2 gives 3, and a zero or
                    ' negative result is raised to 1 to avoid dividing by zero below.
                    If PeriodosRestantes <= 0 Then PeriodosRestantes = 1

                    ' A captured PGR1 takes Cap1 as the whole month's projected income. Otherwise,
                    ' for example, 5000 * 3 remaining + 10000 accumulated = 25000.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Ingreso_Proyectado = .Item("PGR1").Total
                    Else
                        Ingreso_Proyectado = .Item("PGR1").Total * PeriodosRestantes + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' The check uses the current total, so a captured Cap1 of 0 sends the
                    ' calculation to the no-income branch.
                    If .Item("PGR1").Total > 0 Then
                        Dim TablaReglamentoN As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Ingreso_Proyectado)
                        'Obtenemos la tabla de impuestos SS
                        Dim TablaReglamento114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Ingreso_Proyectado)
                        Dim TablaReglamento115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Ingreso_Proyectado)

                        ' A captured IMP1 is taken from Cap1, and it is still divided by the
                        ' remaining periods below.
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            Limite_Inferior = TablaReglamentoN.LimiteInferior
                            Couta_Fija = TablaReglamentoN.CuotaFija
                            Excedente = TablaReglamentoN.Excedente / 100
                            Base_Impuesto = (Ingreso_Proyectado - Limite_Inferior) * Excedente + Couta_Fija
                            ' This is the month's tax less what the month has already been
                            ' charged. For example, a month tax of 3000 with 1000 already charged
                            ' leaves 2000.
                            .Item("IMP1").Total = Base_Impuesto - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            SubsidioC = TablaReglamento115.CuotaFija  'aqui la sacamos de la tabla
                            ' The subsidy from table 115 is reduced by the month's accumulated
                            ' credit in the same way.
                            .Item("CRED").Total = SubsidioC - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' The remainder is spread evenly over the periods left. For example, 2000
                        ' / 3 ≈ 666.67.
                        .Item("IMP1").Total = .Item("IMP1").Total / PeriodosRestantes
                        .Item("CRED").Total = .Item("CRED").Total / PeriodosRestantes
                    Else
                        '-----------------------------------------
                        'no tiene percepciones
                        '-----------------------------------------
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If

                    ' Unlike d_51_ISPT_, SUBS is not subtracted here, and a net of 0 leaves 51 and
                    ' 51A unchanged.
                    Total_ISR_93 = .Item("IMP1").Total - .Item("CRED").Total
                    If Total_ISR_93 > 0 Then
                        .Item("51").Total = Total_ISR_93
                        .Item("51A").Total = 0
                    ElseIf Total_ISR_93 < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = Total_ISR_93
                    End If

                    '-----------------------------------------
                    'CONCEPTOS YA CAPTUARDOS
                    '-----------------------------------------
                    If .Item("51").Capturado Then
                        ' The capture is applied first and 51A is cleared afterwards. If all
                        ' captures are zero, 51 keeps its computed value.
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If
                    ' This runs after 51, so when both are captured 51A wins and 51 is set to 0.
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
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
End Class
