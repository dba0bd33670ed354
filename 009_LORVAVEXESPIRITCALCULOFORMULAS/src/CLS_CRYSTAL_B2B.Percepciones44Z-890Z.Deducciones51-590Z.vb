' Payroll concept formulas for one worker and one period, where each method reads and writes the
' Total, Exento and Gravado fields of entries in the shared concepts collection, looked up by
' concept code. Some methods also read AcumuladoMensual values from the annual collection and
' parameters from gPARAMS02. Several perception methods add their taxable amounts into the PGR1 or
' PSGR accumulators, which the tax methods later read to build the base S30, so those perceptions
' must run before d_51_ISPT_ or d_51_ISPT_Proyecta. Captured values (Capturado with Cap1 to Cap3)
' override computed ones throughout. Every method catches any exception, shows it in a message box
' and returns, keeping whatever it had already written.
Imports Procesos_Lorvavex.Modelos
Imports Procesos_Lorvavex.Agentes

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO


    ''' <summary>
    ''' Folds concepts 44, 44A and 28 into 44Z, or uses a captured amount instead, and then clears
    ''' the three source totals.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                ' Uses the first nonzero of Cap1, Cap2, Cap3; if all three are zero, Total keeps
                ' the value it already had.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 = 1000, 44A = 200 and 28 = 50 give a 44Z total of 1250.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' Clearing the sources keeps their amounts only in 44Z, so nothing is counted
                ' twice. It also means this must run after 44, 44A and 28 are computed; a second
                ' uncaptured call would sum zeros and set 44Z to 0.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' 44Z is left with neither an exempt nor a taxable split.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With


        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function




#Region " Percepciones "

    ''' <summary>
    ''' Computes the grocery voucher perception 45, limits it, splits off the exempt part into 45,
    ''' 49 and EX49, and adds the taxable remainder to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADORc = mTRABAJADOR
        Try


            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS
            Dim ANUALES = mANUALES
            Dim DiasTrabajo As Double
            Dim DiasAcumulados As Double

            ' Days in the period are the sum of DVIG, DVAC, SEPD and DPEND, minus the absences in
            ' DAUS that are not offset by DIASO.
            DiasTrabajo = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            DiasTrabajo = DiasTrabajo - (CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DIASO").Total)

            ' A worker hired inside the period counts calendar days from hire to period end,
            ' inclusive. Example: hired on the 10th with the period ending on the 15th gives
            ' DateDiff 5 + 1 = 6 days.
            If TRABAJADORc.FechaIngreso >= PERIODO.FechaInicial And TRABAJADORc.FechaIngreso <= PERIODO.FechaFinal Then
                DiasTrabajo = DateDiff(DateInterval.Day, TRABAJADORc.FechaIngreso, PERIODO.FechaFinal) + 1
            End If

            DiasAcumulados = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
            DiasAcumulados = DiasAcumulados - (ANUALES.Item("DAUS").AcumuladoMensual - ANUALES.Item("DIASO").AcumuladoMensual)

            Dim DiasMes As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            Dim Percepcion As Double
            Dim MontoUMA As Double
            Dim Factor As Double
            Dim Exento As Double
            Dim MontoVales As Double
            Dim MontoUMASP As Double, MontoExentoSP As Double

            ' The cap rate and the exempt rate use different switches: AplicaUma is compared with
            ' the text "SI", while Exento_UMA is passed straight to IIf as the condition.
            MontoUMA = IIf(CONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            MontoUMASP = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Example: a rate of 100 and DPEND = 2 give a voucher cap of 100 × 17 = 1700.
            MontoVales = MontoUMA * (15 + CONCEPTOS.Item("DPEND").Total)

            ' The exempt allowance is 30 days at the rate, minus the exempt amount already
            ' accumulated under EX49, and is never below zero. Example: 100 × 30 = 3000, and with
            ' 2500 accumulated it leaves 500.
            Exento = MontoUMASP * 30
            Exento = Exento - ANUALES.Item("EX49").AcumuladoMensual
            Exento = IIf(Exento <= 0, 0, Exento)

            Percepcion = 0
            ' A captured voucher uses only Cap1; Cap2 and Cap3 are ignored, and MontoVales does
            ' not cap a captured amount.
            If CONCEPTOS.Item("45").Capturado Then
                If CONCEPTOS.Item("45").Cap1 <> 0 Then
                    Percepcion = CONCEPTOS.Item("45").Cap1
                Else
                    Percepcion = 0
                End If

                If Percepcion > Exento Then
                    MontoExentoSP = Exento
                Else
                    MontoExentoSP = Percepcion
                End If
            Else


                ' Only workers whose CategoriaFactor is "S" get a computed voucher; for any other
                ' worker Percepcion stays 0 and nothing is written.
                If TRABAJADORc.CategoriaFactor.Trim = "S" Then

                    Factor = gPARAMS02.ValesDespensaSp

                    Percepcion = TRABAJADORc.SueldoDiario * DiasTrabajo * Factor
                End If

                ' Example: a daily wage of 400 × 15 days × a factor of 0.1 gives 600, which stays
                ' below a 1700 cap.
                If Percepcion > MontoVales Then Percepcion = MontoVales


                ' The exempt part is the lesser of the perception and the remaining exempt
                ' allowance.
                If Percepcion > Exento Then
                    MontoExentoSP = Exento
                Else
                    MontoExentoSP = Percepcion
                End If
            End If

            ' With a zero perception, 45, 49, EX49 and PSGR keep their earlier values.
            If Percepcion > 0 Then
                CONCEPTOS.Item("45").Total = Percepcion
                CONCEPTOS.Item("45").Exento = MontoExentoSP

                CONCEPTOS.Item("49").Total = MontoExentoSP              '' VALE EXENTO
                CONCEPTOS.Item("EX49").Total = MontoExentoSP

                ' Only the taxable part goes to PSGR, and the += means each calculation must call
                ' this once.
                CONCEPTOS.Item("PSGR").Total += (CONCEPTOS.Item("45").Total - CONCEPTOS.Item("45").Exento)  ''' TOTAL SUELDO ANUAL PSGR
            End If


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the voucher complement 45A as 10% of wages for the days worked, limited to the
    ''' daily rate times those days, and makes it fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim CONCEPTOS = mCONCEPTOS
            Dim TRABAJADO = mTRABAJADOR
            Dim ANUALES = mANUALES
            Dim PERIODO = mPERIODO

            ' Total is reset first, so an exception later in the method leaves 45A at 0.
            CONCEPTOS.Item("45A").Total = 0

            TRABAJADO.LoadKardexBasico()
            Dim DiasMes As Double = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' Same day count as in p_45_ValesDespensa: worked-type days minus the absences in DAUS
            ' not offset by DIASO.
            Dim DiasTrabajo = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            DiasTrabajo = DiasTrabajo - (CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DIASO").Total)

            Dim DiasTrabajoAnual = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
            DiasTrabajoAnual = DiasTrabajoAnual - (ANUALES.Item("DAUS").AcumuladoMensual + ANUALES.Item("DIASO").AcumuladoMensual)

            ' The limit is the UMA or the minimum wage, chosen by AplicaUma, multiplied by the
            ' days worked.
            Dim MontoUMA As Double = CDbl(IIf(CONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasTrabajo

            ' When captured, Cap1 is used even if it is zero.
            If CONCEPTOS.Item("45A").Capturado Then
                CONCEPTOS.Item("45A").Total = CONCEPTOS.Item("45A").Cap1
            Else
                CONCEPTOS.Item("45A").Total = TRABAJADO.SueldoDiario * DiasTrabajo * 0.1
            End If

            ' The limit applies to captured amounts too. Example: a wage of 500 × 15 days × 0.1 =
            ' 750, and with a rate of 40 the limit is 600, so the total becomes 600.
            If CONCEPTOS.Item("45A").Total > MontoUMA Then CONCEPTOS.Item("45A").Total = MontoUMA

            CONCEPTOS.Item("45A").Exento = 0
            CONCEPTOS.Item("45A").Gravado = CONCEPTOS.Item("45A").Total - CONCEPTOS.Item("45A").Exento


        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the disability subsidy 46 from whichever capture is set, and splits it as exempt or
    ''' taxable according to gPARAMS02.Subsidio_Incap.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim TRABAJADO = mTRABAJADOR
                ' When the parameter is zero, nothing is computed. Values other than 1 or 2 set
                ' Total but leave Exento and Gravado untouched.
                If gPARAMS02.Subsidio_Incap <> 0 Then ''' Aplica Cobro de Subsidios
                    If .Item("46").Cap1 <> 0 Then
                        ' Example: a daily wage of 300 with Cap1 = 3 gives 300 × 0.4 × 3 = 360.
                        .Item("46").Total = TRABAJADO.SueldoDiario * 0.4 * .Item("46").Cap1  '' 40% Valor Diario * Cantidad Subsidio
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = TRABAJADO.SueldoDiario * .Item("46").Cap2  '' 100% Valos Diario * Cantidad Subsidio
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3  '' Monto Capturado por el Usuario
                    End If

                    ' A setting of 1 makes the whole amount taxable; a setting of 2 makes it all
                    ' exempt.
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
    ''' Sets concept 50 from the first nonzero capture, adds it to PGR1 and makes it fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                ' Cap1 takes priority over Cap2, and Cap2 over Cap3; with all three at zero, Total
                ' keeps its earlier value, and that value is still added to PGR1.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1  '' Monto Capturado por el Usuario
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2  '' 40% del Salario Minimo Capturado por el Usuario
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3  '' Gracia Capturado por el Usuario
                End If
                ' Each call adds again, so this must run once per calculation, before the tax
                ' methods read PGR1.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 56B from the first nonzero capture, in the same order and with the same PGR1
    ''' accumulation as p_50_AJUSTE_SUELDOS_NETOS_.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1  '' Monto Capturado por el Usuario
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2  '' cantidad * Unidad de Medida (Depende del Trabajador)
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3  '' Monto Repartido Proporcional y Diario Laborados
                End If
                ' Each call adds again, so running this twice counts 56B twice in PGR1.
                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Deducciones "

    ''' <summary>
    ''' Sets 890Z from Cap1 only when it is captured; otherwise the total is left as it was.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
            End With


        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 590Z from Cap1 only when it is captured; otherwise the total is left as it was.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
            End With


        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes withholding 51B on concepts 08A, 31 and 31A whose Reglamento is 86. Each amount is
    ''' converted to a monthly equivalent, and the extra table tax that this equivalent causes on
    ''' top of the monthly salary gives an effective rate, which is then applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTablaImp As New CLS_IMPUESTOS
        Dim ISPTPYC As New CLS_IMPUESTOS
        Dim oTablaImpAnterior As New CLS_IMPUESTOS
        Try


            Dim CONCEPTOS = mCONCEPTOS

            Dim DiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim SueldoDiario = mTRABAJADOR.SueldoDiario
            ' The monthly salary is always 30 daily wages, whatever the real length of the month.
            Dim SueldoMensual As Double = SueldoDiario * 30

            Dim PartePTU As Double = 0, ReglamentoPTU As Double = 0

            Dim BaseMensual As Double

            Dim TotalISR As Double
            Dim P30 As Double
            Dim PYC As Double
            Dim ISRA, ISRB As Double

            ' Baseline tax on the salary alone; each concept's extra tax is measured against this
            ' figure.
            oTablaImp.CalculoReglamento113SinSubsEmp_(SueldoMensual)


            '' ISR PTU

            ''PTU
            If CONCEPTOS.Item("51B").Capturado Then
                ' A captured 51B skips the whole calculation.
                CONCEPTOS.Item("51B").Total = CONCEPTOS.Item("51B").Cap1
            Else
                ' Only 08A sets ReglamentoPTU directly; 31 and 31A add into PartePTU.
                If CONCEPTOS.Item("08A").Reglamento = 86 Then
                    P30 = CONCEPTOS.Item("08A").Total
                    ' PYC spreads the amount over the year and takes 30.4 days of it. Example: P30
                    ' = 3650 gives 3650 / 365 × 30.4 = 304.
                    PYC = (P30 / 365) * 30.4
                    BaseMensual = SueldoMensual + PYC
                    ISPTPYC.CalculoReglamento113SinSubsEmp_(BaseMensual)

                    ' ISPT is read right after each calculation on ISPTPYC, so each difference
                    ' uses that concept's own base. Example: tax of 1000 on salary alone and 1060
                    ' on salary plus 304 gives a rate of 60 / 304 ≈ 0.197, and 3650 × 0.197 ≈ 720.
                    TotalISR = ISPTPYC.ISPT - oTablaImp.ISPT
                    ' A zero amount would divide by zero, so it contributes nothing instead.
                    If PYC <> 0 Then
                        ISRB = TotalISR / PYC
                        ReglamentoPTU = (P30 * ISRB)
                    Else
                        ReglamentoPTU = 0
                    End If
                Else
                    ReglamentoPTU = 0
                End If


                If CONCEPTOS.Item("31").Reglamento = 86 Then

                    ' Only the non-exempt part of 31 (its total minus EX31) is taxed this way.
                    P30 = CONCEPTOS.Item("31").Total - CONCEPTOS.Item("EX31").Total
                    PYC = (P30 / 365) * 30.4
                    BaseMensual = SueldoMensual + PYC
                    ISPTPYC.CalculoReglamento113SinSubsEmp_(BaseMensual)

                    TotalISR = ISPTPYC.ISPT - oTablaImp.ISPT
                    If PYC <> 0 Then
                        ISRB = TotalISR / PYC
                        PartePTU += (P30 * ISRB)
                    Else
                        PartePTU += 0
                    End If
                Else
                    PartePTU += 0
                End If

                ' 31A is taxed on its full total, with no exempt part subtracted.
                If CONCEPTOS.Item("31A").Reglamento = 86 Then

                    P30 = CONCEPTOS.Item("31A").Total
                    PYC = (P30 / 365) * 30.4
                    BaseMensual = SueldoMensual + PYC
                    ISPTPYC.CalculoReglamento113SinSubsEmp_(BaseMensual)

                    TotalISR = ISPTPYC.ISPT - oTablaImp.ISPT
                    If PYC <> 0 Then
                        ISRB = TotalISR / PYC
                        PartePTU += (P30 * ISRB)
                    Else
                        PartePTU += 0
                    End If
                Else
                    PartePTU += 0
                End If

                CONCEPTOS.Item("51B").Total = PartePTU + ReglamentoPTU

                ' A negative result, for example when the table yields a lower tax on the higher
                ' base, is floored at 0.
                If CONCEPTOS.Item("51B").Total < 0 Then CONCEPTOS.Item("51B").Total = 0

            End If
            '' ISR por el 86 el 31,31A Y el 8

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Leaves the whole calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla, passing the same
    ''' worker, period and concepts.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes gross tax IMP1 and credit CRED from the monthly tables using income in PGR1 and
    ''' PSGR, prorated by days or settled against accumulated amounts at month end. It then splits
    ''' the net into 51 (to withhold) or 51A (negative, to pay), and applies refunds and captured
    ''' overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADORc = mTRABAJADOR
        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim ANUALES = mANUALES

            Dim S30 As Double
            Dim DiasTrabajo As Double
            Dim DiasAcumulados As Double

            ' DiasProyecta is the day count used to scale amounts to a monthly base and back.
            Dim DiasAProyectar = gPARAMS02.DiasProyecta


            ' Unlike the voucher methods, this count includes DIASC and subtracts DAUS without the
            ' DIASO offset.
            DiasTrabajo = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total
            DiasTrabajo = DiasTrabajo - CONCEPTOS.Item("DAUS").Total

            DiasAcumulados = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("DIASC").AcumuladoMensual
            DiasAcumulados = DiasAcumulados - ANUALES.Item("DAUS").AcumuladoMensual

            ' With no taxable income in the period, IMP1, SUBS and CRED are all zeroed.
            If CONCEPTOS.Item("PGR1").Total + CONCEPTOS.Item("PSGR").Total > 0 Then
                ''Importe 30 dias
                If PERIODO.IsMesFin Then
                    ' At month end the base is the actual monthly income: accumulated plus current
                    ' amounts of PGR1 and PSGR.
                    S30 = IIf(DiasTrabajo > 0, ANUALES.Item("PGR1").AcumuladoMensual + CONCEPTOS.Item("PGR1").Total + ANUALES.Item("PSGR").AcumuladoMensual + CONCEPTOS.Item("PSGR").Total, 0)
                Else
                    ' Otherwise income per day is projected to a monthly base. Example: 10000 over
                    ' 15 accumulated plus 15 current days, with DiasProyecta = 30, gives 10000 /
                    ' 30 × 30 = 10000. When DiasTrabajo is 0 or less, the base is 0.
                    S30 = IIf(DiasTrabajo > 0, ((ANUALES.Item("PGR1").AcumuladoMensual + CONCEPTOS.Item("PGR1").Total + ANUALES.Item("PSGR").AcumuladoMensual + CONCEPTOS.Item("PSGR").Total) / (DiasAcumulados + DiasTrabajo)) * DiasAProyectar, 0)
                End If


                ''Sueldo Mas Antiguedad 

                If CONCEPTOS.Item("PGR1").Cap1 <> 0 Then 'Sueldos Neto Ant.
                    ' A nonzero capture on PGR1 replaces the computed base entirely and also
                    ' overwrites the PGR1 total.
                    CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                    S30 = CONCEPTOS.Item("PGR1").Total
                ElseIf CONCEPTOS.Item("PGR1").Cap2 <> 0 Then ''Sueldos Exentos Ant.
                    CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap2
                    S30 = CONCEPTOS.Item("PGR1").Total
                ElseIf CONCEPTOS.Item("PGR1").Cap3 <> 0 Then ''No Cobrados Aguinaldo Prop
                    CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap3
                    S30 = CONCEPTOS.Item("PGR1").Total
                End If


                '' Obtener Tabla de Impuestos
                Dim oTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(S30)
                Dim oTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(S30)
                Dim oTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(S30)

                ''Impuesto Bruto
                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Porcentaje As Double
                Dim Excedente As Double
                Dim ImpuestoBruto As Double
                LimiteInferior = oTabla113.LimiteInferior
                CuotaFija = oTabla113.CuotaFija
                ' The table's Excedente field holds the marginal percentage, so it is divided by
                ' 100.
                Porcentaje = oTabla113.Excedente / 100
                Excedente = S30 - LimiteInferior
                ' Example: S30 = 10000, a lower limit of 8000, a rate of 20% and a fixed fee of
                ' 500 give 2000 × 0.2 + 500 = 900.
                ImpuestoBruto = Excedente * Porcentaje + CuotaFija

                If PERIODO.IsMesFin Then
                    ' At month end, tax already charged in earlier periods of the month is
                    ' subtracted, leaving the remainder for this period.
                    ImpuestoBruto = ImpuestoBruto - ANUALES.Item("IMP1").AcumuladoMensual

                Else

                    ' Otherwise the monthly tax is prorated to this period's days. Example: 900 /
                    ' 30 × 15 = 450.
                    ImpuestoBruto = ImpuestoBruto / DiasAProyectar * DiasTrabajo
                End If

                CONCEPTOS.Item("IMP1").Total = ImpuestoBruto

                ' The capture is applied after proration, so a captured IMP1 is used as entered.
                If CONCEPTOS.Item("IMP1").Capturado Then
                    CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                End If
                CONCEPTOS.Item("SUBS").Total = 0

                ''CREDITO AL IMPUESTO
                Dim Nominal As Double
                ' The credit is the fixed fee of table 115 for the same base.
                Nominal = oTabla115.CuotaFija
                If PERIODO.IsMesFin Then
                    Nominal = Nominal - ANUALES.Item("CRED").AcumuladoMensual ''CREDITO AL SALARIO TOTAL NOMINAL

                    ' At month end the credit, after subtracting what was already accumulated, is
                    ' prorated by the period's own day count rather than by DiasProyecta.
                    Nominal = Nominal / PERIODO.Dias * DiasTrabajo

                Else
                    Nominal = Nominal / DiasAProyectar * DiasTrabajo

                End If

                CONCEPTOS.Item("CRED").Total = Nominal

                If CONCEPTOS.Item("CRED").Capturado Then
                    CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                End If

            Else
                CONCEPTOS.Item("IMP1").Total = 0
                CONCEPTOS.Item("SUBS").Total = 0
                CONCEPTOS.Item("CRED").Total = 0
            End If

            Dim TotalISR As Double
            ' A positive net goes to 51 and a negative net to 51A as a negative value; a net of
            ' exactly zero leaves both as they were.
            TotalISR = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total
            If TotalISR > 0 Then
                CONCEPTOS.Item("51").Total = TotalISR
                CONCEPTOS.Item("51A").Total = 0
            ElseIf TotalISR < 0 Then
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("51A").Total = TotalISR
            End If

            ' The month-end adjustment applies only when PERC, the total perceptions, is positive.
            If PERIODO.IsMesFin And CONCEPTOS.Item("PERC").Total > 0 Then

                Dim DiasTrabajoMes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim DiasTrabajoAnual As Double = 0

                DiasTrabajoAnual += CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DVAC").Total
                ' DINCAP is subtracted as an absolute value, so a negative figure there also
                ' reduces the days.
                DiasTrabajoAnual -= (CONCEPTOS.Item("DAUS").Total + IIf(CONCEPTOS.Item("DINCAP").Total < 0, CONCEPTOS.Item("DINCAP").Total * -1.0, CONCEPTOS.Item("DINCAP").Total))
                DiasTrabajoAnual += ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual
                DiasTrabajoAnual -= (ANUALES.Item("DAUS").AcumuladoMensual + IIf(ANUALES.Item("DINCAP").AcumuladoMensual < 0, ANUALES.Item("DINCAP").AcumuladoMensual * -1.0, ANUALES.Item("DINCAP").AcumuladoMensual))


                ' A negative IMP1 at month end with Aplica_Dev_ISR set returns the excess tax
                ' through 800 as a positive amount.
                If TRABAJADORc.Aplica_Dev_ISR And CONCEPTOS.Item("IMP1").Total < 0 Then '' Se cobra 100% el ISR y si el trab gano subsidio.

                    CONCEPTOS.Item("800").Total = CONCEPTOS.Item("IMP1").Total * -1
                    CONCEPTOS.Item("51").Total = 0

                    ' 51A becomes the negative of the credit prorated by the combined days.
                    ' Example: a CRED of 300 with 31 days in the month and 62 combined days gives
                    ' −600.
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("CRED").Total / DiasTrabajoMes * DiasTrabajoAnual * -1

                    If CONCEPTOS.Item("PERC").Total <= 0 Then
                        CONCEPTOS.Item("IMP1").Total = 0
                        CONCEPTOS.Item("CRED").Total = 0
                        CONCEPTOS.Item("800").Total = 0
                    End If

                ElseIf Not TRABAJADORc.Aplica_Dev_ISR And CONCEPTOS.Item("IMP1").Total < 0 Then
                    ' Without Aplica_Dev_ISR, a negative IMP1 clears the tax, the credit and both
                    ' outputs.
                    CONCEPTOS.Item("IMP1").Total = 0
                    CONCEPTOS.Item("CRED").Total = 0
                    CONCEPTOS.Item("51").Total = 0
                    CONCEPTOS.Item("51A").Total = 0

                End If

            End If

            ' Captured values win over everything above. 51A is checked last, so if both are
            ' captured, 51A is used and 51 is zero.
            If CONCEPTOS.Item("51").Capturado Then
                CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                CONCEPTOS.Item("51A").Total = 0
            End If

            If CONCEPTOS.Item("51A").Capturado Then
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Projects this period's tax by assuming the remaining sequences of the month repeat the
    ''' current PGR1. It computes the monthly tax and credit on that projection, subtracts the
    ''' accumulated amounts and divides what is left evenly across the remaining sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADORc = mTRABAJADOR
        Try

            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim ANUALES = mANUALES


            Dim SecuenciasRestantes As Integer
            SecuenciasRestantes = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1

            Dim S30 As Double

            ' A captured PGR1 uses Cap1 as the entire monthly base, with no projection.
            If CONCEPTOS.Item("PGR1").Capturado Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                S30 = CONCEPTOS.Item("PGR1").Total
            Else
                ' Example: PGR1 = 2500, 2 remaining sequences and 5000 accumulated give S30 = 2500
                ' × 2 + 5000 = 10000.
                S30 = CONCEPTOS.Item("PGR1").Total * SecuenciasRestantes + ANUALES.Item("PGR1").AcumuladoMensual
            End If

            ' Only PGR1 is checked here; PSGR plays no part in this projection.
            If CONCEPTOS.Item("PGR1").Total > 0 Then

                '' Obtener Tabla de Impuestos
                Dim oTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(S30)
                Dim oTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(S30)
                Dim oTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(S30)

                If CONCEPTOS.Item("IMP1").Capturado Then
                    CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                Else
                    ''Impuesto Bruto
                    Dim LimiteInferior As Double
                    Dim CuotaFija As Double
                    Dim Porcentaje As Double
                    Dim Excedente As Double
                    Dim ImpuestoBruto As Double
                    LimiteInferior = oTabla113.LimiteInferior
                    CuotaFija = oTabla113.CuotaFija
                    Porcentaje = oTabla113.Excedente / 100
                    Excedente = S30 - LimiteInferior
                    ImpuestoBruto = Excedente * Porcentaje + CuotaFija

                    ' The tax already accumulated for the month is subtracted, leaving the amount
                    ' still owed.
                    CONCEPTOS.Item("IMP1").Total = ImpuestoBruto - ANUALES.Item("IMP1").AcumuladoMensual
                End If

                If CONCEPTOS.Item("CRED").Capturado Then
                    CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                Else
                    Dim Nominal As Double
                    Nominal = oTabla115.CuotaFija ''CREDITO AL SALARIO TOTAL NOMINAL
                    ' The credit is also reduced by the credit already accumulated.
                    CONCEPTOS.Item("CRED").Total = Nominal - ANUALES.Item("CRED").AcumuladoMensual
                End If

                ' Both values, including captured ones, are divided by the remaining sequences.
                ' Example: 900 − 450 = 450 over 2 sequences gives 225 this period.
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Total / SecuenciasRestantes
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Total / SecuenciasRestantes

            Else
                CONCEPTOS.Item("IMP1").Total = 0
                CONCEPTOS.Item("CRED").Total = 0
                CONCEPTOS.Item("SUBS").Total = 0
            End If

            Dim TotalISR As Double
            ' A zero net leaves 51 and 51A unchanged.
            TotalISR = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total
            If TotalISR > 0 Then
                CONCEPTOS.Item("51").Total = TotalISR
                CONCEPTOS.Item("51A").Total = 0
            ElseIf TotalISR < 0 Then
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("51A").Total = TotalISR
            End If

            ' Uses the first nonzero of Cap1, Cap2, Cap3; if all three are zero, the computed 51
            ' stays. The other output is zeroed either way.
            If CONCEPTOS.Item("51").Capturado Then
                If CONCEPTOS.Item("51").Cap1 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
                ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
                End If
                CONCEPTOS.Item("51A").Total = 0
            End If

            ' Checked after 51, so a captured 51A wins when both are captured.
            If CONCEPTOS.Item("51A").Capturado Then '' Subsidio
                If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
                ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
                End If
                CONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADORc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Leaves the whole calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing
    ''' Operacion through unchanged.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

#End Region


End Class
