' Computes the tax-withholding deduction concepts of one worker's payroll run by reading and
' rewriting the Total of items in a concept collection keyed by string codes. The main routine
' projects the period's taxable pay to a month, reads three tax-table rows for that amount, and
' derives tax, subsidy and credit before splitting the net into "51" or "51A". Other routines work
' out the marginal tax on extra payments, draw a balance down from saldos, or derive honorarium
' withholdings from "01A". Captured values Cap1, Cap2 and Cap3 replace computed totals, first
' nonzero wins. Some routines read totals that others write, so call order changes results. Errors
' are caught and shown in a message box, leaving any totals already written in place.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.Clases

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CRYSTAL_CIS_506
        Implements I_FORMULARIO

        ''' <summary>
        ''' Projects taxable pay to a month, computes monthly tax, subsidy and credit from table
        ''' rows, pro-rates each back to the days worked, then nets them into "51" (amount to
        ''' withhold) or "51A" (negative balance).
        ''' </summary>
        Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Dim clsTrabajador As CLS_TRABAJADORc
            Try
                clsTrabajador = mTRABAJADOR
                With mCONCEPTOS
                    Dim TotalGravado As Double
                    Dim LimiteInferior As Double
                    Dim CuotaFija As Double
                    Dim Excedente As Double
                    Dim ISPT As Double
                    Dim LimiteInferior2 As Double
                    Dim CuotaFija2 As Double
                    Dim Excedente2 As Double
                    Dim Subsidio As Double
                    Dim TablaImpuestos As CLS_TABLAS_IMPUESTOS
                    Dim VDiasDelPeriodo As Double = gPARAMS02.DiasProyecta
                    ' The parameter value read above is replaced by a fixed 30.4166, so both the
                    ' monthly projection and the pro-rating back to days scale by this constant.
                    VDiasDelPeriodo = 30.4166
                    Dim DiasTrabajados As Double

                    ' Days worked are the totals of "DNOM" plus "DPEND"; when both are zero, every
                    ' pro-rated amount below comes out zero.
                    DiasTrabajados = .Item("DNOM").Total + .Item("DPEND").Total
                    ' Example: PGR1 3000 over 15 days gives 3000 / 15 * 30.4166 = 6083.32; the
                    ' zero-days guard keeps the division from running.
                    TotalGravado = If(DiasTrabajados <> 0, (.Item("PGR1").Total / DiasTrabajados) * VDiasDelPeriodo, 0)

                    ' The first nonzero capture is written into the "PGR1" item itself, so later
                    ' routines also see the captured amount, and the projection is redone with it.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        TotalGravado = If(DiasTrabajados <> 0, (.Item("PGR1").Total / DiasTrabajados) * VDiasDelPeriodo, 0)
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        TotalGravado = If(DiasTrabajados <> 0, (.Item("PGR1").Total / DiasTrabajados) * VDiasDelPeriodo, 0)
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        TotalGravado = If(DiasTrabajados <> 0, (.Item("PGR1").Total / DiasTrabajados) * VDiasDelPeriodo, 0)
                    End If

                    ' All three rows are looked up with the same projected amount: the first
                    ' supplies the tax, the second the subsidy rate and quota, the third only the
                    ' credit quota.
                    TablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalGravado)
                    Dim TablaImpuestos514 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalGravado)
                    Dim TablaImpuestos515 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalGravado)

                    LimiteInferior = TablaImpuestos.LimiteInferior
                    CuotaFija = TablaImpuestos.CuotaFija
                    ' Excedente holds a percentage. Example: 6083.32 with lower limit 5000, rate
                    ' 10 and fixed quota 300 gives 1083.32 * 0.10 + 300 = 408.33.
                    Excedente = CDbl(TablaImpuestos.Excedente) / 100
                    ISPT = ((TotalGravado - LimiteInferior) * Excedente) + CuotaFija

                    ' Monthly tax is scaled back to the days worked: 408.33 / 30.4166 * 15 =
                    ' 201.37.
                    .Item("IMP1").Total = (ISPT / VDiasDelPeriodo) * DiasTrabajados

                    ' The tax override applies only when the item is flagged as captured, unlike
                    ' "PGR1" and "CRED", which take a nonzero capture without checking the flag.
                    If .Item("IMP1").Capturado Then

                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    LimiteInferior2 = TablaImpuestos514.LimiteInferior
                    CuotaFija2 = TablaImpuestos514.CuotaFija
                    Excedente2 = TablaImpuestos514.Excedente / 100
                    ' The part above the second row's lower limit is multiplied by both the tax
                    ' rate and the second row's rate, the second quota is added, and the sum is
                    ' scaled by the parameter factor.
                    Subsidio = (((TotalGravado - LimiteInferior2) * Excedente * Excedente2) + CuotaFija2) * gPARAMS02.FactorSubcidio

                    .Item("SUBS").Total = (Subsidio / VDiasDelPeriodo) * DiasTrabajados
                    ' "SUBN" gets the unscaled subsidy amount minus the scaled one, pro-rated the
                    ' same way; a factor of 1 leaves it at zero.
                    .Item("SUBN").Total = ((((TotalGravado - LimiteInferior2) * Excedente * Excedente2) + CuotaFija2) - Subsidio) / VDiasDelPeriodo * DiasTrabajados

                    Dim Credito As Double
                    ' Credit has no marginal part; only the third row's fixed quota is pro-rated.
                    Credito = TablaImpuestos515.CuotaFija
                    .Item("CRED").Total = (Credito / VDiasDelPeriodo) * DiasTrabajados

                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' The net uses the totals after every override above, so a captured tax or
                    ' credit changes the split.
                    Dim Subsidio1 = CDbl(.Item("IMP1").Total) - (CDbl(.Item("SUBS").Total) + CDbl(.Item("CRED").Total))

                    ' Example: tax 201.37, subsidy 50 and credit 180 give -28.63, which goes to
                    ' "51A" as a negative value while "51" is zero; a net of exactly zero also
                    ' takes the else branch.
                    If Subsidio1 > 0 Then
                        .Item("51").Total = Subsidio1
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = Subsidio1
                    End If


                    ' "51" is replaced only when flagged as captured, while "51A" below takes any
                    ' nonzero capture, even when the split put a positive amount into "51".
                    If .Item("51").Capturado Then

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
                ' The worker key is set before any other step in the Try, so the message can name
                ' the worker even when the failure comes from the concepts.
                MessageBox.Show("d_51_ISPT_SA_ (" + clsTrabajador.Clave.Trim() + "): " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Finds the tax on extra payments "30", "21" and "29" by a marginal method: a 30-day share
        ''' of each annual amount is added to a 30-day salary, the extra tax per peso of that share
        ''' becomes a factor, and the whole payment is multiplied by it; the sum goes to "51B".
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim SueldoBaseISR As Double
            Dim SueldoBase30ISR As Double
            Dim SueldoBase21ISR As Double
            Dim SueldoBase29ISR As Double
            Dim SueldoBaseOtrosISR As Double
            Dim CalculoImpuesto As New CLS_IMPUESTOS
            Dim CalculoImpuesto1 As New CLS_IMPUESTOS
            Dim CalculoImpuesto2 As New CLS_IMPUESTOS
            Try
                With mCONCEPTOS

                    Dim DiasTrabajados As Integer

                    SueldoBase29ISR = 0
                    SueldoBase30ISR = 0
                    SueldoBase21ISR = 0
                    SueldoBaseOtrosISR = 0

                    ' A fixed 30-day month is used whatever the period length, so the base is the
                    ' daily salary times 30.
                    DiasTrabajados = 30
                    SueldoBaseISR = mTRABAJADOR.SueldoDiario * DiasTrabajados

                    ' The baseline tax on salary alone stays in its own instance, so its ISPT can
                    ' be subtracted after each separate calculation with the extra amount added.
                    CalculoImpuesto.CalculoReglamento113SinSubsEmp_(SueldoBaseISR)

                    If .Item("30").Reglamento = 86 Then

                        If .Item("51B").Capturado Then
                            ' When "51B" is captured, its Cap1 stands in for the "30" portion and
                            ' no computation is done.
                            SueldoBase30ISR = .Item("51B").Cap1
                        Else
                            Dim Base30 As Double
                            Dim Base30Diaria As Double
                            Dim SueldoBase30 As Double

                            Dim Diferencia As Double
                            Dim Factor As Double

                            ' Example: daily salary 300 gives a base of 9000; taxable 30 of 7300
                            ' gives 7300 / 365 * 30 = 600, so the base becomes 9600, and a tax
                            ' difference of 120 gives factor 0.2 and 7300 * 0.2 = 1460.
                            Base30 = .Item("30").Total - .Item("EX30").Total
                            Base30Diaria = Base30 / 365 * DiasTrabajados
                            SueldoBase30 = SueldoBaseISR + Base30Diaria

                            CalculoImpuesto1.CalculoReglamento113SinSubsEmp_(SueldoBase30)

                            Diferencia = CalculoImpuesto1.ISPT - CalculoImpuesto.ISPT

                            ' With no taxable amount the factor would divide by zero, so the
                            ' portion is set to zero instead.
                            If Base30Diaria <> 0 Then
                                Factor = Diferencia / Base30Diaria
                                SueldoBase30ISR = Base30 * Factor
                            Else
                                SueldoBase30ISR = 0
                            End If

                            ' A nonzero Cap1 on either "890Z" or "590Z", with either one flagged
                            ' as captured, drops the "30" portion to zero.
                            If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                                SueldoBase30ISR = 0
                            End If
                        End If
                    Else
                        SueldoBase30ISR = 0
                    End If

                    If .Item("21").Reglamento = 86 Then
                        Dim Base21 As Double
                        Dim Base21Diaria As Double
                        Dim SueldoBase21 As Double

                        Dim Diferencia As Double
                        Dim Factor As Double

                        Base21 = .Item("21").Total - .Item("EX21").Total
                        Base21Diaria = Base21 / 365 * DiasTrabajados
                        SueldoBase21 = SueldoBaseISR + Base21Diaria
                        ' The second tax instance is reused for "21" and then "29"; each ISPT is
                        ' read right after its own calculation, so the reuse does not mix results.
                        CalculoImpuesto2.CalculoReglamento113SinSubsEmp_(SueldoBase21)

                        Diferencia = CalculoImpuesto2.ISPT - CalculoImpuesto.ISPT
                        If Base21Diaria <> 0 Then
                            Factor = Diferencia / Base21Diaria
                            SueldoBase21ISR = Base21 * Factor
                        Else
                            SueldoBase21ISR = 0
                        End If
                    Else
                        SueldoBase21ISR = 0
                    End If

                    If .Item("29").Reglamento = 86 Then
                        Dim Base29 As Double
                        Dim Base29Diaria As Double
                        Dim SueldoBase29 As Double

                        Dim Diferencia As Double
                        Dim Factor As Double

                        ' Unlike "30" and "21", no exempt amount is subtracted from "29" before
                        ' the marginal calculation.
                        Base29 = .Item("29").Total
                        Base29Diaria = Base29 / 365 * DiasTrabajados
                        SueldoBase29 = SueldoBaseISR + Base29Diaria
                        CalculoImpuesto2.CalculoReglamento113SinSubsEmp_(SueldoBase29)

                        Diferencia = CalculoImpuesto2.ISPT - CalculoImpuesto.ISPT
                        If Base29Diaria <> 0 Then
                            Factor = Diferencia / Base29Diaria
                            SueldoBase29ISR = Base29 * Factor
                        Else
                            SueldoBase29ISR = 0
                        End If
                    Else
                        SueldoBase29ISR = 0
                    End If

                    If .Item("51B").Capturado Then
                        .Item("51B").Total = .Item("51B").Cap1
                    Else
                        ' SueldoBaseOtrosISR stays at zero here, so only the three portions add
                        ' up; a negative sum is clamped to zero.
                        .Item("51B").Total = SueldoBase30ISR + SueldoBase21ISR + SueldoBase29ISR + SueldoBaseOtrosISR
                        If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                    End If

                    ' These totals are written by d_51_ISPT_SA_, so clearing them in special
                    ' periods only holds if this routine runs after it.
                    If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                        .Item("51A").Total = 0
                        .Item("51").Total = 0
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("CLS_CRYSTAL_CIS_506.d__REGLAMENTO_86_ : " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Puts into "51C" the tax on "PGR3" at the effective rate of a month's salary, unless a
        ''' capture gives the amount.
        ''' </summary>
        Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
            Dim DiasMes As Integer
            Dim TasaISR As Double = 0
            Dim PGR3 As Double
            Dim CalculoImpuesto As New CLS_IMPUESTOS
            Try
                With mCONCEPTOS.Item("51C")

                    ' A captured item with all three captures at zero ends with a total of zero,
                    ' not the computed amount.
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
                        ' The month length comes from the period's start date, so the base changes
                        ' with 28, 29, 30 or 31 days.
                        DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim BaseCalculo As Double
                        BaseCalculo = mTRABAJADOR.SueldoDiario * DiasMes

                        CalculoImpuesto.CalculoReglamento113SinSubsEmp_(BaseCalculo)

                        ' Example: daily salary 300 over 31 days gives 9300; tax of 930 gives rate
                        ' 0.10, and "PGR3" of 2000 yields 200.
                        TasaISR = CalculoImpuesto.ISPT / BaseCalculo
                        PGR3 = mCONCEPTOS.Item("PGR3").Total * TasaISR

                        ' A negative result is moved as a positive amount to "800" and "51C" is
                        ' left at zero; otherwise "800" is not touched.
                        If PGR3 < 0 Then
                            mCONCEPTOS.Item("800").Total = PGR3 * -1
                            .Total = 0
                        Else
                            .Total = PGR3
                        End If
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Turns a captured "51D" amount into "890Z" (negative Cap1, stored as its absolute value)
        ''' or "590Z" (positive Cap1), then clears the capture so the item no longer carries it.
        ''' </summary>
        Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                        ' After this reset, d_51D_ISR_AJUSTE_ANUAL_ sees "51D" as not captured if
                        ' it runs later, and the item's total stays zero.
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
        ''' Sets "51B" from its first nonzero capture without checking the captured flag; with no
        ''' capture the existing total is left as is.
        ''' </summary>
        Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' When "51C" is captured, its Cap1 (or zero) is the total; otherwise each saldo row keyed
        ''' "51C" takes its installment from the balance.
        ''' </summary>
        Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                If mCONCEPTOS.Item("51C").Capturado Then
                    If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                        mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                    Else
                        mCONCEPTOS.Item("51C").Total = 0
                    End If
                Else
                    If mSALDOS IsNot Nothing Then
                        Dim DifSaldo As Double
                        For Each dr As CLS_SALDOS In mSALDOS
                            If dr.ClaveConcepto = "51C" Then
                                ' Example: saldo 500 with installment 200 adds 200 and leaves 300;
                                ' saldo 150 with installment 200 adds only 150 and leaves 0.
                                DifSaldo = dr.Saldo - dr.Descuento
                                ' The amount is added to the existing total, so several matching
                                ' rows add up, while Saldo keeps only the remainder of the last
                                ' matching row.
                                mCONCEPTOS.Item("51C").Total += IIf(DifSaldo > 0, dr.Descuento, dr.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(DifSaldo > 0, DifSaldo, 0)
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sets "51E" from its first nonzero capture without checking the flag; with none, the
        ''' total is unchanged.
        ''' </summary>
        Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

#Region "Importado de 512"

        ''' <summary>
        ''' As in the other routines of this region with the same shape, only Cap1 of a captured
        ''' item becomes its total, other captures are ignored, and exempt and taxed amounts are
        ''' always zeroed.
        ''' </summary>
        Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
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

        ''' <summary>
        ''' Same pattern for "51C"; a non-captured item keeps the total it already had, such as one
        ''' set by the saldo routine.
        ''' </summary>
        Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        ''' Same pattern for "51D"; if d_51D_AjusteAnualIspt ran first, the capture is already
        ''' cleared and nothing is copied.
        ''' </summary>
        Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        ''' Same pattern for "51E"; only Cap1 is used, unlike d_51E_ComplementoSubsidioEmpleo, which
        ''' falls back to Cap2 and Cap3.
        ''' </summary>
        Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

        Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    Dim IsrHonorarios As Double
                    ' Always ten percent of "01A" with no capture check. Example: 10000 gives
                    ' 1000.
                    IsrHonorarios = .Item("01A").Total * 0.1
                    .Item("51G").Total = IsrHonorarios
                End With
            Catch ex As Exception
                MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for "51H": captured Cap1 becomes the total, exempt and taxed are zeroed.
        ''' </summary>
        Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        ''' Same pattern for "51I": captured Cap1 becomes the total, exempt and taxed are zeroed.
        ''' </summary>
        Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

        Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("51J").Capturado Then
                        .Item("51J").Total = .Item("51J").Cap1
                    Else
                        ' Stored as a negative sixteen percent of "01A". Example: 10000 gives
                        ' -1600.
                        .Item("51J").Total = CDbl(.Item("01A").Total) * 0.16 * -1
                    End If
                    .Item("51J").Exento = 0
                    .Item("51J").Gravado = 0
                End With
            Catch ex As Exception
                MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
            End Try
        End Function

        Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    If .Item("51F").Capturado Then
                        .Item("51F").Total = .Item("51F").Cap1
                    Else
                        ' Two thirds of "51J" with the sign flipped, so a "51J" of -1600 gives
                        ' 1066.67; it reads the current "51J" total, so
                        ' d_51J_IVA_CAUSADO_HONORARIOS_ has to run first for this run's value.
                        .Item("51F").Total = CDbl(.Item("51J").Total) / 3 * 2 * -1
                    End If
                    .Item("51F").Exento = 0
                    .Item("51F").Gravado = 0
                End With
            Catch ex As Exception
                MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
            End Try
        End Function

#End Region

    End Class
End Namespace
