' Computes the withholding concepts of the 51 family for one worker and period. Each result is
' written into the Total of a named entry of mCONCEPTOS, and sometimes into its Saldo, Exento or
' Gravado, rather than returned. d_51_ISPT_SA_ scales the period's PGR1 pay to a monthly base,
' looks up three tax table rows, and derives IMP1, SUBS, SUBN, CRED and the split between 51 and
' 51A; the other methods adjust 51B, 51C, 51D, 51E and the fee and IVA concepts. Several methods
' read totals written by others (51J before 51F, the 51 outputs, 890Z and 590Z), so results depend
' on the order the caller runs them. Every method catches its own exceptions and shows them in a
' MessageBox, so a failure leaves earlier writes in place and does not stop the caller.
Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO
    ''' <summary>
    ''' mPERIODO is not read here. The ISR, subsidy and credit are computed on a monthly base and
    ''' prorated to the period's days, then netted. A positive net goes to 51 and a zero or negative
    ''' one to 51A, with captured amounts able to override at each stage.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Kept outside the With so the Catch can name the worker's Clave in the error message.
        Dim tr As CLS_TRABAJADORc

        Try
            tr = mTRABAJADOR
            With mCONCEPTOS
                ' Se tomara el dia siguiente como la proyeccion
                Dim Dias As Double = gPARAMS02.DiasProyecta
                Dim Base As Double
                Dim ISR As Double
                Dim diaisr As Double
                Dim PeridosT As Double
                'ISR_1213
                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim ExedenteISRSubsidio As Double
                Dim Excedente As Double
                Dim BaseSUBSIDIO As Double, SUBSIDIO As Double
                Dim CreditoD As Double
                PeridosT = 30.4166
                ' Days the period covers, DNOM plus DPEND. This converts each monthly amount below
                ' back to period terms by dividing by PeridosT and multiplying by these days.
                diaisr = .Item("DNOM").Total + .Item("DPEND").Total
                ' Base turns the period's taxable pay into a monthly equivalent so the monthly
                ' tables apply to any period length. PeridosT is about 365/12 days. Example:
                ' 3000 over 15 days gives 3000 / 15 * 30.4166 = 6083.32. If DNOM + DPEND is
                ' zero, Base is set to zero below, so the day-scaled amounts come out as zero.
                Base = .Item("PGR1").Total / diaisr * PeridosT

                ' A captured PGR1 overrides the computed one: the first non-zero of Cap1, Cap2,
                ' Cap3 is written back into PGR1.Total itself, so later readers of PGR1 see it,
                ' and Base is recomputed from it. This override does not check Capturado.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Base = .Item("PGR1").Total / diaisr * PeridosT
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    Base = .Item("PGR1").Total / diaisr * PeridosT
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    Base = .Item("PGR1").Total / diaisr * PeridosT
                End If
                If diaisr = 0 Then
                    Base = 0
                End If
                ' All three rows are chosen by the same monthly Base; each supplies the
                ' LimiteInferior, CuotaFija and percentage Excedente used below.
                Dim tb As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base)
                Dim tbSubs As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base)
                Dim tbCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base)

                'Limite Inferior - ISR
                LimiteInferior = tb.LimiteInferior
                CuotaFija = tb.CuotaFija
                ' The table holds the rate as a percentage, so a stored 10 becomes 0.10.
                Excedente = tb.Excedente / 100

                ' Marginal formula on the monthly base. With Base 6083.32 and a row of
                ' LimiteInferior 5000, rate 0.10 and CuotaFija 300, it gives (1083.32 * 0.10) +
                ' 300 = 408.33. That is then prorated to 408.33 / 30.4166 * 15 = 201.37 for 15
                ' days.
                ISR = ((Base - LimiteInferior) * Excedente) + CuotaFija
                .Item("IMP1").Total = ISR / PeridosT * diaisr

                ' Unlike PGR1, CRED and 51A, the IMP1 override applies only when Capturado is set;
                ' whichever value ends up in IMP1.Total is what totalpagar uses.
                If .Item("IMP1").Capturado = True Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                'Limite Inferior - Subsidio Empleo

                LimiteInferior = tbSubs.LimiteInferior
                CuotaFija = tbSubs.CuotaFija
                ExedenteISRSubsidio = tbSubs.Excedente / 100

                'Subsidio
                BaseSUBSIDIO = (Base - LimiteInferior) * Excedente * ExedenteISRSubsidio + CuotaFija
                ' SUBS keeps the gPARAMS02.FactorSubcidio share of BaseSUBSIDIO and SUBN the rest,
                ' so together they equal BaseSUBSIDIO prorated. With BaseSUBSIDIO 400 and a factor
                ' of 0.75, the monthly split is 300 and 100.
                SUBSIDIO = BaseSUBSIDIO * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = SUBSIDIO / PeridosT * diaisr
                .Item("SUBN").Total = ((Base - LimiteInferior) * Excedente * ExedenteISRSubsidio + CuotaFija - SUBSIDIO) / PeridosT * diaisr

                'Credito
                CreditoD = tbCred.CuotaFija
                ' The credit is the credit row's CuotaFija alone, prorated by days; the override
                ' below runs whether or not CRED is captured.
                .Item("CRED").Total = CreditoD / PeridosT * diaisr

                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If


                ' The net is IMP1 minus SUBS and CRED, all already in period terms. IMP1 201.37,
                ' SUBS 250 and CRED 0 give -48.63, so 51 is 0 and 51A holds -48.63. A net of
                ' exactly 0 takes the Else branch and leaves both at 0.
                Dim totalpagar As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If totalpagar > 0 Then
                    .Item("51").Total = totalpagar
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = totalpagar
                End If

                ' The 51 override is gated by Capturado, while the 51A override below applies to
                ' any non-zero capture. Neither re-splits the other, so an overridden 51 can sit
                ' beside a non-zero 51A.
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With

        Catch ex As Exception
            ' The error is shown and swallowed; totals written before the failure stay as they
            ' are.
            MessageBox.Show("d_51_ISPT_SA_ (" + tr.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Produces 51B, an extra withholding for concepts 30, 21 and 29 when their Reglamento is 86.
    ''' For each one, the annual taxable amount is cut to a 30-day slice, and the tax on salary plus
    ''' slice is compared with the tax on salary alone. That difference per unit of slice is then
    ''' applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'CALCULO AUTOMATICO DEL AJUSTE AL ISPT, EN LA NOMINA SEMANAN, QUICENAL Y MENSUAL

        Dim vConceptos As CLS_COLLECTION_CONCEPTOS
        Dim MontoBruto As Double
        Dim DiasBruto As Integer
        Dim MontoBruto2 As Double
        Dim ISPTDTotal As Double
        Dim ISPTD1 As Double
        Dim ISPTD2 As Double
        Dim ISPTD3 As Double
        Dim IBC As Double
        Dim DifIBC As Double
        Dim PorcherIBC As Double

        ' Resumen holds the baseline tax on the 30-day salary, and ResumenD1 and ResumenD2 hold
        ' the tax with a slice added. Each is read back through ISPT after
        ' CalculoReglamento113SinSubsEmp_ runs.
        Dim Resumen As New CLS_IMPUESTOS
        Dim ResumenD1 As New CLS_IMPUESTOS
        Dim ResumenD2 As New CLS_IMPUESTOS

        Try
            'CONCEPTOS PERIODO
            vConceptos = mCONCEPTOS
            With mTRABAJADOR

                ISPTD1 = 0
                ISPTD2 = 0
                ISPTD3 = 0
                ISPTDTotal = 0
                DiasBruto = 30
                ' The monthly salary used for the comparison; a SueldoDiario of 200 gives 6000.
                MontoBruto = .SueldoDiario * DiasBruto
                'CALCULO DEL ISPT, CON UNA TABLA ESPECIAL, SIN EL SUBSIDIO, SOLO PARA CUOTA FIJA, EXCEDENTE Y TASA A APLICAR SOBRE EL EXCEDENTE
                Resumen.CalculoReglamento113SinSubsEmp_(MontoBruto)
                ' CALCULO ISPT DIFERENCIA-------------------------------
                If vConceptos("30").Reglamento = 86 Then
                    ' A captured 51B turns its Cap1 into ISPTD1 and skips the estimate for 30.
                    ' ISPTD2 and ISPTD3 are still computed, but the captured branch at the end
                    ' ignores them.
                    If vConceptos("51B").Capturado = True Then
                        ISPTD1 = vConceptos("51B").Cap1
                    Else
                        ' Only the taxable part of 30 counts, its Total minus EX30. IBC is the
                        ' 30-of-365-days share, so 3650 gives 300.
                        DifIBC = vConceptos("30").Total - vConceptos("EX30").Total
                        IBC = DifIBC / 365 * DiasBruto
                        MontoBruto2 = MontoBruto + IBC
                        'CALCULO APROXIMADO ISPTD1
                        'SI EXISTE IBC, MONTO (diferencia entre monto dos - monto uno) / IBC = % DIFERENCIA ISPTD1, LOS DIAS NO SE TOCAN
                        ResumenD1.CalculoReglamento113SinSubsEmp_(MontoBruto2)
                        ISPTDTotal = ResumenD1.ISPT - Resumen.ISPT
                        If IBC <> 0 Then
                            ' This is the average rate on the slice. If adding 300 raises the tax
                            ' by 30, PorcherIBC is 0.10 and ISPTD1 = 3650 * 0.10 = 365. The IBC
                            ' check avoids a zero divisor when DifIBC is 0.
                            PorcherIBC = ISPTDTotal / IBC
                            ISPTD1 = DifIBC * PorcherIBC
                        Else
                            ISPTD1 = 0
                        End If
                        ' ISPTD1 is dropped when 890Z or 590Z is captured and either one has a
                        ' non-zero Cap1; these concepts are not consulted for ISPTD2 or ISPTD3.
                        If (((vConceptos("890Z").Capturado = True) Or (vConceptos("590Z").Capturado = True)) And ((vConceptos("890Z").Cap1 <> 0) Or (vConceptos("590Z").Cap1 <> 0))) Then
                            ISPTD1 = 0

                        End If
                    End If
                Else
                    ISPTD1 = 0
                End If
                If vConceptos("21").Reglamento = 86 Then
                    'CALCULO DEL SEGUNDO ISPT POR LO DE LA DIFERENCIA.
                    DifIBC = vConceptos("21").Total - vConceptos("EX21").Total
                    IBC = DifIBC / 365 * DiasBruto
                    MontoBruto2 = MontoBruto + IBC
                    'CALCULO APROXIMADO ISPTD2
                    'SI EXISTE IBC, MONTO (diferencia entre monto dos - monto uno) / IBC = % DIFERENCIA ISPTD2, LOS DIAS NO SE TOCAN 
                    ResumenD2.CalculoReglamento113SinSubsEmp_(MontoBruto2)
                    ISPTDTotal = ResumenD2.ISPT - Resumen.ISPT
                    If IBC <> 0 Then
                        PorcherIBC = ISPTDTotal / IBC
                        ISPTD2 = DifIBC * PorcherIBC
                    Else
                        ISPTD2 = 0
                    End If
                Else
                    ISPTD2 = 0
                End If

                'Liq FIniquito
                If vConceptos("29").Reglamento = 86 Then
                    'CALCULO DEL TERCER ISPT POR LO DE LA DIFERENCIA.
                    DifIBC = vConceptos("29").Total
                    IBC = DifIBC / 365 * DiasBruto
                    MontoBruto2 = MontoBruto + IBC
                    'CALCULO APROXIMADO ISPTD3
                    'SI EXISTE IBC, MONTO (diferencia entre monto dos - monto uno) / IBC = % DIFERENCIA ISPTD3, LOS DIAS NO SE TOCAN 
                    ResumenD2.CalculoReglamento113SinSubsEmp_(MontoBruto2)
                    ISPTDTotal = ResumenD2.ISPT - Resumen.ISPT
                    If IBC <> 0 Then
                        PorcherIBC = ISPTDTotal / IBC
                        ISPTD3 = DifIBC * PorcherIBC
                    Else
                        ISPTD3 = 0
                    End If
                Else
                    ISPTD3 = 0
                End If
                'Fin ISPT DIFERENCIA ------------------------------------
                If vConceptos("51B").Capturado = True Then
                    vConceptos("51B").Total = vConceptos("51B").Cap1
                Else

                    vConceptos("51B").Total = ISPTD1 + ISPTD2 + ISPTD3 + 0
                    If vConceptos("51B").Total < 0 Then
                        vConceptos("51B").Total = 0
                    End If
                End If

                'CUANDO ES EL MES ESPECIAL PARA HACER EL CALCULO DEL SUBSIDIO AL EMPLEO, O DE LIQUIDACION NORMAL, EL 50 SE VA A CERO
                If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                    vConceptos("51A").Total = 0
                    vConceptos("51").Total = 0
                    vConceptos("IMP1").Total = 0
                    vConceptos("CRED").Total = 0
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_CUN2_029.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C either from its capture or from an effective tax rate applied to PGR3; mSALDOS is
    ''' not read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        'CALCULO DEL ISR PARA LA ULTIMA QUINCENA, DE MANERA EMPIRICA
        Dim numdias As Integer
        Dim montoperiodo As Double
        Dim ispt1quincena As Double
        Dim Proporcion As Double = 0
        Dim resultadoa As Double

        Dim ResumenQ1 As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS.Item("51C")
                'no puede ser mayor la devolucion al retenido
                If .Capturado = True Then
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
                    'calculo aproximado de la proporcion del periodo 1Q
                    numdias = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    montoperiodo = mTRABAJADOR.SueldoDiario * numdias

                    'CALCULO DEL ISPT, CON UNA TABLA ESPECIAL, SIN EL SUBSIDIO, SOLO PARA CUOTA FIJA, EXCEDENTE Y TASA A APLICAR SOBRE EL EXCEDENTE
                    ResumenQ1.CalculoReglamento113SinSubsEmp_(montoperiodo)
                    ispt1quincena = ResumenQ1.ISPT
                    ' This is the effective rate, total tax over salary, not the marginal one. A
                    ' tax of 620 on 6200 gives 0.10, so a PGR3 of 1500 gives a 51C of 150.
                    Proporcion = (ispt1quincena / montoperiodo)
                    resultadoa = mCONCEPTOS.Item("PGR3").Total * Proporcion
                    ' A negative result is moved as a positive amount into concept 800 and 51C is
                    ' zeroed; otherwise 800 is left untouched.
                    If resultadoa < 0 Then
                        mCONCEPTOS.Item("800").Total = resultadoa * -1
                        .Total = 0
                    Else
                        .Total = resultadoa
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Consumes a captured 51D Cap1 once. A negative value goes to 890Z as a positive amount and a
    ''' positive one to 590Z. Then 51D is fully cleared and marked not captured, so a later pass
    ''' does not route it again. Cap2 and Cap3 are cleared, not routed. d_51x_REGLAMENTO_86_ reads
    ''' the Capturado and Cap1 of 890Z and 590Z, not the Total written here.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the first non-zero of Cap1, Cap2, Cap3 to 51B without checking Capturado. With none
    ''' set, whatever Total 51B already holds stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If (.Item("51B").Cap1 <> 0) Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf (.Item("51B").Cap2 <> 0) Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf (.Item("51B").Cap3 <> 0) Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim vAjusteCredito As Double
        Dim vSaldo As CLS_SALDOS
        Try
            With mCONCEPTOS
                ' A captured 51C uses only Cap1, or 0 when Cap1 is 0; Cap2 and Cap3 are ignored
                ' here.
                If .Item("51C").Capturado = True Then

                    If .Item("51C").Cap1 <> 0 Then
                        .Item("51C").Total = .Item("51C").Cap1
                    Else
                        .Item("51C").Total = 0
                    End If

                ElseIf Not mSALDOS Is Nothing Then
                    ' Without a capture, each 51C balance in mSALDOS pays its Descuento if the
                    ' balance exceeds it, otherwise the whole remaining Saldo. Saldo 1000 with
                    ' Descuento 300 adds 300 and leaves 700, while Saldo 200 adds 200 and leaves
                    ' 0. Payments add to the existing Total, and Saldo keeps only the last
                    ' matching balance's remainder. A Nothing mSALDOS leaves 51C as is.
                    For Each vSaldo In mSALDOS
                        If vSaldo.ClaveConcepto = "51C" Then
                            vAjusteCredito = vSaldo.Saldo - vSaldo.Descuento
                            .Item("51C").Total += IIf(vAjusteCredito > 0, vSaldo.Descuento, vSaldo.Saldo)
                            .Item("51C").Saldo = IIf(vAjusteCredito > 0, vAjusteCredito, 0)
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try

    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Same Cap1, Cap2, Cap3 override for 51E with no Capturado check; no amount is
                ' computed when none is set.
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

    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' When 51B is captured its Total becomes Cap1, even if 0; otherwise the Total is
                ' kept. Exento and Gravado are zeroed either way.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function

    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Same capture-or-keep rule for 51C, with Exento and Gravado always zeroed.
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

    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Same capture-or-keep rule for 51D, with Exento and Gravado always zeroed.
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

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Same capture-or-keep rule for 51E, with Exento and Gravado always zeroed.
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

    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' 51G is 10% of 01A, recomputed on every call with no capture override and with
                ' Exento and Gravado untouched; an 01A of 10000 gives 1000.
                Dim MonTo As Double = .Item("01A").Total * 0.1
                .Item("51G").Total = MonTo
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Same capture-or-keep rule for 51H, with Exento and Gravado always zeroed.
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

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Same capture-or-keep rule for 51I, with Exento and Gravado always zeroed.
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

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' When not captured, 51J is 16% of 01A stored as a negative amount: an 01A of
                    ' 10000 gives -1600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' When not captured, 51F is two thirds of 51J with the sign flipped, so -1600
                    ' gives 1066.67. It reads 51J's current Total, so a fresh value needs
                    ' d_51J_IVA_CAUSADO_HONORARIOS_ to run first.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function

End Class
