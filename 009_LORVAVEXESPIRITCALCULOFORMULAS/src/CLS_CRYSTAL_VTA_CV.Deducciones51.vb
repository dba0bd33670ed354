' Calculates the withholding deductions for one worker in one period. Each function reads and
' writes concept totals in the shared CLS_COLLECTION_CONCEPTOS, keyed by codes such as "51",
' "51A", "51B" and "IMP1", so later functions see the totals earlier ones left. Many functions use
' one override pattern: a captured value replaces the computed Total, and where Cap1, Cap2 and
' Cap3 are all checked, the first nonzero one wins. The tax functions get table rows from
' CLS_TABLAS_IMPUESTOS or CLS_IMPUESTOS and convert between period and monthly amounts. Every
' function catches its own exceptions and shows them in a message box, keeping any totals it
' already wrote.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PUBLIC
Imports MINETRA.CORE
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.WINDOWS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_VTA_CV.CLS_SDI_COLLECTION
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_VTA_CV.CLS_TIEMPoEXTRA_COLLECTION
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_VTA_CV.CLS_SALDOS_COLLECTION
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CRYSTAL_VTA_CV.CLS_PROCESOS_COLLECTION
Imports LOGIC.MINETRA
Imports System.Math

Partial Public Class CLS_CRYSTAL_VTA_CV : Implements I_FORMULARIO
    ''' <summary>
    ''' Builds IMP1, SUBS, SUBN and CRED from table rows chosen by PV. It then splits IMP1 minus
    ''' SUBS and CRED between 51 (a positive result) and 51A (zero or negative). Each function in
    ''' this file returns no value and works only through the concept Totals it changes.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SUELDOS As Double
                    Dim PV As Double
                    Dim A As Double
                    Dim B As Double
                    Dim C As Double
                    Dim HC As Double
                    Dim D As Double
                    Dim E As Double
                    Dim F As Double
                    Dim IMPUESTOS As Double
                    Dim CTA1 As Double
                    Dim CTA2 As Double
                    Dim DT As Double

                    DT = gPARAMS02.DiasProyecta

                    ' DT scales both ways: period amounts are turned into the table's scale by
                    ' multiplying by DT / SUELDOS, and table results are turned back by
                    ' multiplying by SUELDOS / DT.
                    DT = 30.4166

                    ' With SUELDOS at zero the Double divisions below give NaN or infinity,
                    ' not an exception; PV is then reset to zero before the table lookups.
                    SUELDOS = .Item("DNOM").Total + .Item("DPEND").Total

                    ' Example: PGR1 6000 with DNOM 4000 and DPEND 0 gives PV = 6000 / 4000 *
                    ' 30.4166 = 45.62.
                    PV = .Item("PGR1").Total / SUELDOS * DT


                    ' A nonzero captured PGR1 value (Cap1 first, then Cap2, then Cap3) replaces
                    ' its Total before PV is recomputed. Unlike IMP1 and 51, this override does
                    ' not check Capturado.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1

                        PV = .Item("PGR1").Total / SUELDOS * DT
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2

                        PV = .Item("PGR1").Total / SUELDOS * DT
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3

                        PV = .Item("PGR1").Total / SUELDOS * DT
                    End If

                    ' This reset runs after every PV assignment, so the three table lookups always
                    ' get zero rather than NaN or infinity when there is no salary.
                    If SUELDOS = 0 Then PV = 0
                    Dim TablaISPT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PV)
                    Dim TablaSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PV)
                    Dim TablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PV)


                    'Calculo para el impuesto de ISPT
                    A = TablaISPT.LimiteInferior
                    B = TablaISPT.CuotaFija
                    C = TablaISPT.Excedente / 100
                    ' HC is the table tax on PV: the excess over the lower limit times the percent
                    ' rate, plus the fixed fee. With an example row of limit 40, fee 1 and rate
                    ' 10, PV 45.62 gives 1.562.
                    HC = (PV - A) * C + B
                    ' Converts the table tax back to the period: 1.562 / 30.4166 * 4000 is about
                    ' 205.4.
                    .Item("IMP1").Total = HC / DT * SUELDOS

                    ' The captured IMP1 value replaces the computed one only when Capturado is
                    ' set. Because the net tax below reads IMP1.Total, an override here changes 51
                    ' and 51A as well.
                    If .Item("IMP1").Capturado = True Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    'Calculo para el subsidio
                    D = TablaSubsidio.LimiteInferior
                    E = TablaSubsidio.CuotaFija
                    F = TablaSubsidio.Excedente / 100

                    ' The subsidy rate F is applied to the excess multiplied by C, the ISPT table
                    ' rate, and not by the excess alone. The result is then scaled by
                    ' gPARAMS02.FactorSubcidio.
                    IMPUESTOS = ((PV - D) * C * F + E) * gPARAMS02.FactorSubcidio
                    .Item("SUBS").Total = IMPUESTOS / DT * SUELDOS

                    ' SUBN holds the part of the same subsidy amount that FactorSubcidio leaves
                    ' out. With a factor of 1 it is zero.
                    .Item("SUBN").Total = ((PV - D) * C * F + E - IMPUESTOS) / DT * SUELDOS

                    'Calculo para el credito al salario
                    CTA1 = TablaCredito.CuotaFija

                    ' CRED uses only the fixed fee of the credit row, converted to the period like
                    ' IMP1.
                    CTA2 = (CTA1 / DT) * SUELDOS
                    .Item("CRED").Total = CTA2

                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' Reads the Totals after all overrides, so captured IMP1 or CRED values feed
                    ' the result. Example: IMP1 500, SUBS 120, CRED 450 gives -70, so 51 becomes 0
                    ' and 51A becomes -70.
                    Dim ImpDeterm As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    If ImpDeterm > 0 Then
                        .Item("51").Total = ImpDeterm
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = ImpDeterm
                    End If

                    ' A captured 51 replaces the split result only when Capturado is set, and it
                    ' leaves 51A as it was computed.
                    If .Item("51").Capturado = True Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    ' A nonzero captured 51A replaces its Total without a Capturado check, even
                    ' when 51 already holds the positive result.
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
            ' The worker key is included so the failing employee can be found. Totals written
            ' before the error stay in place.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B from the taxable parts of concepts 30, 21 and 29 when they are marked with
    ''' Reglamento 86. Each part gets the marginal rate that its monthly share adds on top of a
    ''' 30-day salary.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' cls_isptA holds the tax on salary alone and serves as the baseline for every part.
        ' cls_isptB is used for concept 30, and cls_isptC is used for 21 and then 29. Each ISPT
        ' value is read before the next call to the same instance.
        Dim cls_isptA As New CLS_IMPUESTOS
        Dim cls_isptB As New CLS_IMPUESTOS
        Dim cls_isptC As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim CAL137C As Double
                Dim GRAVADO As Double
                Dim IMPGRAV As Double
                Dim CAL137G As Double
                Dim IMPGRAVSUMA As Double
                Dim DIAS As Integer
                Dim varSueldo As Double

                Dim ValorNumerador0090 As Double = 0
                Dim ValorNumerador0108 As Double = 0
                Dim ValorNumerador0109 As Double = 0

                DIAS = 30

                ' Example: SueldoDiario 300 gives varSueldo 9000.
                varSueldo = mTRABAJADOR.SueldoDiario * DIAS

                cls_isptA.CalculoReglamento113SinSubsEmp_(varSueldo)

                ' A captured 51B skips this calculation, and its Cap1 is used as the amount for
                ' this part.
                If .Item("30").Reglamento = 86 Then

                    If .Item("51B").Capturado = True Then
                        ValorNumerador0090 = .Item("51B").Cap1
                    Else
                        GRAVADO = .Item("30").Total - .Item("EX30").Total
                        ' Spreads the annual taxable amount over 30 days. GRAVADO 3650 gives
                        ' CAL137C 300.
                        CAL137C = GRAVADO / 365 * DIAS
                        IMPGRAVSUMA = varSueldo + CAL137C
                        cls_isptB.CalculoReglamento113SinSubsEmp_(IMPGRAVSUMA)
                        ' The extra tax caused by the added 300. If the tax on 9300 is 860 and on
                        ' 9000 is 800, CAL137G is 60. IMPGRAV is then 0.2, and the part is 3650 *
                        ' 0.2 = 730.
                        CAL137G = cls_isptB.ISPT - cls_isptA.ISPT
                        ' Guards the division when the taxable amount is zero.
                        If CAL137C <> 0 Then
                            IMPGRAV = CAL137G / CAL137C
                            ValorNumerador0090 = GRAVADO * IMPGRAV
                        Else
                            ValorNumerador0090 = 0
                        End If


                        ' Cancels this part when 890Z or 590Z is captured and either has a nonzero
                        ' Cap1. Those totals are written by d_51D_AjusteAnualIspt.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And _
                            (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            ValorNumerador0090 = 0
                        End If

                    End If


                Else
                    ValorNumerador0090 = 0
                End If

                If .Item("21").Reglamento = 86 Then

                    ' Same marginal-rate method as for concept 30, without a captured 51B check,
                    ' using the amount of 21 minus its exempt part EX21.
                    GRAVADO = .Item("21").Total - .Item("EX21").Total
                    CAL137C = GRAVADO / 365 * DIAS
                    IMPGRAVSUMA = varSueldo + CAL137C
                    cls_isptC.CalculoReglamento113SinSubsEmp_(IMPGRAVSUMA)
                    CAL137G = cls_isptC.ISPT - cls_isptA.ISPT
                    If CAL137C <> 0 Then
                        IMPGRAV = CAL137G / CAL137C
                        ValorNumerador0108 = GRAVADO * IMPGRAV
                    Else
                        ValorNumerador0108 = 0
                    End If

                Else
                    ValorNumerador0108 = 0
                End If

                If .Item("29").Reglamento = 86 Then

                    ' For concept 29 the whole Total is treated as taxable; no exempt amount is
                    ' subtracted.
                    GRAVADO = .Item("29").Total
                    CAL137C = GRAVADO / 365 * DIAS
                    IMPGRAVSUMA = varSueldo + CAL137C
                    cls_isptC.CalculoReglamento113SinSubsEmp_(IMPGRAVSUMA)
                    CAL137G = cls_isptC.ISPT - cls_isptA.ISPT
                    If CAL137C <> 0 Then
                        IMPGRAV = CAL137G / CAL137C
                        ValorNumerador0109 = GRAVADO * IMPGRAV
                    Else
                        ValorNumerador0109 = 0
                    End If

                Else
                    ValorNumerador0109 = 0
                End If

                ' A captured 51B takes Cap1 only; Cap2 and Cap3 are ignored here.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = ValorNumerador0090 + ValorNumerador0108 + ValorNumerador0109
                    ' A negative sum, possible when a part's tax difference is negative, is
                    ' floored to zero.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

                ' In a period that is IsEspecial but not IsEspecial2, this clears the results of
                ' d_51_ISPT_SA_. Those results are IMP1, CRED, 51 and 51A; SUBS and SUBN are not
                ' cleared. This function must therefore run after that one for the clearing to
                ' stick.
                If mPERIODO.IsEspecial And (Not mPERIODO.IsEspecial2) Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0

                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA_CV.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51C either from captured values or from PGR3 times the effective monthly tax rate on
    ''' salary alone. A negative result goes to concept 800 as a positive amount.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim varDias As Integer
        Dim varSueldo As Double
        Dim varResultadoAntes1 As Double = 0
        Dim varResultadoAntes2 As Double
        Dim varIsptSobreISRMEnsual1 As New CLS_IMPUESTOS
        Try
            ' varConcepto51C is taken from the collection once, and the changes made through it
            ' are seen by later functions.
            Dim varConcepto51C As CLS_CONCEPTO = mCONCEPTOS("51C")


            ' Captured values are checked in order Cap1, Cap2, Cap3. If all are zero, 51C is set
            ' to zero rather than calculated.
            If varConcepto51C.Capturado = True Then
                If varConcepto51C.Cap1 <> 0 Then
                    varConcepto51C.Total = varConcepto51C.Cap1
                ElseIf varConcepto51C.Cap2 <> 0 Then
                    varConcepto51C.Total = varConcepto51C.Cap2
                ElseIf varConcepto51C.Cap3 <> 0 Then
                    varConcepto51C.Total = varConcepto51C.Cap3
                Else
                    varConcepto51C.Total = 0
                End If

            Else
                ' The month length comes from the period start date, so February periods use 28 or
                ' 29 days and others use 30 or 31.
                varDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPERIODO.FechaInicial))
                varSueldo = mTRABAJADOR.SueldoDiario * varDias

                varIsptSobreISRMEnsual1.CalculoReglamento113SinSubsEmp_(varSueldo)
                ' Example: SueldoDiario 300 in a 31-day month gives 9300. A tax of 900 gives a
                ' rate of 0.0968, so PGR3 2000 yields 193.5. A SueldoDiario of zero gives a
                ' rate of zero.
                varResultadoAntes1 = If(varSueldo <> 0, varIsptSobreISRMEnsual1.ISPT / varSueldo, 0)

                varResultadoAntes2 = mCONCEPTOS("PGR3").Total * varResultadoAntes1

                ' A negative amount, possible when PGR3 is negative, overwrites the 800 Total with
                ' its positive value and leaves 51C at zero.
                If varResultadoAntes2 < 0 Then
                    mCONCEPTOS("800").Total = varResultadoAntes2 * -1
                    varConcepto51C.Total = 0

                Else
                    varConcepto51C.Total = varResultadoAntes2

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D amount into 890Z when negative (as a positive value) or into 590Z when
    ''' positive. It then clears 51D so the amount is not applied again.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The local variable holds concept 51D despite its name.
            Dim con51A As CLS_CONCEPTO = mCONCEPTOS("51D")

            If con51A.Capturado = True Then
                If con51A.Cap1 <> 0 Then

                    ' Example: Cap1 -250 sets 890Z to 250. Cap1 400 sets 590Z to 400. Only Cap1 is
                    ' looked at; Cap2 and Cap3 are dropped by the clearing below.
                    If con51A.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = con51A.Cap1 * -1
                    ElseIf con51A.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = con51A.Cap1
                    End If

                End If

                ' Resetting the captured fields and Capturado means a second pass leaves 890Z and
                ' 590Z untouched. It also means d_51D_ISR_AJUSTE_ANUAL_ finds nothing captured
                ' afterward.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0

                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces the 51B Total with the first nonzero captured value. If none is set, the Total
    ''' already computed stays, and Capturado is not checked.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Sets 51C from a captured Cap1, or otherwise takes installments from the pending 51C balances
    ''' in mSALDOS.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            Dim varSaldo As Double
            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balances collection, 51C keeps whatever Total it already had.
                If Not mSALDOS Is Nothing Then
                    For Each v As CLS_SALDOS In mSALDOS
                        If v.ClaveConcepto = "51C" Then
                            ' Example: Saldo 500 and Descuento 200 add 200 to the Total and leave
                            ' a balance of 300. Saldo 150 and Descuento 200 add the remaining 150
                            ' and leave 0.
                            varSaldo = v.Saldo - v.Descuento
                            ' The Total accumulates across matching rows and onto any earlier
                            ' value, while Saldo keeps only the last matching row's remainder.
                            mCONCEPTOS("51C").Total += IIf(varSaldo > 0, v.Descuento, v.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(varSaldo > 0, varSaldo, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces the 51E Total with the first nonzero of Cap1, Cap2, Cap3 and otherwise leaves it
    ''' unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the captured Cap1 as the 51B Total when Capturado is set. Otherwise it leaves the Total
    ''' as it was.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1

                End If
                ' Exento and Gravado are cleared whether or not a value was captured. This keeps
                ' the same pattern as the 51C, 51D, 51E, 51H, 51I, 51J and 51F functions below.
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-clear pattern applied to 51C, using Cap1 only.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51C").Capturado = True Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-clear pattern for 51D. After d_51D_AjusteAnualIspt has run, Capturado is
    ''' already false, so only the clearing takes effect.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51D").Capturado = True Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-and-clear pattern applied to 51E, using Cap1 only.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51E").Capturado = True Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim value As Double
                ' Always 10 percent of the 01A Total, with no captured override. For example,
                ' 10000 gives 1000.
                value = .Item("01A").Total * 0.1
                .Item("51G").Total = value

            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-and-clear pattern applied to 51H, using Cap1 only.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51H").Capturado = True Then
                    .Item("51H").Total = .Item("51H").Cap1

                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-and-clear pattern applied to 51I, using Cap1 only.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51I").Capturado = True Then
                    .Item("51I").Total = .Item("51I").Cap1

                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("51J").Capturado = True Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Stored as a negative amount: 01A 10000 gives -1600.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("51F").Capturado = True Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign reversed, so the -1600 above gives 1066.67.
                    ' It reads whatever 51J holds when called, so the result depends on 51J having
                    ' been set first.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
