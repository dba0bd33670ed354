' Computes payroll concept amounts for one worker and period by writing Total, Exento and Gravado
' into concepts of the passed collections, addressed by string keys such as "45A", "PGR1", "IMP1"
' or "51". The perception methods set allowances and adjustments, and two of them add their total
' into "PGR1". The deduction methods read "PGR1", "PSGR" and the day-count concepts, together with
' month-to-date figures from mANUALES and rates from the shared gPARAMS02, and from them derive
' "IMP1", "CRED" and the result pair "51"/"51A", or a separate "51B" amount for concepts flagged
' with Reglamento 86. Since the tax methods read "PGR1", whatever adds to it must run before them
' in a calculation. Captured values (Capturado, Cap1 to Cap3) override computed amounts at fixed
' points in each method. Every method catches its own exceptions and shows a message box, and
' totals already written before the error stay in place.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.FUNCIONES_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRATAVO_518
    Implements I_FORMULARIO

#Region "Percepciones"

    ''' <summary>
    ''' Computes concept 45A from the days worked in this period. A captured Cap1 wins. Otherwise a
    ''' period whose Categoria starts with "M" gets 10% of SueldoDiario per day worked, and other
    ''' categories keep the 0 set at the start. In every case the amount is then capped at a daily
    ''' rate times the same days, and the whole of it is marked taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                ' Reset first, so that a period that is neither captured nor monthly ends at 0
                ' rather than keeping a total from an earlier run.
                .Item("45A").Total = 0

                mTRABAJADOR.LoadKardexBasico()

                Dim DiasPeriodo = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                '-------------------------Dias Trabajados MENSUAL----------------------------------
                Dim DiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                ' Days worked add DVIG, DVAC, SEPD and DPEND, then subtract DAUS net of DIASO.
                ' Example: 15 DVIG days with 3 DAUS and 1 DIASO give 15 - (3 - 1) = 13.
                DiasTrabajados = DiasTrabajados - (.Item("DAUS").Total - .Item("DIASO").Total)
                '----------------------------------------------------------------------------------

                '-------------------------Dias Trabajados Acumulado MENSUAL----------------------------------
                Dim DiasTrabajadosA = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                ' The month-to-date counterpart built from AcumuladoMensual subtracts DAUS and
                ' DIASO together instead of taking their difference.
                DiasTrabajadosA = DiasTrabajadosA - (mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual)
                '----------------------------------------------------------------------------------

                Dim Tope As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasTrabajados

                ' A captured Cap1 replaces the formula but still passes through the cap below.
                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1
                ElseIf Mid(mPERIODO.Categoria, 1, 1) = "M" Then
                    .Item("45A").Total = mTRABAJADOR.SueldoDiario * DiasTrabajados * 0.1
                End If

                ' The cap is gPARAMS02.UMA_Diario when AplicaUma is "SI", otherwise
                ' SalarioMinimoDf, times DiasTrabajados. Example: SueldoDiario 500 and 13 days
                ' give 500 * 13 * 0.1 = 650. With a daily rate of 100 the cap is 1,300, so 650
                ' stands. With 13 days and a rate of 40 the cap is 520, and 520 is kept.
                If .Item("45A").Total > Tope Then
                    .Item("45A").Total = Tope
                End If

                ' Exento is forced to 0, so Gravado always equals the final capped Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            ' The exception is shown and swallowed. The function returns no value, and any totals
            ' already written stay as they are.
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 only when gPARAMS02.Subsidio_Incap is nonzero. The first nonzero capture
    ''' picks the formula: Cap1 times 40% of SueldoDiario, Cap2 times the full SueldoDiario, or Cap3
    ''' as a fixed amount. If all three are 0, Total keeps its previous value. Example: SueldoDiario
    ''' 300 and Cap1 3 give 300 * 0.4 * 3 = 360.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If .Item("46").Cap1 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If

                        ' Subsidio_Incap 1 makes the whole amount taxable and 2 makes it wholly
                        ' exempt. Any other nonzero value leaves Exento and Gravado as they were.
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as Total. With none, Total keeps its earlier
    ''' value. That total is added into PGR1, the taxable base the ISR methods read, so this must
    ''' run before them.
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
                ' += accumulates without resetting PGR1, so running this twice in one calculation
                ' counts concept 50 twice in the base.
                .Item("PGR1").Total += .Item("50").Total

                '-- actualizar exento y gravado
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture precedence and PGR1 accumulation as concept 50, applied to 56B. The three extra
    ''' collection parameters are not read by this body.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                ' Adds into PGR1 as well, so 56B becomes part of the taxable base of the later ISR
                ' calculation. Running it again adds the amount again.
                .Item("PGR1").Total += .Item("56B").Total

                '-- actualizar exento y gravado
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 890Z only from a captured Cap1, and otherwise leaves Total untouched.
    ''' d_51x_REGLAMENTO_86_ checks this capture to decide whether concept 30 is taxed.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region "Deducciones"

    ''' <summary>
    ''' Mirror of the 890Z adjustment for the deduction 590Z. d_51x_REGLAMENTO_86_ checks it
    ''' alongside 890Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes 51B for 08A, 31 and 31A when each is flagged with Reglamento 86, by a marginal
    ''' method. One month of salary (SueldoDiario * 30) is passed alone to
    ''' CalculoReglamento113SinSubsEmp_. Then each item's monthly share (amount / 365 * 30.4) is
    ''' added and passed again. The rise in ISPT divided by that share gives a factor that is
    ''' applied to the item's full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I_30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        ' I_30 keeps the salary-only ISPT for the whole method. I_30PTU is reused for each item,
        ' and it is recomputed just before its ISPT is read, so each difference uses only that
        ' item's share.
        Dim I_30PTU As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ManejoPtu = New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                Dim PTU As Double = 0
                Dim Mensual As Double = 0
                Dim PTUMen As Double = 0
                Dim PTUMenCapturado As Boolean = False
                Dim PTUMensual As Double = 0
                Dim DiasPeriodo = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                Dim sueldoMensual As Double

                Dim Base As Double
                Dim ValorTemporal As Double
                Dim Factor As Double
                Dim IMP1 As Double
                Dim SUBS As Double
                Dim CRED As Double
                Dim ISRMensual As Double
                Dim ISRMensualFinal As Double
                Dim TasaISPTPTU As Double
                Dim ImpuestoGeneradoMensual As Double
                Dim ImpuestoTotal As Double
                Dim DiasTrabMen As Double
                Dim DiasTrabMenA As Double
                Dim DiasTrabMensual As Double
                '---------------------------------------------------------------------------------
                Dim impuesto As Double
                Dim Totalgravable As Double
                Dim DiferenciaImp As Double
                Dim importeGen As Double
                Dim diastrabajados As Double

                ' The baseline always uses 30 salary days, whatever the length of the period.
                sueldoMensual = mTRABAJADOR.SueldoDiario * 30

                PTUMen = 0
                ISRMensualFinal = 0

                '---------
                I_30.CalculoReglamento113SinSubsEmp_(sueldoMensual)

                ' A captured 51B takes Cap1 and skips all three item calculations.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        PTU = .Item("08A").Total
                        ' Example: an 08A of 12,000 gives a share of 12,000 / 365 * 30.4 ≈ 999.45.
                        ' If ISPT rises by 200, Factor ≈ 0.2001 and the tax is 12,000 * 0.2001 ≈
                        ' 2,401.
                        diastrabajados = PTU / 365 * 30.4
                        ImpuestoTotal = sueldoMensual + diastrabajados

                        I_30PTU.CalculoReglamento113SinSubsEmp_(ImpuestoTotal)

                        impuesto = I_30PTU.ISPT - I_30.ISPT

                        ' Guards the division when the item amount is 0. The tax is then 0 instead
                        ' of a division error.
                        If diastrabajados <> 0 Then
                            Factor = impuesto / diastrabajados
                            ISRMensualFinal = PTU * Factor
                        Else
                            ISRMensualFinal = 0
                        End If
                    Else
                        ISRMensualFinal = 0
                    End If

                    '-----

                    If .Item("31").Reglamento = 86 Then
                        ' Concept 31 is taken net of EX31, while 08A and 31A use their full
                        ' totals.
                        PTU = .Item("31").Total - .Item("EX31").Total
                        diastrabajados = PTU / 365 * 30.4
                        ImpuestoTotal = sueldoMensual + diastrabajados

                        I_30PTU.CalculoReglamento113SinSubsEmp_(ImpuestoTotal)

                        impuesto = I_30PTU.ISPT - I_30.ISPT

                        If diastrabajados <> 0 Then
                            Factor = impuesto / diastrabajados
                            ' Concepts 31 and 31A accumulate into PTUMen, while 08A goes to
                            ' ISRMensualFinal. The two are summed into 51B afterwards.
                            PTUMen = PTUMen + PTU * Factor
                        Else
                            PTUMen = PTUMen + 0
                        End If
                    Else
                        PTUMen = PTUMen + 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        PTU = .Item("31A").Total
                        diastrabajados = PTU / 365 * 30.4
                        ImpuestoTotal = sueldoMensual + diastrabajados

                        I_30PTU.CalculoReglamento113SinSubsEmp_(ImpuestoTotal)

                        impuesto = I_30PTU.ISPT - I_30.ISPT

                        If diastrabajados <> 0 Then
                            Factor = impuesto / diastrabajados
                            PTUMen = PTUMen + PTU * Factor
                        Else
                            PTUMen = PTUMen + 0
                        End If
                    Else
                        PTUMen = PTUMen + 0
                    End If

                    ' The result is the sum of the three item taxes. An item not flagged with
                    ' Reglamento 86 contributes 0.
                    .Item("51B").Total = PTUMen + ISRMensualFinal
                    ' A negative ISPT difference can make the sum negative. 51B is then floored at
                    ' 0.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla. It is Overridable, so a
    ''' derived formula class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes IMP1 from the 113 table, CRED from the 115 table's CuotaFija, and puts their
    ''' difference into 51 when positive or 51A when negative. At month end (IsMesFin) it uses the
    ''' actual month-to-date taxable income and subtracts what earlier periods of the month
    ''' recorded. Other periods project a monthly base and prorate back by days worked. SUBS is
    ''' always 0 here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' The projection length comes from the shared gPARAMS02, so every
                            ' worker in a run uses the same value.
                            Dim DiasProyecta = gPARAMS02.DiasProyecta
                            '=========================VARIABLES =============================================================

                            Dim Base As Double
                            Dim ImporteExcedente As Double
                            Dim Factor As Double
                            Dim IMP1 As Double
                            Dim ISRMensual As Double
                            Dim ISRFinal As Double
                            Dim Totalgravable As Double
                            Dim CreditoISR As Double
                            Dim DiasTrabMensual As Double
                            Dim DiasTrabMenA As Double

                            '---------------------------------------------------------------------------------------------


                            '-------------------------Dias Trabajados MENSUAL----------------------------------
                            DiasTrabMensual = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                            ' Period days add DVIG, SEPD, DPEND, DVAC and DIASC, then subtract
                            ' DAUS. The block that follows repeats this with the month-to-date
                            ' accumulations, and the two sums make the divisor of the projection.
                            DiasTrabMensual = DiasTrabMensual - .Item("DAUS").Total
                            '---------------------------------------

                            DiasTrabMenA = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                            DiasTrabMenA = DiasTrabMenA - mANUALES.Item("DAUS").AcumuladoMensual
                            '---------------------------------------

                            '---------------------------------------------------------------------------------------------

                            Dim TotalgravableMensual As Double
                            Dim DiasTrabajadosAux As Double

                            '==========================================================

                            '-----------------------------------------Calculo Mensual------------------------------------------------------

                            If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                                If mPERIODO.IsMesFin Then
                                    ' At month end the base is the real month total of PGR1 and
                                    ' PSGR, including this period, with no projection. It is 0
                                    ' when this period has no positive days worked.
                                    TotalgravableMensual = IIf(DiasTrabMensual > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                                    '****MENSUAL*****

                                Else
                                    ' Between month ends, the month's taxable income so far is
                                    ' scaled to a full month. It is divided by the month's
                                    ' days so far (this period's plus the accumulated ones) and
                                    ' multiplied by DiasProyecta. Example: 7,500
                                    ' over 15 days with DiasProyecta 30.4 gives 7,500 / 15 *
                                    ' 30.4 = 15,200. IIf evaluates both branches, so the
                                    ' division runs even when the days are zero.
                                    TotalgravableMensual = IIf(DiasTrabMensual > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (DiasTrabMensual + DiasTrabMenA) * DiasProyecta, 0)
                                    '***QUINCENAL**

                                End If

                                ' A captured PGR1 replaces both this period's PGR1 and the monthly
                                ' base, so the captured figure is treated as already monthly and
                                ' is not projected.
                                If .Item("PGR1").Cap1 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    TotalgravableMensual = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap2 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    TotalgravableMensual = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap3 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    TotalgravableMensual = .Item("PGR1").Total
                                End If

                                '=======DE ACUERDO AL DATO ANTERIOR BSCAR EN LA TABLA DAU
                                '------------------------------------BUSQUEDA EN TABLAS---------------------------------
                                Dim TablaIMPUESTOS_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalgravableMensual)
                                Dim TablaIMPUESTOS_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalgravableMensual)
                                Dim TablaIMPUESTOS_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalgravableMensual)

                                '---IMPUESTO
                                Base = TablaIMPUESTOS_113.LimiteInferior
                                Factor = TablaIMPUESTOS_113.CuotaFija
                                ImporteExcedente = TablaIMPUESTOS_113.Excedente / 100
                                ' Bracket formula: (base - LimiteInferior) * Excedente% +
                                ' CuotaFija. Example: a base of 15,200 in a bracket with
                                ' LimiteInferior 10,000, Excedente 20 and CuotaFija 800 gives
                                ' 5,200 * 0.2 + 800 = 1,840.
                                IMP1 = (TotalgravableMensual - Base) * ImporteExcedente + Factor
                                ' At month end this period's IMP1 is the month's tax minus the
                                ' IMP1 already charged this month. Otherwise the monthly tax is
                                ' prorated, for example 1,840 / 30.4 * 15 ≈ 907.89.
                                If mPERIODO.IsMesFin Then
                                    IMP1 = IMP1 - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    IMP1 = IMP1 / DiasProyecta * DiasTrabMensual
                                End If
                                .Item("IMP1").Total = IMP1
                                ' The capture is applied after the computation, so a captured IMP1
                                ' replaces the table result but still feeds ISRFinal.
                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                End If

                                '--SUBSIDIO
                                .Item("SUBS").Total = 0

                                '--ISR

                                ISRMensual = TablaIMPUESTOS_115.CuotaFija

                                ' At month end CRED is CuotaFija minus the CRED already granted
                                ' this month, scaled by days worked over mPERIODO.Dias. Example:
                                ' 400 - 200 = 200, times 15 / 15 gives 200. Between month ends it
                                ' is prorated over DiasProyecta like IMP1.
                                If mPERIODO.IsMesFin Then
                                    ISRMensual = ISRMensual - mANUALES.Item("CRED").AcumuladoMensual
                                    ISRMensual = ISRMensual / mPERIODO.Dias * DiasTrabMensual
                                Else
                                    ISRMensual = ISRMensual / DiasProyecta * DiasTrabMensual
                                End If
                                .Item("CRED").Total = ISRMensual
                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                End If
                            Else
                                '---IMPUESTO
                                .Item("IMP1").Total = 0

                                '--SUBSIDIO
                                .Item("SUBS").Total = 0

                                '--ISR
                                .Item("CRED").Total = 0
                            End If
                            ' --------
                            ISRFinal = .Item("IMP1").Total - .Item("CRED").Total
                            ' When ISRFinal is exactly 0, neither branch runs, so 51 and 51A keep
                            ' whatever values they held before this call.
                            If ISRFinal > 0 Then
                                .Item("51").Total = ISRFinal
                                .Item("51A").Total = 0
                            ElseIf ISRFinal < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = ISRFinal
                            End If

                            ' The month-end correction runs only when PERC is positive.
                            ' DiasTrabajadosMes is the number of calendar days of the month of
                            ' FechaInicial.
                            If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                                Dim DiasTrabajadosMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                                Dim DiasTrabajados As Double = 0
                                DiasTrabajados += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                ' DINCAP counts as absence whatever its sign, because IIf takes
                                ' its absolute value. The month-to-date days are added next, so
                                ' DiasTrabajados covers the whole month.
                                DiasTrabajados = DiasTrabajados - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                                DiasTrabajados += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                DiasTrabajados = DiasTrabajados - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                                ' At month end a negative IMP1 means the IMP1 already accumulated
                                ' exceeds the month's tax. With Aplica_Dev_ISR, 800 gets that
                                ' excess as a positive amount, 51 is zeroed, and 51A becomes CRED
                                ' prorated by days worked over calendar days, negated. Example:
                                ' CRED 300 in a 31-day month with 28 days worked gives 300 / 31 *
                                ' 28 * -1 ≈ -270.97.
                                If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                                    .Item("800").Total = .Item("IMP1").Total * -1
                                    .Item("51").Total = 0
                                    .Item("51A").Total = .Item("CRED").Total / DiasTrabajadosMes * DiasTrabajados * -1
                                    If .Item("PERC").Total <= 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0
                                    End If
                                ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0
                                End If
                            End If


                            ' Captures on 51 and 51A are applied last, so they override everything
                            ' above. If both are captured, 51A's check runs second and zeroes 51.
                            If .Item("51").Capturado Then
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0
                            End If
                            If .Item("51A").Capturado Then
                                .Item("51").Total = 0
                                .Item("51A").Total = .Item("51A").Cap1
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
    ''' Projects the month from the pay sequences still to come. This period's PGR1 is multiplied by
    ''' the remaining sequences, counting the current one, and added to the month-to-date PGR1. The
    ''' tax and credit for that month, less what the month already recorded, are spread evenly over
    ''' the remaining sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            ' Example: SecuenciasMes 2 and SecuenciaActual 1 give 2. A PGR1 of
                            ' 5,000 with nothing accumulated projects 10,000. A monthly IMP1 of
                            ' 1,000 and CRED of 200 then become 500 and 100 for this period.
                            Dim SecuenciasRestantes = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                            Dim Base As Double
                            Dim ImporteExcedente As Double
                            Dim Factor As Double
                            Dim IMP1 As Double
                            Dim CRED As Double
                            Dim SUBS As Double
                            Dim ISRMensualFinal As Double
                            Dim Totalgravable As Double
                            Dim CreditoISR As Double
                            Dim DiasTrabMensual As Double
                            Dim DiasTrabMenA As Double
                            Dim TablaIMPUESTOS_113 As CLS_TABLAS_IMPUESTOS
                            Dim TablaIMPUESTOS_115 As CLS_TABLAS_IMPUESTOS

                            ' Keeps the multiplier and divisor at least 1 when SecuenciaActual is
                            ' past SecuenciasMes.
                            If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1

                            ' A captured PGR1 is used directly as the monthly base, without the
                            ' multiplication or the accumulated amount.
                            If .Item("PGR1").Capturado Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                Totalgravable = .Item("PGR1").Total
                            Else
                                Totalgravable = .Item("PGR1").Total * SecuenciasRestantes + mANUALES.Item("PGR1").AcumuladoMensual
                            End If

                            ' The test uses this period's PGR1, not the projected base. A period
                            ' with no taxable income of its own therefore gets zero IMP1 and CRED
                            ' even if earlier periods had income.
                            If .Item("PGR1").Total > 0 Then
                                '------------------------------------BUSQUEDA EN TABLAS---------------------------------
                                TablaIMPUESTOS_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Totalgravable)
                                Dim TablaIMPUESTOS_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Totalgravable)
                                TablaIMPUESTOS_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Totalgravable)

                                '***calcula impuesto mensual***
                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    Base = TablaIMPUESTOS_113.LimiteInferior
                                    Factor = TablaIMPUESTOS_113.CuotaFija
                                    ImporteExcedente = TablaIMPUESTOS_113.Excedente / 100
                                    IMP1 = (Totalgravable - Base) * ImporteExcedente + Factor
                                    ' Subtracting the IMP1 accumulated this month leaves what the
                                    ' rest of the month still owes, which is then divided among
                                    ' the remaining sequences.
                                    .Item("IMP1").Total = IMP1 - mANUALES.Item("IMP1").AcumuladoMensual
                                End If

                                '***crédito fiscal mensual***
                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    CreditoISR = TablaIMPUESTOS_115.CuotaFija
                                    .Item("CRED").Total = CreditoISR - mANUALES.Item("CRED").AcumuladoMensual
                                End If

                                ' The division also applies to captured IMP1 and CRED, so a
                                ' captured value is spread over the remaining sequences as well.
                                .Item("IMP1").Total = .Item("IMP1").Total / SecuenciasRestantes
                                .Item("CRED").Total = .Item("CRED").Total / SecuenciasRestantes
                            Else
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("SUBS").Total = 0
                            End If

                            ISRMensualFinal = .Item("IMP1").Total - .Item("CRED").Total
                            If ISRMensualFinal > 0 Then
                                .Item("51").Total = ISRMensualFinal
                                .Item("51A").Total = 0
                            ElseIf ISRMensualFinal < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = ISRMensualFinal
                            End If

                            ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3 and
                            ' clears 51A. If all three are 0, the computed 51 stays while 51A is
                            ' still cleared.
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
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto and passes Operacion through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Per-period calculation with no month-to-date figures. PGR1 is projected to a month using
    ''' DNOM plus DPEND days, then run through the 113 table for tax, the 114 table for a subsidy
    ''' and the 115 table for a credit. Each result is prorated back to the days of the period.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasProyecta = gPARAMS02.DiasProyecta
                    ' The value read from gPARAMS02 is overwritten at once, so this method always
                    ' projects with 30.4166.
                    DiasProyecta = 30.4166
                    '=========================VARIABLES =============================================================

                    Dim Base As Double
                    Dim ImporteExcedente As Double
                    Dim Factor As Double
                    Dim IMP1 As Double
                    Dim ISRMensual As Double
                    Dim ISRFinal As Double
                    Dim Totalgravable As Double
                    Dim CreditoISR As Double
                    Dim DiasTrabMensual As Double
                    Dim DiasTrabMenA As Double

                    '---------------------------------------------------------------------------------------------
                    Dim SUBS As Double
                    Dim SUBSN As Double
                    Dim BaseSubsidio As Double
                    Dim FactorSubsidio As Double
                    Dim ExcedenteSubsidio As Double
                    '---------------------------------------------------------------------------------------------

                    '-------------------------Dias Trabajados MENSUAL----------------------------------
                    DiasTrabMensual = .Item("DNOM").Total + .Item("DPEND").Total
                    '_________________________________________________________

                    Totalgravable = IIf(DiasTrabMensual > 0, (.Item("PGR1").Total / DiasTrabMensual) * DiasProyecta, 0)
                    ' A PGR1 capture recomputes the base from the captured amount with the same
                    ' projection, whereas d_51_ISPT_ takes a captured PGR1 as the monthly base.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        Totalgravable = IIf(DiasTrabMensual > 0, (.Item("PGR1").Total / DiasTrabMensual) * DiasProyecta, 0)
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        Totalgravable = IIf(DiasTrabMensual > 0, (.Item("PGR1").Total / DiasTrabMensual) * DiasProyecta, 0)
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        Totalgravable = IIf(DiasTrabMensual > 0, (.Item("PGR1").Total / DiasTrabMensual) * DiasProyecta, 0)
                    End If

                    '=======DE ACUERDO AL DATO ANTERIOR BSCAR EN LA TABLA DAU
                    '------------------------------------BUSQUEDA EN TABLAS---------------------------------
                    Dim TablaIMPUESTOS_113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Totalgravable)
                    Dim TablaIMPUESTOS_114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Totalgravable)
                    Dim TablaIMPUESTOS_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Totalgravable)

                    '---IMPUESTO
                    Base = TablaIMPUESTOS_113.LimiteInferior
                    Factor = TablaIMPUESTOS_113.CuotaFija
                    ImporteExcedente = TablaIMPUESTOS_113.Excedente / 100
                    IMP1 = (Totalgravable - Base) * ImporteExcedente + Factor
                    ' Example: a PGR1 of 7,000 over 14 days projects to 7,000 / 14 * 30.4166 ≈
                    ' 15,208.30. The monthly tax from the bracket formula is then multiplied by 14
                    ' / 30.4166 to return to the period.
                    .Item("IMP1").Total = IMP1 / DiasProyecta * DiasTrabMensual

                    'condicion para cuando ya le han calculado el impuesto
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    '---SUBSIDIO
                    BaseSubsidio = TablaIMPUESTOS_114.LimiteInferior
                    ' The subsidy terms come from the 114 bracket of the same projected base.
                    FactorSubsidio = TablaIMPUESTOS_114.CuotaFija
                    ExcedenteSubsidio = TablaIMPUESTOS_114.Excedente / 100
                    ' The subsidy is (base - LimiteInferior of 114) times the 113 Excedente rate
                    ' times the 114 Excedente rate, plus the 114 CuotaFija, all scaled by
                    ' gPARAMS02.FactorSubcidio.
                    SUBS = ((Totalgravable - BaseSubsidio) * ImporteExcedente * ExcedenteSubsidio + FactorSubsidio) * gPARAMS02.FactorSubcidio
                    .Item("SUBS").Total = SUBS / DiasProyecta * DiasTrabMensual
                    ' SUBN receives the unscaled subsidy minus SUBS, prorated the same way, so
                    ' SUBS plus SUBN always equals the unscaled subsidy for the period.
                    .Item("SUBN").Total = ((Totalgravable - BaseSubsidio) * ImporteExcedente * ExcedenteSubsidio + FactorSubsidio - SUBS) / DiasProyecta * DiasTrabMensual


                    '--ISR
                    CreditoISR = TablaIMPUESTOS_115.CuotaFija
                    ' The credit is the 115 CuotaFija prorated by the period's days over 30.4166.
                    .Item("CRED").Total = CreditoISR / DiasProyecta * DiasTrabMensual
                    ' CRED overrides are checked by nonzero Cap values alone, without testing
                    ' Capturado.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1

                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2

                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If
                    ' Both SUBS and CRED reduce IMP1 here, unlike the other ISR methods, which set
                    ' SUBS to 0.
                    ISRFinal = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    ' A result of exactly 0 goes to the Else branch, so 51 and 51A are both
                    ' written as 0 instead of keeping older values.
                    If ISRFinal > 0 Then
                        .Item("51").Total = ISRFinal
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = ISRFinal
                    End If
                    ' A captured 51 takes its first nonzero Cap but does not clear 51A.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    ' 51A overrides apply whenever a Cap is nonzero, regardless of Capturado, and
                    ' they do not clear 51, so both concepts can end up nonzero.
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2

                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B for concepts 30, 21 and 29 flagged with Reglamento 86. It uses the same
    ''' marginal method as the PTU variant, but the monthly share is amount / 365 * 30 instead of *
    ''' 30.4. In a special period that is not IsEspecial2, it also clears the regular ISR concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim I_Sueldo As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim I_30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim I_Otros As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                Dim PTU As Double = 0
                Dim Despensa As Double = 0
                Dim Mensual As Double = 0
                Dim TotalISR30 As Double = 0
                Dim TotalISR21 As Double = 0
                Dim TotalISR29 As Double = 0

                Dim diasConSueldo As Integer = 0
                Dim sueldomensual As Double = 0
                Dim ISRConSueldo As Double = 0
                Dim ISRSinSueldo As Double = 0

                Dim Base As Double
                Dim ValorTemporal As Double
                Dim Factor As Double
                Dim IMP1 As Double
                Dim SUBS As Double
                Dim CRED As Double
                Dim ISRMensual As Double
                Dim ISRMensualFinal As Double
                Dim TasaISPTPTU As Double
                Dim ImpuestoGeneradoMensual As Double
                Dim ImpuestoTotal As Double
                Dim DiasTrabMen As Double
                Dim DiasTrabMenA As Double
                Dim DiasTrabMensual As Double
                '---------------------------------------------------------------------------------
                Dim impuesto As Double
                Dim Totalgravable As Double
                Dim DiferenciaImp As Double
                Dim importeGen As Double
                Dim diastrabajados As Double


                ' Both the salary baseline and each monthly share use these 30 days.
                diasConSueldo = 30
                sueldomensual = mTRABAJADOR.SueldoDiario * diasConSueldo

                '-----------
                I_Sueldo.CalculoReglamento113SinSubsEmp_(sueldomensual)

                '---------
                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B gives concept 30's part directly. The final step applies the
                    ' same capture to the whole 51B, so the 21 and 29 amounts are then not used.
                    If .Item("51B").Capturado Then
                        TotalISR30 = .Item("51B").Cap1
                    Else

                        PTU = .Item("30").Total - .Item("EX30").Total
                        ' Example: a concept 30 of 9,000 with an EX30 of 1,700 leaves 7,300. Its
                        ' monthly share is 7,300 / 365 * 30 = 600, and that share is added to the
                        ' salary before ISPT is computed.
                        diastrabajados = PTU / 365 * diasConSueldo
                        ImpuestoTotal = sueldomensual + diastrabajados

                        I_30.CalculoReglamento113SinSubsEmp_(ImpuestoTotal)

                        impuesto = I_30.ISPT - I_Sueldo.ISPT
                        If diastrabajados <> 0 Then
                            Factor = impuesto / diastrabajados
                            TotalISR30 = PTU * Factor
                        Else
                            TotalISR30 = 0
                        End If
                        '****={vales tomados en cuenta para calculo de aguinaldo}******
                        '=>  Si alguno de los vales se calculo  entonces el calculo agrstandar
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And ((.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0)) Then
                            TotalISR30 = 0
                        End If
                    End If
                Else
                    TotalISR30 = 0
                End If

                '-----------
                If .Item("21").Reglamento = 86 Then
                    ' Concept 21 is taken net of EX21, while concept 29 below uses its full total.
                    PTU = .Item("21").Total - .Item("EX21").Total
                    diastrabajados = PTU / 365 * diasConSueldo
                    ImpuestoTotal = sueldomensual + diastrabajados

                    ' I_Otros is shared by concepts 21 and 29. Each call recomputes it just before
                    ' ISPT is read, so the two results do not mix.
                    I_Otros.CalculoReglamento113SinSubsEmp_(ImpuestoTotal)

                    impuesto = I_Otros.ISPT - I_Sueldo.ISPT
                    If diastrabajados <> 0 Then
                        Factor = impuesto / diastrabajados
                        TotalISR21 = PTU * Factor
                    Else
                        TotalISR21 = 0
                    End If
                Else
                    TotalISR21 = 0
                End If

                '-----------
                If .Item("29").Reglamento = 86 Then
                    PTU = .Item("29").Total
                    diastrabajados = PTU / 365 * diasConSueldo
                    ImpuestoTotal = sueldomensual + diastrabajados

                    I_Otros.CalculoReglamento113SinSubsEmp_(ImpuestoTotal)

                    impuesto = I_Otros.ISPT - I_Sueldo.ISPT
                    If diastrabajados <> 0 Then
                        Factor = impuesto / diastrabajados
                        TotalISR29 = PTU * Factor
                    Else
                        TotalISR29 = 0
                    End If
                Else
                    TotalISR29 = 0
                End If

                '---------
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' The three concept taxes are summed, and a negative sum is floored at 0, as
                    ' in the PTU variant.
                    .Item("51B").Total = TotalISR30 + TotalISR21 + TotalISR29
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If

                End If

                ' In a period flagged IsEspecial but not IsEspecial2, the regular ISR concepts 51,
                ' 51A, IMP1 and CRED are zeroed, and 51B keeps the value set above.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
