' Computes the deduction concepts in the 51 family for one worker and period. Each method reads
' and writes entries of the shared CLS_COLLECTION_CONCEPTOS, keyed by concept code. d_51_ISPT_SA_
' projects the period's PGR1 amount to a month, prices it through three tax tables and splits the
' net into 51 or 51A, while d_51x_REGLAMENTO_86_ and d_51xx_REGLAMENTO_79_ derive 51B and 51C from
' marginal or average rates over a monthly salary base. Several methods read totals that others
' write (51F reads 51J, and d_51x_REGLAMENTO_86_ zeroes totals from d_51_ISPT_SA_), so call order
' decides the result. Every method catches its own exceptions and shows them in a message box
' without rethrowing, so totals written before a failure stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.PERSISTENCIA

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the period's PGR1 to a monthly amount, prices it through tables 113, 114 and 115,
    ''' then scales each monthly result back to the period's days into IMP1, SUBS, SUBN and CRED.
    ''' The net IMP1 minus SUBS and CRED goes to 51 when positive, otherwise to 51A. Captured values
    ''' then override these in a fixed order.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tLimiteInferior As Double
        Dim tCuotaFija As Double
        Dim tExcedente As Double
        Dim tCalculoIsptA As Double
        Dim tLimiteInferiorB As Double
        Dim tCuotaFijaB As Double
        Dim tExcedenteB As Double
        Dim tSubsidioB As Double
        Dim tSubsidioNetoB As Double
        Dim tCreditoSubEmpleo As Double
        Dim tTotalGravable As Double
        Dim tFactor As Double
        Try
            Dim tTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'DIAS PROMEDIO DEL MES
            Dim mDiasProyecta As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta

            ' Every projection and proration in this method divides or multiplies by this fixed
            ' day count.
            mDiasProyecta = 30.4166

            ' If DNOM plus DPEND is zero, the Double divisions below give Infinity or NaN
            ' rather than an exception, so the factor is set to zero after the adjustments
            ' and every prorated total comes out as zero.
            Dim tDiasPeriodo As Double = tCONCEPTOS("DNOM").Total + tCONCEPTOS("DPEND").Total
            ''Factor de ajuste
            tFactor = (tCONCEPTOS("PGR1").Total) / tDiasPeriodo * mDiasProyecta

            'Ajustes
            If tCONCEPTOS("PGR1").Cap1 <> 0.0 Then
                ' The first nonzero of Cap1, Cap2 and Cap3 replaces PGR1's total, and the factor
                ' is recomputed from it. Unlike IMP1 and 51 below, this override does not check
                ' Capturado.
                tCONCEPTOS("PGR1").Total = tCONCEPTOS("PGR1").Cap1
                tFactor = (tCONCEPTOS("PGR1").Total) / tDiasPeriodo * mDiasProyecta
            ElseIf tCONCEPTOS("PGR1").Cap2 <> 0.0 Then
                tCONCEPTOS("PGR1").Total = tCONCEPTOS("PGR1").Cap2
                tFactor = (tCONCEPTOS("PGR1").Total) / tDiasPeriodo * mDiasProyecta
            ElseIf tCONCEPTOS("PGR1").Cap3 <> 0.0 Then
                tCONCEPTOS("PGR1").Total = tCONCEPTOS("PGR1").Cap3
                tFactor = (tCONCEPTOS("PGR1").Total) / tDiasPeriodo * mDiasProyecta
            End If
            If tDiasPeriodo = 0 Then
                tFactor = 0
            End If

            ' All three tables are chosen by the same monthly factor, so they describe the same
            ' bracket position for A, B and C.
            Dim objTablasA As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(tFactor)

            Dim objTablasB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(tFactor)

            Dim objTablasC As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(tFactor)

            tLimiteInferior = objTablasA.LimiteInferior
            tCuotaFija = objTablasA.CuotaFija
            tExcedente = objTablasA.Excedente / 100
            ' Example: factor 3041.66, lower limit 3000, fixed fee 100 and excess 10 give (41.66 ×
            ' 0.10) + 100 = 104.166 as the monthly amount.
            tCalculoIsptA = ((tFactor - tLimiteInferior) * tExcedente) + tCuotaFija

            ' Prorates the monthly amount back to the period. With 104.166 and 15 days this gives
            ' 104.166 / 30.4166 × 15 ≈ 51.37.
            tCONCEPTOS("IMP1").Total = (tCalculoIsptA / mDiasProyecta) * tDiasPeriodo

            'Ajuste generico
            If tCONCEPTOS("IMP1").Capturado Then
                ' A captured IMP1 takes the first nonzero Cap value in the order Cap1, Cap2, Cap3.
                ' If all three are zero, the computed total stays.
                If tCONCEPTOS("IMP1").Cap1 <> 0.0 Then
                    tCONCEPTOS("IMP1").Total = tCONCEPTOS("IMP1").Cap1
                ElseIf tCONCEPTOS("IMP1").Cap2 <> 0.0 Then
                    tCONCEPTOS("IMP1").Total = tCONCEPTOS("IMP1").Cap2
                ElseIf tCONCEPTOS("IMP1").Cap3 <> 0.0 Then
                    tCONCEPTOS("IMP1").Total = tCONCEPTOS("IMP1").Cap3
                End If
            End If
            tLimiteInferiorB = objTablasB.LimiteInferior
            tCuotaFijaB = objTablasB.CuotaFija
            tExcedenteB = objTablasB.Excedente / 100

            ' The base multiplies table A's excess rate by table B's before adding B's fixed fee.
            ' FactorSubcidio then sets the share that becomes SUBS. For example, a base of 200 and
            ' a factor of 0.6 give 120 per month.
            tSubsidioB = (((tFactor - tLimiteInferiorB) * tExcedente * tExcedenteB) + tCuotaFijaB) * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio

            tCONCEPTOS("SUBS").Total = tSubsidioB / mDiasProyecta * tDiasPeriodo

            ' Recomputes the same base, so SUBN is the part left after SUBS: with the numbers
            ' above it is 80. SUBN does not enter the net that decides 51 and 51A.
            tSubsidioNetoB = (((tFactor - tLimiteInferiorB) * tExcedente * tExcedenteB) + tCuotaFijaB) - tSubsidioB

            tCONCEPTOS("SUBN").Total = tSubsidioNetoB / mDiasProyecta * tDiasPeriodo

            'CREDITOS

            tCreditoSubEmpleo = objTablasC.CuotaFija
            ' The credit is only table C's fixed fee, prorated by the same days over 30.4166.
            tCONCEPTOS("CRED").Total = tCreditoSubEmpleo / mDiasProyecta * tDiasPeriodo

            'Ajuste
            If tCONCEPTOS("CRED").Cap1 <> 0.0 Then

                ' The CRED override needs no Capturado flag. Any nonzero Cap replaces the prorated
                ' credit before it is subtracted from IMP1.
                tCONCEPTOS("CRED").Total = tCONCEPTOS("CRED").Cap1

            ElseIf tCONCEPTOS("CRED").Cap2 <> 0.0 Then

                tCONCEPTOS("CRED").Total = tCONCEPTOS("CRED").Cap2

            ElseIf tCONCEPTOS("CRED").Cap3 <> 0.0 Then

                tCONCEPTOS("CRED").Total = tCONCEPTOS("CRED").Cap3

            End If

            'CALCULAR IMPUESTO

            tTotalGravable = tCONCEPTOS("IMP1").Total - (tCONCEPTOS("SUBS").Total + tCONCEPTOS("CRED").Total)

            'Impuestos
            If tTotalGravable > 0 Then

                ' Exactly one of 51 and 51A carries the net. A positive net goes to 51 and 51A is
                ' cleared.
                tCONCEPTOS("51").Total = tTotalGravable
                tCONCEPTOS("51A").Total = 0

            Else

                ' A zero or negative net is stored in 51A as it stands, keeping its sign.
                tCONCEPTOS("51").Total = 0
                tCONCEPTOS("51A").Total = tTotalGravable

            End If

            ' A captured 51 overrides only the positive branch's concept. It can set 51 even when
            ' the net went to 51A, leaving both nonzero.
            If tCONCEPTOS("51").Capturado Then
                If tCONCEPTOS("51").Cap1 <> 0.0 Then
                    tCONCEPTOS("51").Total = tCONCEPTOS("51").Cap1
                ElseIf tCONCEPTOS("51").Cap2 <> 0.0 Then
                    tCONCEPTOS("51").Total = tCONCEPTOS("51").Cap2
                ElseIf tCONCEPTOS("51").Cap3 <> 0.0 Then
                    tCONCEPTOS("51").Total = tCONCEPTOS("51").Cap3
                End If
            End If

            'Verificar Ajuste Negativo
            If tCONCEPTOS("51A").Cap1 <> 0.0 Then

                ' 51A is overridden by any nonzero Cap value whether or not it is marked
                ' Capturado.
                tCONCEPTOS("51A").Total = tCONCEPTOS("51A").Cap1

            ElseIf tCONCEPTOS("51A").Cap2 <> 0.0 Then

                tCONCEPTOS("51A").Total = tCONCEPTOS("51A").Cap2

            ElseIf tCONCEPTOS("51A").Cap3 <> 0.0 Then

                tCONCEPTOS("51A").Total = tCONCEPTOS("51A").Cap3

            End If

        Catch ex As Exception
            ' Only the message is shown. The totals written before the exception keep their
            ' values.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as the sum of three taxes, for concepts 30, 21 and 29, each applied only when
    ''' that concept's Reglamento is 86. Each tax spreads the taxable amount over a month and taxes
    ''' salary plus that spread. It divides the extra tax by the spread to get a rate, then applies
    ''' that rate to the full taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim GravadoNominaANUAL As New CLS_IMPUESTOS
        Dim mGravadoPromedioNomina As New CLS_IMPUESTOS
        Dim mGravadoPromedioFiniquitoSueldos As New CLS_IMPUESTOS
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim tGravadoPromedio As Double
            Dim tGravadoFiniquitoNomina As Double
            Dim tGravadoPromedioFiniquitoNomina As Double
            Dim tGravadoPromedioNomina As Double
            Dim tGravadoPromedioFiniquitoSueldos As Double
            Dim tGravadoPromedioFiniquito As Double
            Dim tSueldoDiarioPromedio As Double
            Dim tISR_PromedioPercepciones As Double
            Dim tIsrDiferencia As Double
            Dim tDiferenciaTasa As Double
            Dim tISR_Nomina As Double
            Dim tISR_Finiquito As Double
            Dim DiasDelMes As Integer

            tCONCEPTOS = mCONCEPTOS
            tISR_PromedioPercepciones = 0
            tISR_Nomina = 0
            tISR_Finiquito = 0

            DiasDelMes = 30

            ' The monthly base is the daily salary times a fixed 30 days. The tax on this base
            ' alone is the reference that every difference below subtracts.
            tSueldoDiarioPromedio = (mTRABAJADOR.SueldoDiario * DiasDelMes)

            Call GravadoNominaANUAL.CalculoReglamento113SinSubsEmp_(tSueldoDiarioPromedio)


            If tCONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B supplies its Cap1 as this part and skips the calculation. Only
                ' Cap1 is read here.
                If tCONCEPTOS("51B").Capturado Then
                    tISR_Nomina = tCONCEPTOS("51B").Cap1
                Else
                    tGravadoPromedio = tCONCEPTOS("30").Total - tCONCEPTOS("EX30").Total
                    ' Example: a taxable amount of 3650 gives 3650 / 365 × 30 = 300 added to the
                    ' monthly base.
                    tGravadoPromedioFiniquitoNomina = tGravadoPromedio / 365 * DiasDelMes
                    tGravadoPromedioNomina = tSueldoDiarioPromedio + tGravadoPromedioFiniquitoNomina

                    Call mGravadoPromedioNomina.CalculoReglamento113SinSubsEmp_(tGravadoPromedioNomina)

                    tIsrDiferencia = mGravadoPromedioNomina.ISPT - GravadoNominaANUAL.ISPT

                    If tGravadoPromedioFiniquitoNomina <> 0 Then
                        ' If the tax on base plus 300 is 40 and on the base alone 10, the rate is
                        ' 30 / 300 = 0.1, so the tax on 3650 is 365. The zero check keeps a zero
                        ' spread from dividing.
                        tDiferenciaTasa = tIsrDiferencia / tGravadoPromedioFiniquitoNomina
                        tISR_Nomina = tGravadoPromedio * tDiferenciaTasa
                    Else
                        tISR_Nomina = 0
                    End If

                    ''Revisar Para limpiar si tiene el pago de aguinaldo
                    If (tCONCEPTOS("890Z").Capturado Or tCONCEPTOS("590Z").Capturado) And ((tCONCEPTOS("890Z").Cap1 <> 0.0) Or (tCONCEPTOS("590Z").Cap1 <> 0.0)) Then
                        ' When 890Z or 590Z is captured with a nonzero Cap1, this part is dropped
                        ' while the 21 and 29 parts still count.
                        tISR_Nomina = 0
                    End If
                End If
            Else
                tISR_Nomina = 0

            End If

            'Calculo para sueldos
            If tCONCEPTOS("21").Reglamento = 86 Then

                ' Same method as for concept 30, with the exempt EX21 taken off first and no
                ' capture short cut.
                tGravadoFiniquitoNomina = tCONCEPTOS("21").Total - tCONCEPTOS("EX21").Total
                tGravadoPromedioFiniquitoSueldos = tGravadoFiniquitoNomina / 365 * DiasDelMes
                tGravadoPromedioFiniquito = tSueldoDiarioPromedio + tGravadoPromedioFiniquitoSueldos

                Call mGravadoPromedioFiniquitoSueldos.CalculoReglamento113SinSubsEmp_(tGravadoPromedioFiniquito)

                tIsrDiferencia = mGravadoPromedioFiniquitoSueldos.ISPT - GravadoNominaANUAL.ISPT

                If tGravadoPromedioFiniquitoSueldos <> 0 Then
                    tDiferenciaTasa = tIsrDiferencia / tGravadoPromedioFiniquitoSueldos
                    tISR_Finiquito = tGravadoFiniquitoNomina * tDiferenciaTasa
                Else
                    tISR_Finiquito = 0
                End If
            Else
                tISR_Finiquito = 0
            End If


            'Calculo para Prima antiguedad

            If tCONCEPTOS("29").Reglamento = 86 Then

                ' For concept 29 the whole total is treated as taxable, with no exempt amount
                ' subtracted.
                tGravadoFiniquitoNomina = tCONCEPTOS("29").Total
                tGravadoPromedioFiniquitoSueldos = tGravadoFiniquitoNomina / 365 * DiasDelMes
                tGravadoPromedioFiniquito = tSueldoDiarioPromedio + tGravadoPromedioFiniquitoSueldos

                ' The object from the 21 block is reused. Its ISPT is read only after this new
                ' calculation.
                Call mGravadoPromedioFiniquitoSueldos.CalculoReglamento113SinSubsEmp_(tGravadoPromedioFiniquito)

                tIsrDiferencia = mGravadoPromedioFiniquitoSueldos.ISPT - GravadoNominaANUAL.ISPT

                If tGravadoPromedioFiniquitoSueldos <> 0 Then
                    tDiferenciaTasa = tIsrDiferencia / tGravadoPromedioFiniquitoSueldos
                    tISR_PromedioPercepciones = tGravadoFiniquitoNomina * tDiferenciaTasa
                Else
                    tISR_PromedioPercepciones = 0
                End If
            Else
                tISR_PromedioPercepciones = 0
            End If


            If tCONCEPTOS("51B").Capturado Then
                ' A captured 51B replaces the whole sum, including the 21 and 29 parts, with Cap1.
                tCONCEPTOS("51B").Total = tCONCEPTOS("51B").Cap1
            Else
                tCONCEPTOS("51B").Total = tISR_Nomina + tISR_Finiquito + tISR_PromedioPercepciones

                ' Negative differences can make the sum negative. 51B is floored at zero.
                If tCONCEPTOS("51B").Total < 0 Then
                    tCONCEPTOS("51B").Total = 0
                End If
            End If

            ' In a period that is IsEspecial but not IsEspecial2, the totals that d_51_ISPT_SA_
            ' produces are cleared. This only holds if that method does not run again afterwards.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                tCONCEPTOS("51A").Total = 0
                tCONCEPTOS("51").Total = 0
                tCONCEPTOS("IMP1").Total = 0
                tCONCEPTOS("CRED").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C either from a captured value or from an average rate. The tax on one month of
    ''' salary, divided by that month's salary, is applied to PGR3's total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim tDias As Integer
        Dim tSueldoDiarioPromedio As Double
        Dim tISR_PromedioPercepciones As Double = 0
        Dim tIsr_Periodo As Double
        Dim tISR As New CLS_IMPUESTOS
        Try
            Dim tConcepto As CLS_CONCEPTO = mCONCEPTOS("51C")

            ' Captured 51C takes the first nonzero Cap and falls back to zero, never to a computed
            ' value.
            If tConcepto.Capturado Then
                If tConcepto.Cap1 <> 0.0 Then
                    tConcepto.Total = tConcepto.Cap1
                ElseIf tConcepto.Cap2 <> 0.0 Then
                    tConcepto.Total = tConcepto.Cap2
                ElseIf tConcepto.Cap3 <> 0.0 Then
                    tConcepto.Total = tConcepto.Cap3
                Else
                    tConcepto.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, so a period starting in a
                ' 28-day February uses 28 days.
                tDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                tSueldoDiarioPromedio = mTRABAJADOR.SueldoDiario * tDias
                tISR.CalculoReglamento113SinSubsEmp_(tSueldoDiarioPromedio)
                ' Average rate: a daily salary of 100 over 28 days gives 2800. With an ISPT of 280
                ' the rate is 0.1, and a PGR3 of 5000 yields 500.
                tISR_PromedioPercepciones = tISR.ISPT / tSueldoDiarioPromedio
                tIsr_Periodo = mCONCEPTOS("PGR3").Total * tISR_PromedioPercepciones
                If tIsr_Periodo < 0 Then
                    ' A negative result is not kept in 51C. Its absolute value is written to 800
                    ' and 51C is set to zero.
                    mCONCEPTOS("800").Total = tIsr_Periodo * -1
                    tConcepto.Total = 0
                Else
                    tConcepto.Total = tIsr_Periodo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D amount into 890Z or 590Z by sign, then wipes 51D. The capture is used
    ''' up once, and a later call does nothing until 51D is captured again.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0.0 Then
                    If mConcepto.Cap1 < 0 Then
                        ' A negative Cap1 of -250 puts 250 in 890Z. A positive Cap1 goes unchanged
                        ' to 590Z. Both assignments replace the target's total rather than add to
                        ' it.
                        mCONCEPTOS("890Z").Total = (mConcepto.Cap1) * -1
                    ElseIf mConcepto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mConcepto.Cap1
                    End If
                End If

                ' Clearing the caps, totals and the Capturado flag keeps the same capture from
                ' being applied on the next run.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0

                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0

                mCONCEPTOS("51D").Capturado = False

            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overrides 51B's total with the first nonzero of Cap1, Cap2 and Cap3 without checking
    ''' Capturado. With all three zero, the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If tCONCEPTOS("51B").Cap1 <> 0.0 Then
                tCONCEPTOS("51B").Total = tCONCEPTOS("51B").Cap1
            ElseIf tCONCEPTOS("51B").Cap2 <> 0.0 Then
                tCONCEPTOS("51B").Total = tCONCEPTOS("51B").Cap2
            ElseIf tCONCEPTOS("51B").Cap3 <> 0.0 Then
                tCONCEPTOS("51B").Total = tCONCEPTOS("51B").Cap3
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured Cap1, or else takes this period's instalment from every balance
    ''' whose ClaveConcepto is 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mSaldo As CLS_SALDOS
            Dim mImporte As Double

            ' Captured with Cap1 zero clears 51C. Cap2 and Cap3 are not consulted.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0.0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            mImporte = mSaldo.Saldo - mSaldo.Descuento
                            ' The amount added is the discount, capped at what remains. A balance
                            ' of 500 with a discount of 200 adds 200 and leaves 300, while a
                            ' balance of 150 adds 150 and leaves 0. Matching balances add to
                            ' whatever total 51C already has, and Saldo keeps the last match's
                            ' remainder.
                            mCONCEPTOS("51C").Total += IIf(mImporte > 0, mSaldo.Descuento, mSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mImporte > 0, mImporte, 0)
                        End If
                    Next

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero override as for 51B, applied to 51E without checking Capturado.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If tCONCEPTOS("51E").Cap1 <> 0.0 Then
                tCONCEPTOS("51E").Total = tCONCEPTOS("51E").Cap1
            ElseIf tCONCEPTOS("51E").Cap2 <> 0.0 Then
                tCONCEPTOS("51E").Total = tCONCEPTOS("51E").Cap2
            ElseIf tCONCEPTOS("51E").Cap3 <> 0.0 Then
                tCONCEPTOS("51E").Total = tCONCEPTOS("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1, even when it is zero. Exento and Gravado are cleared either way,
    ''' so 51B never counts as exempt or taxable income.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If tCONCEPTOS("51B").Capturado Then
                tCONCEPTOS("51B").Total = tCONCEPTOS("51B").Cap1
            End If
            tCONCEPTOS("51B").Exento = 0
            tCONCEPTOS("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as for 51B, applied to 51C. A captured zero Cap1 therefore clears any total that
    ''' d_51xx_REGLAMENTO_79_ or d_51C_AJUSTE_CREDITO_ set.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If tCONCEPTOS("51C").Capturado Then
                tCONCEPTOS("51C").Total = tCONCEPTOS("51C").Cap1
            End If
            tCONCEPTOS("51C").Exento = 0
            tCONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-clear rule for 51D. Once d_51D_AjusteAnualIspt has run, the capture flag is
    ''' already false here.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If tCONCEPTOS("51D").Capturado Then
                tCONCEPTOS("51D").Total = tCONCEPTOS("51D").Cap1
            End If
            tCONCEPTOS("51D").Exento = 0
            tCONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-clear rule, applied to 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If tCONCEPTOS("51E").Capturado Then
                tCONCEPTOS("51E").Total = tCONCEPTOS("51E").Cap1
            End If
            tCONCEPTOS("51E").Exento = 0
            tCONCEPTOS("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51G is always one tenth of 01A's total, with no capture override: 1000 gives 100.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim imp As Double = tCONCEPTOS("01A").Total * 0.1
            tCONCEPTOS("51G").Total = imp
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-clear rule, applied to 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If tCONCEPTOS("51H").Capturado Then
                tCONCEPTOS("51H").Total = tCONCEPTOS("51H").Cap1
            End If
            tCONCEPTOS("51H").Exento = 0
            tCONCEPTOS("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-and-clear rule, applied to 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If tCONCEPTOS("51I").Capturado Then
                tCONCEPTOS("51I").Total = tCONCEPTOS("51I").Cap1
            End If
            tCONCEPTOS("51I").Exento = 0
            tCONCEPTOS("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If tCONCEPTOS("51J").Capturado Then
                tCONCEPTOS("51J").Total = tCONCEPTOS("51J").Cap1
            Else
                ' The computed value is negative. A 01A total of 1000 gives 1000 × 0.16 × -1 =
                ' -160.
                tCONCEPTOS("51J").Total = tCONCEPTOS("01A").Total * 0.16 * -1.0
            End If
            tCONCEPTOS("51J").Exento = 0
            tCONCEPTOS("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If tCONCEPTOS("51F").Capturado Then
                tCONCEPTOS("51F").Total = tCONCEPTOS("51F").Cap1
            Else
                ' Depends on 51J being computed first. With 51J at -160, 51F is -(-160 / 3 × 2) ≈
                ' 106.67, two thirds of 51J with the opposite sign.
                tCONCEPTOS("51F").Total = ((tCONCEPTOS("51J").Total / 3.0) * 2.0 * -1.0)
            End If
            tCONCEPTOS("51F").Exento = 0
            tCONCEPTOS("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
