' Computes the payroll deductions in the 51 family of concept codes for one worker by reading and
' writing Total, Cap1 to Cap3, Capturado, Exento, Gravado and Saldo on a shared concept collection
' keyed by code. The projection methods take a bracket row (LimiteInferior, CuotaFija, Excedente
' as a percentage) from CLS_TABLAS_IMPUESTOS, or an ISPT amount from CLS_IMPUESTOS. They then
' split the net tax between 51, which holds a positive amount, and 51A, which holds a zero or
' negative remainder. A captured amount usually overrides the computed one, tried in Cap1, Cap2,
' Cap3 order. Several methods read totals that others write, such as 51F from 51J and 51 from IMP1
' and CRED, so the caller's call order matters. Each method traps every exception and shows it in
' a message box, and any writes already made stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the tax over the sequences left in the month. The method estimates the month's
    ''' taxable income, taxes it by the bracket row, subtracts what was already accumulated, and
    ''' spreads the remainder evenly over the remaining sequences. Example: with SecuenciasMes 4 and
    ''' SecuenciaActual 2 there are 3 sequences left. A PGR1 Total of 1000 plus 2000 accumulated
    ''' gives PGR3 = 5000, and IMP1 becomes (tax on 5000 minus the accumulated IMP1) / 3. No return
    ''' value is set, and the results live only in the concept collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            )
        ' Declared outside the Try so the catch block can put the worker key in its message.
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim Impuesto As Double

            Dim CreditoAnual As Double

            Dim PGR3 As Double

            Dim TablaImpuesto_114 As CLS_TABLAS_IMPUESTOS
            Dim TablaImpuesto_115 As CLS_TABLAS_IMPUESTOS

            ' Counts this sequence and every later one in the month, e.g. sequence 4 of 4 gives 1.
            Dim TrepetirAcumulados As Integer = Periodo.SecuenciasMes - Periodo.SecuenciaActual + 1

            ' A current sequence beyond SecuenciasMes would give zero or a negative count, and
            ' that count later divides IMP1 and CRED. Clamping it to 1 keeps that division finite
            ' and the sign unchanged.
            If TrepetirAcumulados <= 0 Then
                TrepetirAcumulados = 1
            End If

            ' A captured PGR1 is taken as the whole monthly base as it stands, without multiplying
            ' by the remaining sequences or adding the accumulated amount.
            If Conceptos("PGR1").Capturado Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                PGR3 = Conceptos("PGR1").Total
            Else
                ' Estimated monthly base: this sequence's income repeated for each remaining
                ' sequence, plus what earlier sequences accumulated.
                PGR3 = Conceptos("PGR1").Total * TrepetirAcumulados + mANUALES2("PGR1").AcumuladoMensual
            End If
            ' The test is on the period Total, not on PGR3. A zero income in this sequence
            ' therefore clears IMP1, CRED and SUBS even when earlier sequences accumulated income.
            If Conceptos("PGR1").Total > 0 Then
                '----- TABLA I.S.R.
                TablaImpuesto_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR3)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR3)
                TablaImpuesto_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR3)

                '---------------------------------------------------------------
                'IMP1 = ((PGR3 - LIM.INF.) * % EXCED.) + CUOTA FIJA
                If Conceptos("IMP1").Capturado Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                Else
                    LimiteInferior = TablaImpuesto_114.LimiteInferior
                    CuotaFija = TablaImpuesto_114.CuotaFija

                    ' Excedente is stored as a percentage, so 30 becomes 0.30 here.
                    Excedente = TablaImpuesto_114.Excedente / 100
                    ' Bracket formula, e.g. PGR3 5000, limit 4000, rate 0.10 and fee 300 give
                    ' (1000 × 0.10) + 300 = 400.
                    Impuesto = ((PGR3 - LimiteInferior) * Excedente) + CuotaFija
                    ' Subtracting the IMP1 already accumulated this month leaves only the tax
                    ' still due for the rest of the month.
                    Conceptos("IMP1").Total = Impuesto - mANUALES2("IMP1").AcumuladoMensual
                End If

                'CRED = CUOTA FIJA
                If Conceptos("CRED").Capturado Then
                    Conceptos("CRED").Total = Conceptos("CRED").Cap1
                Else
                    ' The credit uses only the fixed fee of the row; no excess rate is applied.
                    CreditoAnual = TablaImpuesto_115.CuotaFija
                    Conceptos("CRED").Total = CreditoAnual - mANUALES2("CRED").AcumuladoMensual
                End If

                ' Runs after both the captured and the computed paths, so a captured IMP1 or CRED
                ' is divided by the remaining sequence count too, e.g. 300 over 3 sequences gives
                ' 100.
                Conceptos("IMP1").Total = Conceptos("IMP1").Total / TrepetirAcumulados
                Conceptos("CRED").Total = Conceptos("CRED").Total / TrepetirAcumulados

            Else
                ' SUBS is zeroed only in this branch; the positive branch leaves any existing SUBS
                ' Total unchanged.
                Conceptos("IMP1").Total = 0
                Conceptos("CRED").Total = 0
                Conceptos("SUBS").Total = 0

            End If


            Dim Diferencia2 As Double = 0
            ' A difference of exactly zero lands in the second branch, so both 51 and 51A
            ' are set to zero.
            Diferencia2 = Conceptos("IMP1").Total - (Conceptos("CRED").Total)
            ' 51 carries tax owed, and 51A carries the credit's excess as a negative number, e.g.
            ' IMP1 120 and CRED 150 give 51A = -30.
            If Diferencia2 > 0 Then
                Conceptos("51").Total = Diferencia2

                Conceptos("51A").Total = 0
            Else
                Conceptos("51").Total = 0

                Conceptos("51A").Total = Diferencia2
            End If

            ' A captured 51 replaces the net with its first nonzero capture and clears 51A. If all
            ' three captures are zero, the computed 51 stays, but 51A is still cleared.
            If Conceptos("51").Capturado Then
                If Conceptos("51").Cap1 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                ElseIf Conceptos("51").Cap2 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap2
                ElseIf Conceptos("51").Cap3 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap3
                End If
                Conceptos("51A").Total = 0
            End If
            ' Checked after 51, so when both are captured 51A wins and 51 ends at zero.
            If Conceptos("51A").Capturado Then
                If Conceptos("51A").Cap1 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap1
                ElseIf Conceptos("51A").Cap2 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap2
                ElseIf Conceptos("51A").Cap3 <> 0 Then
                    Conceptos("51A").Total = Conceptos("51A").Cap3
                End If
                Conceptos("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + Trabajador.Clave.Trim + "): " + ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Delegates the whole calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto with the same
    ''' collections and the Operacion string. Only the error report belongs to this method, and its
    ''' message carries no worker key.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal Operacion As String _
                            )
        Try

            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorated variant: the period's income is scaled up to a monthly figure over the paid days,
    ''' taxed by bracket, and then tax, subsidy and credit are scaled back down to those days.
    ''' Example: PGR1 1500 over 15 days projects to 1500 / 15 × 30.4166 = 3041.66, and a monthly tax
    ''' of 300 becomes 300 / 30.4166 × 15 ≈ 147.95. The net is split between 51 and 51A, as in
    ''' d_51_ISPT_Proyecta.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_( _
                           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                        )
        Dim Trabajador As CLS_TRABAJADORc
        Try
            Trabajador = mTRABAJADOR

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim LimiteInferior As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim Impuesto As Double

            Dim LimiteInferiorSubsidio As Double
            Dim CuotaFijaSubsidio As Double
            Dim ExcedenteSubsidio As Double

            Dim SUBSIDIOAnual As Double
            Dim CreditoAnual As Double

            Dim TablaImpuesto_113 As CLS_TABLAS_IMPUESTOS
            Dim TablaImpuesto_114 As CLS_TABLAS_IMPUESTOS
            Dim TablaImpuesto_115 As CLS_TABLAS_IMPUESTOS

            Dim dDiasPeriodo As Double = gPARAMS02.DiasProyecta
            dDiasPeriodo = 30.4166
            ' Days to prorate over: paid days plus pending days.
            Dim DiasCalculo As Double = Conceptos("DNOM").Total + Conceptos("DPEND").Total
            Dim TotalPercepciones As Double

            'proyetar
            TotalPercepciones = Conceptos("PGR1").Total / DiasCalculo * dDiasPeriodo


            ' The first nonzero PGR1 capture replaces the period total and is projected again; the
            ' Capturado flag is not consulted here.
            If Conceptos("PGR1").Cap1 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap1
                TotalPercepciones = Conceptos("PGR1").Total / DiasCalculo * dDiasPeriodo
            ElseIf Conceptos("PGR1").Cap2 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap2
                TotalPercepciones = Conceptos("PGR1").Total / DiasCalculo * dDiasPeriodo
            ElseIf Conceptos("PGR1").Cap3 <> 0 Then
                Conceptos("PGR1").Total = Conceptos("PGR1").Cap3
                TotalPercepciones = Conceptos("PGR1").Total / DiasCalculo * dDiasPeriodo
            End If
            ' With no days to prorate over, there is nothing to project.
            If DiasCalculo = 0 Then
                TotalPercepciones = 0
            End If

            '----- TABLA I.S.R.
            TablaImpuesto_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalPercepciones)

            '----- TABLA S.E.
            TablaImpuesto_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalPercepciones)

            '----- TABLA C.E.
            TablaImpuesto_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalPercepciones)



            '---------------------------------------------------------------
            With TablaImpuesto_113
                'I.S.R.
                LimiteInferior = .LimiteInferior
                CuotaFija = .CuotaFija
                Excedente = .Excedente / 100
                ' The result is still a monthly amount; the next line prorates it to DiasCalculo,
                ' and with zero days it becomes 0.
                Impuesto = ((TotalPercepciones - LimiteInferior) * Excedente) + CuotaFija
            End With
            ' Divides by the projection days and multiplies by the paid days, turning the monthly
            ' tax into the period's share.
            Conceptos("IMP1").Total = Impuesto / dDiasPeriodo * DiasCalculo

            '-----------------------------------------------------
            If Conceptos("IMP1").Capturado Then
                If Conceptos("IMP1").Cap1 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap1
                ElseIf Conceptos("IMP1").Cap2 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap2
                ElseIf Conceptos("IMP1").Cap3 <> 0 Then
                    Conceptos("IMP1").Total = Conceptos("IMP1").Cap3
                End If
            End If
            '-----------------------------------------------------
            '-----------------------------------------------------
            'SUBSIDIO
            With TablaImpuesto_114
                LimiteInferiorSubsidio = .LimiteInferior
                CuotaFijaSubsidio = .CuotaFija
                ExcedenteSubsidio = .Excedente / 100
            End With
            ' The distance above the subsidy row's limit is multiplied by both the tax rate from
            ' the first table and the subsidy row's rate, the fixed subsidy fee is added, and the
            ' sum is scaled by gPARAMS02.FactorSubcidio.
            SUBSIDIOAnual = ((TotalPercepciones - LimiteInferiorSubsidio) * Excedente * ExcedenteSubsidio + CuotaFijaSubsidio) * gPARAMS02.FactorSubcidio
            Conceptos("SUBS").Total = SUBSIDIOAnual / dDiasPeriodo * DiasCalculo

            ' SUBN is the unscaled subsidy amount minus SUBSIDIOAnual, prorated the same way, so a
            ' factor of 1 leaves it at 0.
            Conceptos("SUBN").Total = (((TotalPercepciones - LimiteInferiorSubsidio) * Excedente * ExcedenteSubsidio + CuotaFijaSubsidio) - SUBSIDIOAnual) / dDiasPeriodo * DiasCalculo
            '-----------------------------------------------------

            '-----------------------------------------------------
            '-----------------------------------------------------
            'CREDITO
            CreditoAnual = TablaImpuesto_115.CuotaFija

            ' The credit is the fixed fee of the third table's row, prorated to the paid days like
            ' IMP1 and SUBS.
            Conceptos("CRED").Total = CreditoAnual / dDiasPeriodo * DiasCalculo
            '-----------------------------------------------------

            If Conceptos("CRED").Cap1 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap1
            ElseIf Conceptos("CRED").Cap2 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap2
            ElseIf Conceptos("CRED").Cap3 <> 0 Then
                Conceptos("CRED").Total = Conceptos("CRED").Cap3
            End If

            '-----------------------------------------------------

            Dim Diferencia As Double = 0
            'nominal
            Diferencia = Conceptos("IMP1").Total - (Conceptos("SUBS").Total + Conceptos("CRED").Total)
            ' The net is IMP1 minus subsidy and credit. A positive net goes to 51, and otherwise
            ' 51A keeps the remainder, zero included.
            If Diferencia > 0 Then
                Conceptos("51").Total = Diferencia
                Conceptos("51A").Total = 0
            Else
                Conceptos("51").Total = 0
                Conceptos("51A").Total = Diferencia
            End If

            '-----------------------------------------------------
            If Conceptos("51").Capturado Then
                If Conceptos("51").Cap1 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap1
                ElseIf Conceptos("51").Cap2 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap2
                ElseIf Conceptos("51").Cap3 <> 0 Then
                    Conceptos("51").Total = Conceptos("51").Cap3
                End If
            End If
            ' The 51A captures apply without checking Capturado, and a captured 51 does not clear
            ' 51A in this method.
            If Conceptos("51A").Cap1 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap1
            ElseIf Conceptos("51A").Cap2 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap2
            ElseIf Conceptos("51A").Cap3 <> 0 Then
                Conceptos("51A").Total = Conceptos("51A").Cap3
            End If

            '-----------------------------------------------------


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" + Trabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B, the tax on the special amounts in concepts 30, 21 and 29 whose Reglamento is
    ''' 86. Each amount is spread to a monthly slice (amount / 365 × 30), and the tax on salary plus
    ''' slice is compared with the tax on salary alone. The resulting marginal rate is then applied
    ''' to the full amount. Example: 3650 gives a slice of 300; if the tax rises by 45, the rate is
    ''' 0.15 and the tax is 547.50.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_( _
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                    )
        ' obj holds the tax on the plain monthly salary, the baseline that every difference is
        ' measured against. obj2 serves concept 30, and obj3 is reused for 21 and then 29,
        ' recalculated each time before its ISPT is read.
        Dim obj As New CLS_IMPUESTOS()
        Dim obj2 As New CLS_IMPUESTOS()
        Dim obj3 As New CLS_IMPUESTOS()
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim SUELDOSGRAVADOANUAL As Double
            Dim Especiales As Double
            Dim diasL As Double
            Dim nilChe As Double
            Dim Especiales2 As Double
            Dim diasL2 As Double
            Dim nilChe2 As Double
            Dim gravIse As Double
            Dim prct As Double

            Dim SA29 As Double = 0
            Dim S As Double = 0
            Dim SA21 As Double = 0
            Dim DiasMes As Integer = 30

            ' Despite the name, this is 30 days of daily salary, the monthly base shared by all
            ' three comparisons.
            SUELDOSGRAVADOANUAL = mTRABAJADOR.SueldoDiario * DiasMes

            'propuesta para isr
            obj.CalculoReglamento113SinSubsEmp_(SUELDOSGRAVADOANUAL)

            If Conceptos("30").Reglamento = 86 Then


                ' A captured 51B skips only the concept 30 part; 21 and 29 are still worked out,
                ' although the final step uses the capture.
                If Conceptos("51B").Capturado Then
                    S = Conceptos("51B").Cap1
                Else

                    ' Only the part of concept 30 not covered by EX30 is taxed.
                    Especiales = Conceptos("30").Total - Conceptos("EX30").Total
                    diasL = Especiales / 365 * DiasMes
                    nilChe = SUELDOSGRAVADOANUAL + diasL

                    obj2.CalculoReglamento113SinSubsEmp_(nilChe)

                    gravIse = obj2.ISPT - obj.ISPT
                    ' A zero slice would make the rate NaN, so that portion is set to 0 instead.
                    If diasL <> 0 Then
                        prct = gravIse / diasL
                        S = Especiales * prct

                    Else
                        S = 0
                    End If
                    ' When either 890Z or 590Z is captured and either has a nonzero Cap1, the
                    ' concept 30 portion is dropped entirely.
                    If ((Conceptos("890Z").Capturado Or Conceptos("590Z").Capturado) And ((Conceptos("890Z").Cap1 <> 0 Or Conceptos("590Z").Cap1 <> 0))) Then
                        S = 0
                    End If
                End If
            Else
                S = 0
            End If

            If Conceptos("21").Reglamento = 86 Then
                ' Same marginal-rate method for concept 21, less its exempt EX21.
                Especiales2 = Conceptos("21").Total - Conceptos("EX21").Total
                diasL2 = Especiales2 / 365 * DiasMes
                nilChe2 = SUELDOSGRAVADOANUAL + diasL2

                obj3.CalculoReglamento113SinSubsEmp_(nilChe2)

                gravIse = obj3.ISPT - obj.ISPT
                If diasL2 <> 0 Then
                    prct = gravIse / diasL2
                    SA21 = Especiales2 * prct

                Else
                    SA21 = 0
                End If
            Else
                SA21 = 0

            End If


            If Conceptos("29").Reglamento = 86 Then
                ' Concept 29 is taken in full; no exempt amount is subtracted.
                Especiales2 = Conceptos("29").Total
                diasL2 = Especiales2 / 365 * DiasMes
                nilChe2 = SUELDOSGRAVADOANUAL + diasL2

                ' Recalculating obj3 replaces its concept 21 result, which SA21 already holds.
                obj3.CalculoReglamento113SinSubsEmp_(nilChe2)

                gravIse = obj3.ISPT - obj.ISPT
                If diasL2 <> 0 Then
                    prct = gravIse / diasL2
                    SA29 = Especiales2 * prct

                Else
                    SA29 = 0
                End If

            Else
                SA29 = 0

            End If

            ' A capture is used as it stands. Otherwise the three portions are summed and floored
            ' at 0, so a negative marginal difference cannot turn 51B into a refund.
            If Conceptos("51B").Capturado Then
                Conceptos("51B").Total = Conceptos("51B").Cap1
            Else
                Conceptos("51B").Total = S + SA21 + SA29
                If Conceptos("51B").Total < 0 Then
                    Conceptos("51B").Total = 0
                End If

            End If

            ' In a period that has IsEspecial set but not IsEspecial2, the regular tax concepts
            ' are zeroed, leaving 51B as the only tax.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                Conceptos("51A").Total = 0
                Conceptos("51").Total = 0
                Conceptos("IMP1").Total = 0
                Conceptos("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PELRELIA.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51C with the table's effective rate: the tax on a month of daily salary divided by
    ''' that month's salary, applied to PGR3. Example: a daily salary of 500 in a 30-day month gives
    ''' 15000; with ISPT 1500 the factor is 0.10, and a PGR3 of 8000 yields 800. mSALDOS is not
    ''' read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_( _
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    )
        Dim DiasMesCurso As Integer
        Dim mSueldoMensual As Double
        Dim _Factor As Double = 0
        Dim isptManual As Double
        Dim obj As New CLS_IMPUESTOS()
        Try

            ' Captures are used only when Capturado is set; then the first nonzero one wins, and
            ' all zeros force a Total of 0.
            With mCONCEPTOS("51C")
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
                    ' Uses the true length of the month containing FechaInicial, so the base is 28
                    ' to 31 days of salary.
                    DiasMesCurso = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    mSueldoMensual = mTRABAJADOR.SueldoDiario * DiasMesCurso

                    obj.CalculoReglamento113SinSubsEmp_(mSueldoMensual)
                    ' Effective monthly rate of the tax table, applied to PGR3. A zero daily
                    ' salary leaves the factor at 0.
                    If mSueldoMensual <> 0 Then
                        _Factor = obj.ISPT / mSueldoMensual
                    End If

                    isptManual = mCONCEPTOS("PGR3").Total * _Factor
                    ' A negative result, e.g. PGR3 -1000 with factor 0.10 giving -100, moves to
                    ' concept 800 as 100 and leaves 51C at 0.
                    If isptManual < 0 Then
                        mCONCEPTOS("800").Total = isptManual * -1
                        .Total = 0
                    Else
                        .Total = isptManual
                    End If


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Turns a captured 51D into a one-off entry. A negative Cap1 becomes a positive 890Z Total, a
    ''' positive one becomes the 590Z Total, and 0 writes nothing; e.g. Cap1 -250 sets 890Z to 250.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt( _
                              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            )
        Try
            With mCONCEPTOS("51D")
                If .Capturado Then
                    Select Case .Cap1
                        Case 0
                            'Nada
                        Case Is < 0
                            mCONCEPTOS("890Z").Total = .Cap1 * -1
                        Case Is > 0
                            mCONCEPTOS("590Z").Total = .Cap1
                    End Select
                    ' Clearing every 51D capture, its Total, its exempt amount and its flag means
                    ' later reads of 51D in this collection see no capture. A repeated call
                    ' therefore changes nothing.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero 51B capture into its Total. If all captures are zero, the Total
    ''' keeps what earlier methods wrote, and Capturado is not consulted.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_( _
                       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                     )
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
        Catch exc As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + exc.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C from a capture or from outstanding balances; a captured 51C uses Cap1 only and
    ''' gives 0 when Cap1 is 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_( _
                       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                     )
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' Without a capture, each 51C balance record charges its installment, capped at
                ' what remains. Saldo 500 with Descuento 200 adds 200 and leaves 300, while Saldo
                ' 150 with Descuento 200 adds 150 and leaves 0.
                If Not mSALDOS Is Nothing Then
                    For Each X01 As CLS_SALDOS In mSALDOS
                        If X01.ClaveConcepto = "51C" Then
                            Dim Saldo As Double
                            Saldo = X01.Saldo - X01.Descuento

                            ' Adds to the existing Total, so several 51C records accumulate, while
                            ' Saldo keeps only the last record's remainder.
                            mCONCEPTOS("51C").Total += IIf(Saldo > 0, X01.Descuento, X01.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(Saldo > 0, Saldo, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero-capture copy as d_51B_AJUSTE_ISPT_, but for 51E; only mCONCEPTOS is read.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(
              ByVal mTRABAJADOR As CLS_TRABAJADORc,
              ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
            )
        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51B takes Cap1 as its Total, so a zero Cap1 gives 0.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(
              ByVal mTRABAJADOR As CLS_TRABAJADORc,
              ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
            )
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                ' Reset whether or not a capture exists, so 51B reports no exempt or taxable part
                ' after this call.
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as d_51B_ISR_RLISR_ART_148142_, for 51C.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(
             ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
           )
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51D; if d_51D_AjusteAnualIspt ran first on this collection, Capturado is
    ''' already False and the Total is left unchanged.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(
             ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
           )
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern for 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(
             ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
           )
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51G is always 10 percent of the 01A Total, e.g. 10000 gives 1000; captures are ignored, and
    ''' Exento and Gravado are left untouched.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(
             ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
           )
        Try
            With mCONCEPTOS
                Dim X01 As Double
                X01 = .Item("01A").Total * 0.1
                .Item("51G").Total = X01
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-then-reset pattern for 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(
             ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
           )
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-then-reset pattern for 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
          )
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, 51J is 16 percent of the 01A Total with its sign flipped, e.g. 10000
    ''' gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
          )
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = (.Item("01A").Total * 0.16) * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, 51F is two thirds of the 51J Total with the sign flipped, so a computed
    ''' 51J of -1600 gives about 1066.67. It reads 51J as already written, so
    ''' d_51J_IVA_CAUSADO_HONORARIOS_ has to run first on the same collection.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
          )
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = (.Item("51J").Total / 3 * 2) * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function
End Class
