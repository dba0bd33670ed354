' Computes the deduction concepts 51 through 55A for one worker and one period. Each method reads
' and writes entries in a shared CLS_COLLECTION_CONCEPTOS keyed by concept code, such as "PGR1",
' "IMP1", "51" or "52", so the order of calls decides which totals each method sees. The recurring
' pattern is a manual override: the first nonzero of Cap1, Cap2 or Cap3 replaces the calculated
' Total, sometimes only when Capturado is set. Methods 53A, 53B and 55A add their totals into
' "PGR1", the base that d_51 projects, and d_55 reads the totals of 51, 51A and 52. Every method
' catches its own exceptions and shows a message box, so a failure can leave concepts partly
' updated.
Imports Core.Cfdi2009.Comprobante_CfdiRelacionados

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Projects taxable pay to a month and takes the tax from table 113, the subsidy from table 114
    ''' and the credit from table 115. It prorates each one back to days worked. The net (tax minus
    ''' subsidy minus credit) goes to "51" when positive, and to "51A" when zero or negative.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so that the Catch can put the worker's Clave in the error
        ' message.
        Dim TRAB As CLS_TRABAJADORc
        Try
            TRAB = mTRABAJADOR
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim limiteInf, CuotaFija, Excedente, ImpMarginal, ISPT As Double
            Dim ExcedenteSub, Subsidio As Double
            Dim DiasDelPeriodo As Double = gPARAMS02.DiasProyecta
            ' The parameter value is replaced at once, so every projection and proration in this
            ' method uses 30.4166 days.
            DiasDelPeriodo = 30.4166
            ' This sum is also the multiplier that turns each monthly amount back into a period
            ' amount.
            Dim DiasTrabajados As Double = CONC.Item("DNOM").Total + CONC.Item("DPEND").Total
            Dim BaseGravable As Double
            ' Projects pay for the days worked to a month. For example, PGR1 = 3,000 over 15
            ' days gives 200 × 30.4166 = 6,083.32. If DNOM plus DPEND is zero, the base is
            ' taken as zero.
            BaseGravable = CONC.Item("PGR1").Total / DiasTrabajados * DiasDelPeriodo
            ' A nonzero capture is checked in the order Cap1, then Cap2, then Cap3, and it
            ' overwrites PGR1's Total whether or not Capturado is set. Later readers of PGR1
            ' therefore see the captured amount, and the base is recomputed from it.
            If CONC.Item("PGR1").Cap1 <> 0 Then
                CONC.Item("PGR1").Total = CONC.Item("PGR1").Cap1
                BaseGravable = CONC.Item("PGR1").Total / DiasTrabajados * DiasDelPeriodo
            ElseIf CONC.Item("PGR1").Cap2 <> 0 Then
                CONC.Item("PGR1").Total = CONC.Item("PGR1").Cap2
                BaseGravable = CONC.Item("PGR1").Total / DiasTrabajados * DiasDelPeriodo
            ElseIf CONC.Item("PGR1").Cap3 <> 0 Then
                CONC.Item("PGR1").Total = CONC.Item("PGR1").Cap3
                BaseGravable = CONC.Item("PGR1").Total / DiasTrabajados * DiasDelPeriodo
            End If
            ' Double division by zero yields Infinity or NaN rather than throwing, which is why
            ' the base is reset here, after the projections, and before the table lookups.
            If DiasTrabajados = 0 Then BaseGravable = 0
            ' Each table is looked up by the monthly base. Only table 113's limit, fixed fee and
            ' rate feed the tax, table 114's feed the subsidy, and only table 115's fixed fee
            ' feeds the credit.
            Dim TABLA113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim TABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravable)
            Dim TABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)
            limiteInf = TABLA113.LimiteInferior
            CuotaFija = TABLA113.CuotaFija
            ' The table rate is a percentage. For example, with a base of 6,083.32, a lower limit
            ' of 5,000, a fixed fee of 300 and a rate of 10, the marginal tax is 108.33 and the
            ' monthly tax is 408.33. Over 15 days, IMP1 becomes 408.33 / 30.4166 × 15 ≈ 201.37.
            Excedente = TABLA113.Excedente / 100
            ImpMarginal = (BaseGravable - limiteInf) * Excedente
            ISPT = (ImpMarginal + CuotaFija)
            CONC.Item("IMP1").Total = ISPT / DiasDelPeriodo * DiasTrabajados

            ' IMP1 is overridden only when Capturado is set. The PGR1 and CRED blocks apply any
            ' nonzero capture without checking that flag.
            If CONC.Item("IMP1").Capturado Then
                If CONC.Item("IMP1").Cap1 <> 0 Then
                    CONC.Item("IMP1").Total = CONC.Item("IMP1").Cap1
                ElseIf CONC.Item("IMP1").Cap2 <> 0 Then
                    CONC.Item("IMP1").Total = CONC.Item("IMP1").Cap2
                ElseIf CONC.Item("IMP1").Cap3 <> 0 Then
                    CONC.Item("IMP1").Total = CONC.Item("IMP1").Cap3
                End If
            End If
            'CONCEPTO SUBSIDIO
            limiteInf = TABLA114.LimiteInferior
            CuotaFija = TABLA114.CuotaFija
            ExcedenteSub = TABLA114.Excedente / 100
            ' ImpMarginal and CuotaFija are reused here with table 114's limit and fixed fee, and
            ' the marginal part multiplies both table 113's rate and table 114's rate. SUBN below
            ' is therefore built from these subsidy figures, not from the tax.
            ImpMarginal = (BaseGravable - limiteInf) * Excedente * ExcedenteSub
            ' FactorSubcidio splits the subsidy amount. SUBS gets the scaled part and SUBN gets
            ' the remainder, and both are prorated to days worked in the same way as IMP1.
            Subsidio = (ImpMarginal + CuotaFija) * gPARAMS02.FactorSubcidio
            CONC.Item("SUBS").Total = Subsidio / DiasDelPeriodo * DiasTrabajados
            CONC.Item("SUBN").Total = ((ImpMarginal + CuotaFija) - Subsidio) / DiasDelPeriodo * DiasTrabajados

            Dim ISPT_1 As Double
            CuotaFija = TABLA115.CuotaFija
            ' Only table 115's fixed fee is used. For example, a fee of 365 over 15 days gives 365
            ' / 30.4166 × 15 ≈ 180.
            CONC.Item("CRED").Total = CuotaFija / DiasDelPeriodo * DiasTrabajados

            If CONC.Item("CRED").Cap1 <> 0 Then
                CONC.Item("CRED").Total = CONC.Item("CRED").Cap1
            ElseIf CONC.Item("CRED").Cap2 <> 0 Then
                CONC.Item("CRED").Total = CONC.Item("CRED").Cap2
            ElseIf CONC.Item("CRED").Cap3 <> 0 Then
                CONC.Item("CRED").Total = CONC.Item("CRED").Cap3
            End If
            ' Uses IMP1 and CRED after any override, with SUBS as computed. For example, IMP1
            ' 201.37, SUBS 50 and CRED 180 give −28.63, so 51 becomes 0 and 51A becomes −28.63.
            ISPT_1 = CONC.Item("IMP1").Total - (CONC.Item("SUBS").Total + CONC.Item("CRED").Total)
            If ISPT_1 > 0 Then
                CONC.Item("51").Total = ISPT_1
                CONC.Item("51A").Total = 0
            Else
                CONC.Item("51").Total = 0
                CONC.Item("51A").Total = ISPT_1
            End If

            ' 51 honours captures only when Capturado is set, while 51A below takes any nonzero
            ' Cap value.
            If CONC.Item("51").Capturado Then
                If CONC.Item("51").Cap1 <> 0 Then
                    CONC.Item("51").Total = CONC.Item("51").Cap1
                ElseIf CONC.Item("51").Cap2 <> 0 Then
                    CONC.Item("51").Total = CONC.Item("51").Cap2
                ElseIf CONC.Item("51").Cap3 <> 0 Then
                    CONC.Item("51").Total = CONC.Item("51").Cap3
                End If
            End If

            If CONC.Item("51A").Cap1 <> 0 Then
                CONC.Item("51A").Total = CONC.Item("51A").Cap1
            ElseIf CONC.Item("51A").Cap2 <> 0 Then
                CONC.Item("51A").Total = CONC.Item("51A").Cap2
            ElseIf CONC.Item("51A").Cap3 <> 0 Then
                CONC.Item("51A").Total = CONC.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & TRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes into "51B" the tax attributable to concepts 30 and 21 when their Reglamento is 86.
    ''' The prorated taxable amount is added to the monthly salary, and the extra tax over salary
    ''' alone divided by that prorated amount gives a rate. That rate is applied to the full taxable
    ''' amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Three calculators hold separate ISPT results: salary alone, salary plus the concept 30
        ' share, and salary plus the concept 21 share. The differences between them isolate the
        ' tax due to each concept.
        Dim ReglaEmb As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ReglaEmb_2M As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim ReglaEmb_1M As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS
            CONC = mCONCEPTOS
            Dim GRAVPERC, PGR_3Mes, ISPT_3Mes As Double
            Dim GRAVEX30, PGR_1Mes2, ISPT_1Mes2, DIASGRAV21 As Double
            Dim GRVCONPATR3mes, GRVCONPATR1Mes, FactorPropSueBrut, ISPTancer, ISPT_2M As Double
            Dim DiasPeri As Double = gPARAMS02.DiasProyecta


            ' The monthly salary reference is SueldoDiario × DiasProyecta, and every ISPT
            ' difference below is measured against ReglaEmb's tax on it.
            GRAVPERC = mTRABAJADOR.SueldoDiario * DiasPeri

            'PRIMERO CALCULAMOS EL ISPT DE 3 MESES MENOS EL PTU GRAVABLE
            ReglaEmb.CalculoReglamento113SinSubsEmp_(GRAVPERC)


            ' A captured 51B takes Cap1 alone and skips the whole calculation, including the
            ' zeroing of the regular tax concepts for special periods.
            If CONC.Item("51B").Capturado Then
                CONC.Item("51B").Total = CONC.Item("51B").Cap1
            Else
                If CONC.Item("30").Reglamento = 86 Then
                    If CONC.Item("51B").Capturado Then
                        ISPTancer = CONC.Item("51B").Cap1
                    Else
                        'PRIMERO OBTIENEN LOS INGRESOS DEL PTU TOTALS MENOS LO EXENTO
                        GRAVEX30 = CONC.Item("30").Total - CONC.Item("EX30").Total
                        'PRIMERO EL PTU POR DIA.
                        PGR_3Mes = GRAVEX30 / 365 * DiasPeri
                        ' For example, a taxable concept 30 of 36,500 with DiasPeri = 30 gives
                        ' 3,000 per period. If the tax on salary plus 3,000 exceeds the
                        ' salary-only tax by 600, the rate is 0.2 and ISPTancer is 36,500 × 0.2 =
                        ' 7,300.
                        GRVCONPATR3mes = GRAVPERC + PGR_3Mes
                        'CALCULO EL ISPT DE EL GRAVABLE DE SUELDO MAS PTU
                        ReglaEmb_2M.CalculoReglamento113SinSubsEmp_(GRVCONPATR3mes)
                        ISPT_3Mes = ReglaEmb_2M.ISPT - ReglaEmb.ISPT
                        ' With no taxable concept 30 amount, the rate is undefined, so the tax for
                        ' this concept is set to 0 instead.
                        If PGR_3Mes <> 0 Then
                            FactorPropSueBrut = ISPT_3Mes / PGR_3Mes
                            ISPTancer = GRAVEX30 * FactorPropSueBrut
                        Else
                            ISPTancer = 0
                        End If

                        ' A captured nonzero Cap1 on either 890Z or 590Z cancels the concept 30
                        ' tax entirely.
                        If (CONC.Item("890Z").Capturado Or CONC.Item("590Z").Capturado) And (CONC.Item("890Z").Cap1 <> 0 Or CONC.Item("590Z").Cap1 <> 0) Then
                            ISPTancer = 0
                        End If
                    End If
                Else
                    ISPTancer = 0
                End If

                If CONC.Item("21").Reglamento = 86 Then
                    DIASGRAV21 = CONC.Item("21").Total - CONC.Item("EX21").Total
                    ' Concept 21 is prorated over a fixed 30.4 days, not over DiasProyecta as
                    ' concept 30 is, but it uses the same difference-and-rate method.
                    PGR_1Mes2 = DIASGRAV21 / 365 * 30.4
                    GRVCONPATR1Mes = GRAVPERC + PGR_1Mes2
                    'CALCULO EL ISPT DE EL GRAVABLE DE SUELDO MAS PTU
                    ReglaEmb_1M.CalculoReglamento113SinSubsEmp_(GRVCONPATR1Mes)
                    'CALCULO EL ISPT SOLO DE PTU
                    ISPT_1Mes2 = ReglaEmb_1M.ISPT - ReglaEmb.ISPT
                    If PGR_1Mes2 <> 0 Then
                        FactorPropSueBrut = ISPT_1Mes2 / PGR_1Mes2
                        ISPT_2M = DIASGRAV21 * FactorPropSueBrut
                    Else
                        ISPT_2M = 0
                    End If
                Else
                    ISPT_2M = 0
                End If


                ' 51B holds only the sum of the two concept taxes and does not include the regular
                ' tax in 51.
                CONC.Item("51B").Total = ISPTancer + ISPT_2M 'ISPT DEL APLICATIVO

                ' In a period flagged IsEspecial but not IsEspecial2, the regular tax results of
                ' d_51 are cleared so that only 51B carries tax. This clearing has effect only if
                ' d_51 has already run.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                    CONC.Item("51A").Total = 0
                    CONC.Item("51").Total = 0
                    CONC.Item("IMP1").Total = 0
                    CONC.Item("CRED").Total = 0
                End If
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes the first nonzero Cap value, or 0 if all are zero. Otherwise the
    ''' effective tax rate on a full calendar month of salary is applied to PGR3. For example,
    ''' SueldoDiario 300 in a 31-day month gives 9,300; an ISPT of 930 makes FAC 0.1, so a PGR3 of
    ''' 2,000 yields 200.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim FAC As Double = 0
        Dim REG86 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS
            CONC = mCONCEPTOS
            With CONC.Item("51C")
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
                    Dim NumDaysMonth As Integer
                    ' The month length, 28 to 31, comes from the period's start date, not from its
                    ' end date.
                    NumDaysMonth = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim SDT As Double
                    SDT = mTRABAJADOR.SueldoDiario * NumDaysMonth
                    REG86.CalculoReglamento113_(SDT)
                    FAC = REG86.ISPT / SDT
                    Dim iSPTP3MS As Double
                    iSPTP3MS = CONC.Item("PGR3").Total * FAC
                    .Total = iSPTP3MS
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    '51D AJUSTE CAMBIOS DE REGLAMENTOS
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 51D is routed by sign: −250 in Cap1 puts 250 in 890Z, and +250 puts 250 in
        ' 590Z. Then 51D is fully cleared and uncaptured, so a later run does not route it again.
        ' The clearing happens even when Cap1 is 0.
        Try
            With mCONCEPTOS.Item("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            mCONCEPTOS.Item("890Z").Total = .Cap1 * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS.Item("590Z").Total = .Cap1
                        End If
                    End If

                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overrides 51B with the first nonzero Cap value without checking Capturado. Otherwise it
    ''' keeps whatever Total the 51B calculation left.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' A captured 51C takes Cap1, or 0 if Cap1 is 0. Otherwise each 51C balance record deducts its
    ''' installment, capped at the remaining balance.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then
                ' For example, Saldo 1,000 with Descuento 300 adds 300 and leaves 700, while Saldo
                ' 200 with Descuento 300 adds 200 and leaves 0. Total accumulates with +=, so it
                ' starts from whatever 51C already holds, and with several matching records Saldo
                ' reflects the last one.
                For Each X As CLS_SALDOS In mSALDOS
                    If X.ClaveConcepto = "51C" Then
                        Dim dblDiferencia As Double
                        dblDiferencia = X.Saldo - X.Descuento
                        mCONCEPTOS.Item("51C").Total += IIf(dblDiferencia > 0, X.Descuento, X.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(dblDiferencia > 0, dblDiferencia, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only applies a manual override, taking the first nonzero of Cap1, Cap2 and Cap3, with no
    ''' Capturado check. With no capture, 51E keeps its existing Total.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            Windows.Forms.MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the worker's IMSS quota as the sum of five parts. Each part is the integrated
    ''' salary (or a UMA-based ceiling) times a percentage from dbPORCIMSS times a day count. The
    ''' result goes to 52, or to PCOSM when the daily salary is at or below the minimum wage.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim SMG As Double
                ' Both SMG and UMA take UMA_Diario when concept 52 has AplicaUma set to "SI", and
                ' SalarioMinimoDf otherwise. UMA is the unit used in the thresholds and ceilings
                ' below.
                SMG = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UMA As Double
                UMA = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasMes As Integer
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DiasCotizables, DiasJub As Double

                DiasCotizables = ANUALES.Item("DAUS").AcumuladoMensual - ANUALES.Item("DIASP").AcumuladoMensual
                DiasCotizables = DiasCotizables - (ANUALES.Item("DIASM").AcumuladoMensual + ANUALES.Item("DIAST").AcumuladoMensual)
                If DiasJub >= 7 Then
                    DiasCotizables = DiasCotizables - 7
                Else
                    DiasCotizables = 0
                End If

                Dim DiasJubilados As Double = .Item("DAUS").Total

                Dim DiasCotz As Double = DiasCotizables + DiasJubilados
                DiasCotz = IIf(DiasCotz < 0, 0, DiasCotz)

                DiasCotz = 0


                Dim DiasPagados As Double
                ' Paid days add up every day-type concept of the period, including vacation,
                ' pending and other paid-day codes.
                DiasPagados = .Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total
                DiasPagados += .Item("DFXV").Total + .Item("DPXP").Total + .Item("DIASZ").Total

                If (DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q") And (mPERIODO.IsMesFin = True) And Mid(TRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                End If


                ''''''''''''''''''''''''''' INICIO DE IMSS '''''''''''''''''''''''''''''''''
                With mCONCEPTOS.Item("52")
                    Dim DiasIncapacidad, SumaMensualIncap, DiasIncapDiferencia As Double
                    ' The first three counts are the same: paid days minus incapacity days
                    ' (DINCAP, DIASM, DIAST). The two counts after them also subtract the DAUS
                    ' total.
                    DiasIncapacidad = (DiasPagados - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                    SumaMensualIncap = (DiasPagados - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                    DiasIncapDiferencia = (DiasPagados - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                    Dim DiasCotizablesIndLyS As Double = (DiasPagados - DiasJubilados - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                    Dim DiasCotizablesCVT As Double = (DiasPagados - DiasJubilados - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total))
                    ' A captured 52 takes Cap1 alone and bypasses the rate lookup and the
                    ' minimum-wage routing.
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        Dim SI2 As Double = TRAB.SueldoIntegrado

                        'BUSCA LOS PORCEDNTAJES
                        Dim CPT As Double
                        Dim PDT As Double
                        Dim CRPT As Double
                        Dim IVT As Double
                        Dim CVT As Double
                        Dim CVST As Integer
                        ' CVST and IVST are Integers, so ceiling multipliers read from the table
                        ' are converted to whole numbers on assignment.
                        Dim IVST As Integer

                        Dim mFILAS() As System.Data.DataRow
                        ' Rates come from the newest dbPORCIMSS row dated on or before the
                        ' period's final date. With no row, every rate stays 0 and every branch
                        ' below comes to 0.
                        mFILAS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                        Dim FIL As System.Data.DataRow
                        If mFILAS.Length > 0 Then
                            FIL = mFILAS(0)
                            CPT = IIf(IsDBNull(FIL("cpt")) = False, FIL("cpt"), 0)
                            PDT = IIf(IsDBNull(FIL("pdt")) = False, FIL("pdt"), 0)
                            CRPT = IIf(IsDBNull(FIL("crpt")) = False, FIL("crpt"), 0)
                            IVT = IIf(IsDBNull(FIL("ivt")) = False, FIL("ivt"), 0)
                            CVT = IIf(IsDBNull(FIL("cvt")) = False, FIL("cvt"), 0)
                            CVST = IIf(IsDBNull(FIL("cvst")) = False, FIL("cvst"), 0)
                            IVST = IIf(IsDBNull(FIL("ivst")) = False, FIL("ivst"), 0)
                        End If
                        Dim FACTCOMPPREV, FACTPREST, FACTCYV, FACTINVAL, FACTCESV As Double
                        ' Only the part of the integrated salary above 3 UMA is charged. For
                        ' example, SI2 400, UMA 100, CPT 0.4 and 15 days give (400 − 300) × 0.004
                        ' × 15 = 6. A salary below 3 UMA gives a negative value, which is clamped
                        ' to 0.
                        FACTCOMPPREV = (((SI2 - (UMA * 3)) * (CPT / 100)) * DiasIncapacidad)

                        If FACTCOMPPREV < 0 Then
                            FACTCOMPPREV = 0
                        End If

                        FACTPREST = SI2 * (PDT / 100) * SumaMensualIncap
                        FACTCYV = SI2 * (CRPT / 100) * DiasIncapDiferencia

                        ' The salary is capped at IVST × UMA. For example, with IVST 25 and UMA
                        ' 100, any integrated salary of 2,500 or more is charged as 2,500.
                        If TRAB.SueldoIntegrado >= (IVST * UMA) Then
                            FACTINVAL = UMA * IVST * (IVT / 100) * DiasCotizablesIndLyS
                        Else
                            FACTINVAL = TRAB.SueldoIntegrado * (IVT / 100) * DiasCotizablesIndLyS
                        End If

                        If TRAB.SueldoIntegrado >= (CVST * UMA) Then
                            FACTCESV = UMA * CVST * (CVT / 100) * DiasCotizablesCVT
                        Else
                            FACTCESV = TRAB.SueldoIntegrado * (CVT / 100) * DiasCotizablesCVT
                        End If

                        If FACTCOMPPREV < 0 Then
                            FACTCOMPPREV = 0
                        End If

                        ' At or below the minimum wage, the quota is moved to PCOSM and 52 is left
                        ' at zero, while 52A is not touched. Above it, the quota goes to 52 and
                        ' 52A is cleared.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            mCONCEPTOS.Item("52").Total = 0
                            mCONCEPTOS.Item("PCOSM").Total = FACTCOMPPREV + FACTPREST + FACTCYV + FACTINVAL + FACTCESV
                        Else
                            mCONCEPTOS.Item("52").Total = FACTCOMPPREV + FACTPREST + FACTCYV + FACTINVAL + FACTCESV
                            mCONCEPTOS.Item("52A").Total = 0
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 53 writes Cap1 into both 53 and 45, so the two stay equal. Otherwise 53 copies
    ''' 45's current total, which must already be calculated.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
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
    ''' <summary>
    ''' A captured 53A takes Cap1. Its total is then added into PGR1, which changes the d_51 tax
    ''' base only if this runs first; calling it twice in a run adds the amount twice. Exento is
    ''' forced to 0, so Gravado always equals Total.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If

                .Item("PGR1").Total += .Item("53A").Total

                .Item("53A").Exento = 0
                .Item("53A").Gravado = .Item("53A").Total - .Item("53A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 53A. The Capturado value overrides the total, the total is added
    ''' into PGR1, and the whole total is treated as taxable.
    ''' </summary>
    Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If

                .Item("PGR1").Total += .Item("53B").Total
                .Item("53B").Exento = 0
                .Item("53B").Gravado = .Item("53B").Total - .Item("53B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured Cap1 sets 53C's total. Otherwise its existing Total stays as it is.
    ''' </summary>
    Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 54 with a nonzero Cap1 copies that value into 54 and 54A. A captured 54 with Cap1
    ''' = 0 leaves both unchanged. Otherwise both mirror concept 42's current total.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) '06-08-2007
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 55 takes Cap1. Otherwise the amount comes from CalculaPensionAlimenticia, fed
    ''' with the current totals of PERC, 51, 51A, 52 and NOGR, so those concepts should already hold
    ''' their final values for this period.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' The worker's basic kardex is loaded before the pension calculation is
                    ' called.
                    TRAB.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(
                                TRAB.ClaveCompania,
                                TRAB.Clave,
                                PERIODO.TipoNomina,
                               PERIODO.Clave,
                                .Item("PERC").Total,
                                .Item("51").Total,
                                .Item("51A").Total,
                                .Item("52").Total,
                                0, 0, 0, 0, 0, 0,
                                .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as 53A. A captured Cap1 sets the total, which is added into PGR1
    ''' and counted as fully taxable, since Exento is 0.
    ''' </summary>
    Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("55A").Capturado Then
                    .Item("55A").Total = .Item("55A").Cap1
                End If
                .Item("PGR1").Total += .Item("55A").Total
                .Item("55A").Exento = 0
                .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function

End Class
