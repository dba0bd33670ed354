' Computes payroll deduction concepts 51 to 55 for one worker and one period by reading and
' rewriting the Total and Saldo fields of the concept collection, which every method here shares
' as both input and output. Computed amounts come from other concepts' totals, the global
' parameters in MOD_GLOBAL.gPARAMS02, tax tables and the dbPORCIMSS rate table, while the capture
' fields Cap1, Cap2 and Cap3 can replace a computed result. Call order matters:
' d_55_PENSION_ALIMENTICIA_ reads the current totals of 51, 51A and 52, and the special-period
' zeroing in d_51x_REGLAMENTO_86_ only holds if d_51_ISPT_SA_ does not run after it. None of these
' functions returns a value, and each one catches any exception, shows it in a message box and
' returns, keeping whatever it had already written.
Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the period's taxable amount (PGR1) to a monthly figure, computes tax, subsidy and
    ''' credit on that figure from three tables, and scales each result back to the period's days.
    ''' It then nets them into 51 when positive or 51A when not.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim DiasMensual As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
            DiasMensual = 30.4166

            Dim dnom_dpend As Double
            ' If DNOM + DPEND is zero, the projection is taken as 0 so no infinite or NaN value
            ' reaches the tax concepts.
            dnom_dpend = CONC("DNOM").Total + CONC("DPEND").Total
            ' Divides PGR1 by the paid days and multiplies by the monthly day factor. For example,
            ' PGR1 3000 over DNOM+DPEND 15 gives 200 a day, and 200 × 30.4166 = 6083.32.
            Dim TOTAL_ANUAL = CONC("PGR1").Total / dnom_dpend * DiasMensual
            ' The first nonzero capture field, checked in the order Cap1, Cap2, Cap3, replaces
            ' PGR1's Total even when PGR1 is not flagged as captured. Later readers of PGR1
            ' therefore see the captured amount, and the projection is recomputed from it.
            If CONC("PGR1").Cap1 <> 0 Then
                CONC("PGR1").Total = CONC("PGR1").Cap1
                TOTAL_ANUAL = CONC("PGR1").Total / dnom_dpend * DiasMensual
            ElseIf CONC("PGR1").Cap2 <> 0 Then
                CONC("PGR1").Total = CONC("PGR1").Cap2
                TOTAL_ANUAL = CONC("PGR1").Total / dnom_dpend * DiasMensual
            ElseIf CONC("PGR1").Cap3 <> 0 Then
                CONC("PGR1").Total = CONC("PGR1").Cap3
                TOTAL_ANUAL = CONC("PGR1").Total / dnom_dpend * DiasMensual
            End If
            If dnom_dpend = 0 Then TOTAL_ANUAL = 0

            ' Each table row is picked by the projected monthly amount, so all three lookups must
            ' use the same TOTAL_ANUAL.
            Dim TablaIsptMensual As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TOTAL_ANUAL)
            Dim TablaSubsidioMensual As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TOTAL_ANUAL)
            Dim TablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TOTAL_ANUAL)

            Dim IsptLimiteInferior As Double = TablaIsptMensual.LimiteInferior
            Dim IsptCuotaFija As Double = TablaIsptMensual.CuotaFija
            ' Excedente is stored as a percentage, so 10 becomes a rate of 0.10.
            Dim IsptTasa As Double = TablaIsptMensual.Excedente / 100

            ' With a row of LimiteInferior 5000, CuotaFija 300 and Excedente 10, the projection
            ' 6083.32 gives 1083.32 × 0.10 + 300 = 408.33.
            Dim ISPT_ANUAL As Double = ((TOTAL_ANUAL - IsptLimiteInferior) * IsptTasa) + IsptCuotaFija
            ' Turns the monthly tax back into the period's share: 408.33 / 30.4166 × 15 ≈ 201.37.
            CONC("IMP1").Total = (ISPT_ANUAL / DiasMensual * dnom_dpend)

            ' IMP1 is overridden only when it is flagged as captured. PGR1 and CRED are overridden
            ' whenever any capture field is nonzero.
            If CONC("IMP1").Capturado Then
                If CONC("IMP1").Cap1 <> 0 Then
                    CONC("IMP1").Total = CONC("IMP1").Cap1
                ElseIf CONC("IMP1").Cap2 <> 0 Then
                    CONC("IMP1").Total = CONC("IMP1").Cap2
                ElseIf CONC("IMP1").Cap3 <> 0 Then
                    CONC("IMP1").Total = CONC("IMP1").Cap3
                End If
            End If

            Dim SubsidioLimiteInferior As Double = TablaSubsidioMensual.LimiteInferior
            Dim SubsidioCuotaFija As Double = TablaSubsidioMensual.CuotaFija
            Dim SubsidioTasa As Double = TablaSubsidioMensual.Excedente / 100
            ' The subsidy excess is multiplied by both the tax rate and the subsidy table rate.
            ' FactorSubcidio then takes a share of the whole subsidy for SUBS.
            Dim SUBSIDIO_ANUAL As Double = (((TOTAL_ANUAL - SubsidioLimiteInferior) * IsptTasa * SubsidioTasa) + SubsidioCuotaFija) * MOD_GLOBAL.gPARAMS02.FactorSubcidio
            ' SUBN is the remainder, base × (1 − FactorSubcidio). A base of 100 with a factor of
            ' 0.6 gives 60 to SUBS and 40 to SUBN.
            Dim SUBSIDIO_ANUAL_NORMAL As Double = (((TOTAL_ANUAL - SubsidioLimiteInferior) * IsptTasa * SubsidioTasa) + SubsidioCuotaFija - SUBSIDIO_ANUAL)
            CONC("SUBS").Total = (SUBSIDIO_ANUAL / DiasMensual * dnom_dpend)
            CONC("SUBN").Total = (SUBSIDIO_ANUAL_NORMAL / DiasMensual * dnom_dpend)

            Dim CreditoMonto As Double = TablaCredito.CuotaFija
            ' Only the credit row's CuotaFija is used, prorated by the same days as the tax.
            CONC("CRED").Total = (CreditoMonto / DiasMensual * dnom_dpend)

            If CONC("CRED").Cap1 <> 0 Then
                CONC("CRED").Total = CONC("CRED").Cap1
            ElseIf CONC("CRED").Cap2 <> 0 Then
                CONC("CRED").Total = CONC("CRED").Cap2
            ElseIf CONC("CRED").Cap3 <> 0 Then
                CONC("CRED").Total = CONC("CRED").Cap3
            End If

            ' A net of 201.37 − (150 + 80) = −28.63 goes to 51A as a negative amount and leaves 51
            ' at 0. A positive net goes to 51, and 51A is set to 0.
            Dim ISPT_NETO As Double = CONC("IMP1").Total - (CONC("SUBS").Total + CONC("CRED").Total)
            If ISPT_NETO > 0 Then
                CONC("51").Total = ISPT_NETO
                CONC("51A").Total = 0
            Else
                CONC("51").Total = 0
                CONC("51A").Total = ISPT_NETO
            End If

            ' A captured 51 replaces the net only when the capture flag is set. 51A below is
            ' replaced by any nonzero capture field regardless of the flag.
            If CONC("51").Capturado Then
                If CONC("51").Cap1 <> 0 Then
                    CONC("51").Total = CONC("51").Cap1
                ElseIf CONC("51").Cap2 <> 0 Then
                    CONC("51").Total = CONC("51").Cap2
                ElseIf CONC("51").Cap3 <> 0 Then
                    CONC("51").Total = CONC("51").Cap3
                End If
            End If

            If CONC("51A").Cap1 <> 0 Then
                CONC("51A").Total = CONC("51A").Cap1       'Saldo Credito
            ElseIf CONC("51A").Cap2 <> 0 Then
                CONC("51A").Total = CONC("51A").Cap2       'Saldo Credito
            ElseIf CONC("51A").Cap3 <> 0 Then
                CONC("51A").Total = CONC("51A").Cap3       'Saldo Credito
            End If
        Catch ex As Exception
            ' The worker's key identifies which employee failed. The concepts already written
            ' above keep their values.
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes a proportional tax for the taxable parts of concepts 30 and 21 when their
    ''' Reglamento is 86. Each part is taxed at the rate given by how much that part's 30-day slice,
    ''' added to a 30-day salary, raises the tax. The sum is stored in 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpuestosTrimestre As New CLS_IMPUESTOS
        Dim ImpuestosBaseMensual30_SAE As New CLS_IMPUESTOS
        Dim ImpuestosBaseMensual21_SAE As New CLS_IMPUESTOS
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIAS As Integer = 30

            Dim BaseGravable30 As Double
            Dim BaseGravableTrimestral30 As Double
            Dim BaseGravableAnual30 As Double
            Dim IsptAnual30 As Double
            Dim IsptProporcional30 As Double
            Dim Isptx30 As Double

            Dim BaseGravable21 As Double
            Dim BaseGravableTrimestral21 As Double
            Dim BaseGravableAnual21 As Double
            Dim IsptAnual21 As Double
            Dim IsptProporcional21 As Double
            Dim Isptx21 As Double

            ' Thirty days of the daily salary serve as the base whose tax is subtracted from both
            ' calculations below.
            Dim SueldoMensual As Double = mTRABAJADOR.SueldoDiario * DIAS

            ' Baseline tax on the salary alone, computed once and shared by the concept 30 and
            ' concept 21 branches.
            ImpuestosTrimestre.CalculoReglamento113SinSubsEmp_(SueldoMensual)
            '86

            If CONC("30").Reglamento = 86 Then

                ' A captured 51B takes priority through its Cap1. Next comes a captured 51D whose
                ' Cap3 is 1, which is the same marker d_51D_AjusteAnualIspt uses to set 51D to
                ' 0.01. A captured 51D with any other Cap3 leaves Isptx30 at 0.
                If CONC("51B").Capturado Then
                    Isptx30 = CONC("51B").Cap1
                ElseIf CONC("51D").Capturado Then
                    If CONC("51D").Cap3 = 1 Then
                        Isptx30 = CONC("51D").Cap1
                    End If
                Else
                    ' Example: a taxable 3650 gives 3650 / 365 × 30 = 300. With a daily salary of
                    ' 500 the salary base is 15000, so the tax on 15300 is compared with the tax
                    ' on 15000. A difference of 30 gives a rate of 30 / 300 = 0.1 and Isptx30 =
                    ' 3650 × 0.1 = 365.
                    BaseGravable30 = CONC("30").Total - CONC("EX30").Total
                    BaseGravableTrimestral30 = BaseGravable30 / 365 * DIAS
                    BaseGravableAnual30 = SueldoMensual + BaseGravableTrimestral30
                    ImpuestosBaseMensual30_SAE.CalculoReglamento113SinSubsEmp_(BaseGravableAnual30)
                    IsptAnual30 = ImpuestosBaseMensual30_SAE.ISPT - ImpuestosTrimestre.ISPT
                    ' A zero slice, meaning concept 30 is fully exempt or zero, would divide by
                    ' zero, so the tax is taken as 0 instead.
                    If BaseGravableTrimestral30 <> 0 Then
                        IsptProporcional30 = IsptAnual30 / BaseGravableTrimestral30
                        Isptx30 = BaseGravable30 * IsptProporcional30
                    Else
                        Isptx30 = 0
                    End If
                End If
            Else
                Isptx30 = 0
            End If

            '21
            If CONC("21").Reglamento = 86 Then
                ' Concept 21 follows the same steps as concept 30, but no capture field can
                ' override it.
                BaseGravable21 = CONC("21").Total - CONC("EX21").Total


                BaseGravableTrimestral21 = BaseGravable21 / 365 * DIAS
                BaseGravableAnual21 = SueldoMensual + BaseGravableTrimestral21
                ImpuestosBaseMensual21_SAE.CalculoReglamento113SinSubsEmp_(BaseGravableAnual21)
                IsptAnual21 = ImpuestosBaseMensual21_SAE.ISPT - ImpuestosTrimestre.ISPT
                If BaseGravableTrimestral21 <> 0 Then
                    IsptProporcional21 = IsptAnual21 / BaseGravableTrimestral21
                    Isptx21 = BaseGravable21 * IsptProporcional21
                Else
                    Isptx21 = 0
                End If
            Else
                Isptx21 = 0

            End If


            ' This replaces any earlier 51B Total. d_51B_AJUSTE_ISPT_ can still replace it with a
            ' nonzero capture field.
            CONC("51B").Total = Isptx30 + Isptx21

            ' In a period that is IsEspecial but not IsEspecial2, the regular tax, credit and net
            ' concepts are cleared, so only 51B carries tax.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then

                CONC("51A").Total = 0
                CONC("51").Total = 0
                CONC("IMP1").Total = 0
                CONC("CRED").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_IXRALIO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets 51C from a captured amount or, otherwise, from PGR3 at the average tax rate of a full
    ''' month's salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim TasaPromedio As Double = 0
        Dim ImpuestoTrimestre As New CLS_IMPUESTOS
        Try
            Dim CONC51C As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' A captured 51C with all three capture fields at zero is forced to 0, not left at its
            ' previous Total.
            If CONC51C.Capturado Then
                If CONC51C.Cap1 <> 0 Then
                    CONC51C.Total = CONC51C.Cap1
                ElseIf CONC51C.Cap2 <> 0 Then
                    CONC51C.Total = CONC51C.Cap2
                ElseIf CONC51C.Cap3 <> 0 Then
                    CONC51C.Total = CONC51C.Cap3
                Else
                    CONC51C.Total = 0
                End If
            Else
                ' The month comes from the period's start date. A daily salary of 400 in a 31-day
                ' month gives 12400, and a tax of 1240 on it gives an average rate of 0.1, so a
                ' PGR3 of 5000 yields 500.
                Dim DiasEnMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim SueldoMesCompleto As Double = mTRABAJADOR.SueldoDiario * DiasEnMes
                ImpuestoTrimestre.CalculoReglamento113_(SueldoMesCompleto)

                TasaPromedio = ImpuestoTrimestre.ISPT / SueldoMesCompleto

                Dim ISPT_X As Double = mCONCEPTOS.Item("PGR3").Total * TasaPromedio
                CONC51C.Total = ISPT_X
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Acts only on a captured 51D. A Cap3 of 0 takes Cap1, and any other Cap3 stores the token
    ''' 0.01. With Cap3 equal to 1, d_51x_REGLAMENTO_86_ also uses this concept's Cap1 as the
    ''' concept 30 tax.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap3 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0.01
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces 51B with its first nonzero capture field, taken in Cap1, Cap2, Cap3 order, without
    ''' checking the capture flag. With all three at zero the existing Total, such as the one from
    ''' d_51x_REGLAMENTO_86_, is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONC("51B").Cap1 <> 0 Then
                CONC("51B").Total = CONC("51B").Cap1
            ElseIf CONC("51B").Cap2 <> 0 Then
                CONC("51B").Total = CONC("51B").Cap2
            ElseIf CONC("51B").Cap3 <> 0 Then
                CONC("51B").Total = CONC("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes Cap1 or 0. Otherwise each pending balance keyed 51C adds one
    ''' installment to the Total and leaves its remaining balance in Saldo.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    Dim SALDO As CLS_SALDOS
                    Dim ImportePorDescontar As Double
                    For Each SALDO In mSALDOS
                        If SALDO.ClaveConcepto = "51C" Then
                            ' A balance of 1000 with an installment of 300 adds 300 and leaves
                            ' 700. A balance of 200 or 300 with an installment of 300 adds the
                            ' whole balance and leaves 0.
                            ImportePorDescontar = SALDO.Saldo - SALDO.Descuento
                            ' Uses += so installments add to any Total already set. With several
                            ' matching balances, Saldo ends up holding only the last one's
                            ' remainder.
                            mCONCEPTOS("51C").Total += IIf(ImportePorDescontar > 0, SALDO.Descuento, SALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(ImportePorDescontar > 0, ImportePorDescontar, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces 51E with its first nonzero capture field regardless of the capture flag, and leaves
    ''' it unchanged when all three are zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONC("51E").Cap1 <> 0 Then
                CONC("51E").Total = CONC("51E").Cap1
            ElseIf CONC("51E").Cap2 <> 0 Then
                CONC("51E").Total = CONC("51E").Cap2
            ElseIf CONC("51E").Cap3 <> 0 Then
                CONC("51E").Total = CONC("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the employee contribution 52 from the integrated daily salary, the period's working
    ''' days net of absences, and the rates in effect at the period's end. A captured amount
    ''' bypasses the whole calculation.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The daily UMA replaces the minimum wage as the unit for the three-unit excess and
            ' for the caps when 52's AplicaUma is "SI".
            Dim SueldoMinimoCDMX As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            Dim SueldoLibreMinDf As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            Dim DiasEnMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasBaseAnual1 As Integer = ANUALES("DAUS").AcumuladoMensual
            DiasBaseAnual1 -= (ANUALES("DINCAP").AcumuladoMensual + ANUALES("DIASM").AcumuladoMensual + ANUALES("DIAST").AcumuladoMensual)
            Dim DiasImss As Integer
            If DiasImss >= 7 Then
                DiasBaseAnual1 -= 7
            Else
                DiasBaseAnual1 = 0
            End If
            Dim DiasBaseAnual2 As Integer = CONC("DAUS").Total
            DiasBaseAnual2 -= (CONC("DINCAP").Total + CONC("DIASM").Total + CONC("DIAST").Total)
            Dim DiasBaseAnual = DiasBaseAnual1 + DiasBaseAnual2
            DiasBaseAnual = IIf(DiasBaseAnual < 0, 0, DiasBaseAnual)
            ' The paid-day counts are Doubles converted to Integer, which rounds halves to even.
            Dim DiasLaborados As Integer = CONC("DVIG").Total + CONC("DVAC").Total + CONC("DPEND").Total + CONC("DIASC").Total + CONC("SEPD").Total + CONC("DPXP").Total


            Dim CON001 As CLS_CONCEPTO = mCONCEPTOS("52")

            ' With 15 paid days, DAUS 2 and DINCAP 1, DiasBaseAnual2 is 1, so these three counts
            ' are 15 − 1 − 1 = 13. The two counts below, which ignore DAUS, are 14.
            Dim DiasPasbc11 As Integer = DiasLaborados - DiasBaseAnual2 - (CONC("DINCAP").Total + CONC("DIASM").Total + CONC("DIAST").Total)
            Dim DiasPasbc10 As Integer = DiasLaborados - DiasBaseAnual2 - (CONC("DINCAP").Total + CONC("DIASM").Total + CONC("DIAST").Total)
            Dim DiasP3_20 As Integer = DiasLaborados - DiasBaseAnual2 - (CONC("DINCAP").Total + CONC("DIASM").Total + CONC("DIAST").Total)
            Dim DiasPasbc1140 As Integer = DiasLaborados - (CONC("DINCAP").Total + CONC("DIASM").Total + CONC("DIAST").Total)
            Dim DiasPasbc1141 As Integer = DiasLaborados - (CONC("DINCAP").Total + CONC("DIASM").Total + CONC("DIAST").Total)

            ' When the absent days cover all paid days, every day count becomes 0, so each
            ' contribution term is 0.
            If DiasLaborados - DiasBaseAnual2 <= 0 Then
                DiasPasbc11 = 0
                DiasPasbc10 = 0
                DiasP3_20 = 0
                DiasPasbc1140 = 0
                DiasPasbc1141 = 0
            End If

            If CON001.Capturado Then

                ' Only a captured Cap1 is also added to DNOM's Total. Cap2 and Cap3 set 52 alone.
                If CON001.Cap1 <> 0 Then
                    CON001.Total = CON001.Cap1
                    mCONCEPTOS("DNOM").Total += CON001.Cap1
                ElseIf CON001.Cap2 <> 0 Then
                    CON001.Total = CON001.Cap2
                ElseIf CON001.Cap3 <> 0 Then
                    CON001.Total = CON001.Cap3
                Else
                    CON001.Total = 0
                End If
            Else
                ' The minimum wage is used here even when the UMA applies. With a minimum of 100,
                ' an integrated salary below 104.52 gives 0, and the jump skips 52A and 52D.
                If TRABAJADOR.SueldoIntegrado < MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    CONC("52").Total = 0
                    GoTo ENDIMSS
                End If

                Dim BonotPrimaVac50Pct As Double = (CONC("DVAC").Total * CONC("21").Total + CONC("30").Total) / 365

                Dim SbcMensual As Double
                SbcMensual = (CONC("10").Total + CONC("19").Total + CONC("18").Total + CONC("17").Total + CONC("45").Total) / DiasLaborados
                SbcMensual = TRABAJADOR.SueldoIntegrado

                Dim CRPinfonacot As Integer

                Dim PctCPT As Double = 0
                Dim PctPDT As Double = 0
                Dim PctCRPT As Double = 0
                Dim PctIVT As Double = 0
                Dim PctCVT As Double = 0
                Dim TopeCVST As Integer = 0
                Dim TopeIVST As Integer = 0

                ' The newest rate row dated no later than the period's end is used. With no row every
                ' percentage and cap is 0, so the contribution comes out 0. Null columns also read
                ' as 0.
                Dim RowsPorcImss As DataRow() = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                If RowsPorcImss.Length > 0 Then
                    Dim R2 As DataRow = RowsPorcImss(0)

                    PctCPT = IIf(Not IsDBNull(R2.Item("cpt")), R2.Item("cpt"), 0)
                    PctPDT = IIf(Not IsDBNull(R2.Item("pdt")), R2.Item("pdt"), 0)
                    PctCRPT = IIf(Not IsDBNull(R2.Item("crpt")), R2.Item("crpt"), 0)
                    PctIVT = IIf(Not IsDBNull(R2.Item("ivt")), R2.Item("ivt"), 0)
                    PctCVT = IIf(Not IsDBNull(R2.Item("cvt")), R2.Item("cvt"), 0)
                    TopeCVST = IIf(Not IsDBNull(R2.Item("cvst")), R2.Item("cvst"), 0)
                    TopeIVST = IIf(Not IsDBNull(R2.Item("ivst")), R2.Item("ivst"), 0)
                End If

                Dim BaseDiasImss As Integer = CONC("DVIG").Total + CONC("DVAC").Total + CONC("DPEND").Total + CONC("DIASC").Total + CONC("SEPD").Total + CRPinfonacot + CONC("DPXP").Total
                Dim DiasAplicados As Integer = CONC("DINCAP").Total + CONC("DIASM").Total + CONC("DIAST").Total

                Dim DiasAplicaSAT As Integer = CONC("DAUS").Total - DiasAplicados
                BaseDiasImss = IIf(BaseDiasImss <= 0, 0, BaseDiasImss)
                DiasAplicados = IIf(DiasAplicados <= 0, 0, DiasAplicados)
                DiasAplicaSAT = IIf(DiasAplicaSAT <= 0, 0, DiasAplicaSAT)

                If BaseDiasImss < DiasAplicados + DiasAplicaSAT Then
                    DiasAplicados = 0
                End If

                ' Patronal
                Dim ImporteCTRyCyV3 As Double = (SbcMensual - (SueldoMinimoCDMX * 3)) * (PctCPT / 100) * DiasPasbc11

                ' The first term taxes only the salary above three units. A salary of 500 with a
                ' unit of 100, a rate of 1.1% and 13 days gives 200 × 0.011 × 13 = 28.6, and a
                ' salary below three units gives 0 after this clamp.
                If ImporteCTRyCyV3 < 0 Then
                    ImporteCTRyCyV3 = 0
                End If

                ' These two terms apply their rates to the whole salary over the 13-day counts.
                ' They are not capped.
                Dim ImporteCPIV2 As Double = (SbcMensual * (PctPDT / 100)) * DiasPasbc10
                Dim ImporteCGM2 As Double = (SbcMensual * (PctCRPT / 100)) * DiasP3_20

                Dim ImporteCEBM3SMDF4A2 As Double
                Dim ImporteCEMAnualUMAEBF4B2 As Double

                'Topado
                If TRABAJADOR.SueldoIntegrado >= (TopeIVST * SueldoMinimoCDMX) Then
                    ' The salary is capped at TopeIVST units: a cap of 25 with a unit of 100
                    ' limits it to 2500. Without a rate row, the cap is 0, so this branch runs
                    ' with a 0 base.
                    ImporteCEBM3SMDF4A2 = (SueldoMinimoCDMX * TopeIVST) * (PctIVT / 100) * DiasPasbc1140
                Else
                    ImporteCEBM3SMDF4A2 = (TRABAJADOR.SueldoIntegrado) * (PctIVT / 100) * DiasPasbc1140
                End If
                ' Same capping as above, using the CVST cap and the CVT rate.
                If TRABAJADOR.SueldoIntegrado >= (TopeCVST * SueldoMinimoCDMX) Then
                    ImporteCEMAnualUMAEBF4B2 = (SueldoMinimoCDMX * TopeCVST) * (PctCVT / 100) * DiasPasbc1141
                Else
                    ImporteCEMAnualUMAEBF4B2 = (TRABAJADOR.SueldoIntegrado) * (PctCVT / 100) * DiasPasbc1141
                End If

                If ImporteCTRyCyV3 < 0 Then
                    ImporteCTRyCyV3 = 0
                End If

                ' Clears 52A whenever 52 is computed, but not when 52 is captured or skipped.
                CONC("52").Total = ImporteCTRyCyV3 + ImporteCPIV2 + ImporteCGM2 + ImporteCEBM3SMDF4A2 + ImporteCEMAnualUMAEBF4B2
                CONC("52A").Total = 0
                ' For the worker type, company and branch keys tested, 52D holds the negative of
                ' 52 so that the two offset each other.
                If TRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                    CONC("52D").Total = CONC("52").Total * -1
                End If
            End If

' Target of the skip for integrated salaries below the minimum threshold.
ENDIMSS:
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 53 also overwrites 45 with the same Cap1. Otherwise 53 is the sum of 45 and 45A.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONC("53").Capturado Then
                CONC("53").Total = CONC("53").Cap1
                CONC("45").Total = CONC("53").Cap1
            Else
                CONC("53").Total = CONC("45").Total + CONC("45A").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 53B to Cap1 only when every condition holds: captured, period category starting with
    ''' "Q", the tested company and branch keys, a month-start period, and CategoriaFactor starting
    ''' with "S". In all other cases the Total is left unchanged.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If CONCEPTOS("53B").Capturado Then
                ' And evaluates every operand, so a missing category, company or branch raises an
                ' error that the Catch reports. CategoriaFactor is not trimmed, so a leading space
                ' fails the "S" test.
                If Mid(PERIODO.Categoria.Trim, 1, 1) = "Q" And TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                    If PERIODO.IsMesInicio Then
                        If Mid(TRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                            CONCEPTOS("53B").Total = CONCEPTOS("53B").Cap1
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same conditions as d_53B_CUOTA_SINDICAL_B_, applied to 53C.
    ''' </summary>
    Public Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If CONCEPTOS("53C").Capturado Then
                If Mid(PERIODO.Categoria.Trim, 1, 1) = "Q" And TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                    If PERIODO.IsMesInicio Then
                        If Mid(TRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                            CONCEPTOS("53C").Total = CONCEPTOS("53C").Cap1
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 54 and 54A always receive the same amount: Cap1 when captured and nonzero, otherwise 42's
    ''' Total. A captured 54 with Cap1 at zero leaves both unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONC("54").Capturado Then
                If CONC("54").Cap1 <> 0 Then
                    CONC("54").Total = CONC("54").Cap1
                    CONC("54A").Total = CONC("54").Cap1
                End If
            Else
                CONC("54").Total = CONC("42").Total
                CONC("54A").Total = CONC("42").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 55 takes Cap1. Otherwise the amount comes from the worker's kardex and the
    ''' current totals of PERC, 51, 51A, 52 and NOGR, so those concepts must be final before this
    ''' runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            If CONC("55").Capturado Then
                CONC("55").Total = CONC("55").Cap1
            Else
                ' Loads the worker's kardex before the calculation.
                TRABAJADOR.LoadKardexBasico()
                CONC("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TRABAJADOR.ClaveCompania, TRABAJADOR.Clave, PERIODO.TipoNomina, PERIODO.Clave, CONC("PERC").Total, CONC("51").Total, CONC("51A").Total, CONC("52").Total, 0, 0, 0, 0, 0, 0, CONC("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
