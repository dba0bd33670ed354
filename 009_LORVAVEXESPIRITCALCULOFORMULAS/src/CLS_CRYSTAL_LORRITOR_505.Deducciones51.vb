' Deduction formulas for the 51 family of payroll concepts. Each method takes the worker, the
' period and the concept collections, and writes its results into the concept objects (Total,
' Saldo, Exento, Gravado) instead of returning them. The projection methods look up a bracket row
' from CLS_TABLAS_IMPUESTOS, apply lower limit, fixed amount and percentage on the excess,
' subtract credit and subsidy, and route a positive net into 51 and a negative one into 51A. The
' regulation methods derive an effective rate by comparing CLS_IMPUESTOS results with and without
' a prorated extra amount. Manual captures (Capturado, Cap1 to Cap3) override computed totals, and
' some methods read totals that others write, so call order matters.
Imports EVRERA
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Projects the period's PGR1 base to a full month, taxes that monthly figure, removes what was
    ''' already withheld this month, and spreads the remainder evenly over the periods left. Results
    ''' land in IMP1, CRED, 51 and 51A. No return value is assigned.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc = Nothing
        Try
            mTRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim Limite_Inferior As Double, Cuota_Fija As Double, Excedente As Double, Sub_Total As Double, Total As Double, PGR1 As Double
            Dim Tabla_Impuestos_113 As CLS_TABLAS_IMPUESTOS, Tabla_Impuestos_114 As CLS_TABLAS_IMPUESTOS, Tabla_Impuestos_115 As CLS_TABLAS_IMPUESTOS
            Dim lngQuincenas As Integer

            ' Counts the periods still to be paid in the month, including the current one. With
            ' SecuenciasMes 2 and SecuenciaActual 1 this gives 2 after the increment, and on the
            ' last period it gives 1.
            lngQuincenas = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual

            lngQuincenas = lngQuincenas + 1
            ' Clamps the count so later divisions never divide by zero or a negative number when
            ' the current sequence runs past the month's count.
            If lngQuincenas <= 0 Then lngQuincenas = 1
            ' A captured PGR1 is taken as the monthly base as is. Otherwise the current amount is
            ' multiplied by the remaining periods and the month's accumulated amount is added. For
            ' example, 5000 × 2 + 4000 accumulated gives 14000.
            If CONCEPTOS("PGR1").Capturado Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                PGR1 = CONCEPTOS("PGR1").Total
            Else
                PGR1 = CONCEPTOS("PGR1").Total * CDbl(lngQuincenas) + MANUALES("PGR1").AcumuladoMensual
            End If
            ' The test reads the concept's Total, not the projected PGR1 variable. A zero or
            ' negative base skips the table lookups and zeroes IMP1, CRED and SUBS.
            If CONCEPTOS("PGR1").Total > 0 Then
                Tabla_Impuestos_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                Tabla_Impuestos_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                Tabla_Impuestos_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    Limite_Inferior = Tabla_Impuestos_113.LimiteInferior
                    Cuota_Fija = Tabla_Impuestos_113.CuotaFija
                    Excedente = Tabla_Impuestos_113.Excedente / 100
                    ' Bracket formula. With PGR1 14000, lower limit 10000, rate 20 (0.2 after the
                    ' division) and fixed amount 1000, the result is 4000 × 0.2 + 1000 = 1800 for
                    ' the month. Subtracting 900 already accumulated leaves 900.
                    Sub_Total = ((PGR1 - Limite_Inferior) * Excedente) + Cuota_Fija
                    Total = Sub_Total
                    CONCEPTOS("IMP1").Total = Total - MANUALES("IMP1").AcumuladoMensual
                End If
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    ' The credit is the fixed amount of the bracket row selected from table 115 by
                    ' the same PGR1, less what was already credited this month.
                    Total = Tabla_Impuestos_115.CuotaFija
                    CONCEPTOS("CRED").Total = Total - MANUALES("CRED").AcumuladoMensual
                End If
                ' Both branches are divided, so a captured IMP1 or CRED is also treated as a
                ' monthly amount. For example, 900 over 2 remaining periods gives 450 this period.
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / lngQuincenas
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / lngQuincenas
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If

            ' A positive net goes to 51 and a negative one stays negative in 51A. An exact zero
            ' assigns neither, so both keep whatever Total they already held.
            Dim IMPUESTO_NETO As Double = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            If IMPUESTO_NETO > 0 Then
                CONCEPTOS("51").Total = IMPUESTO_NETO
                CONCEPTOS("51A").Total = 0
            ElseIf IMPUESTO_NETO < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = IMPUESTO_NETO
            End If
            ' A capture replaces 51 with the first nonzero of Cap1, Cap2, Cap3. If all three are
            ' zero, the computed value stays. 51A is cleared in either case.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If
            ' Runs after the 51 block, so when both are captured 51A keeps its value and 51 ends
            ' at zero.
            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
                CONCEPTOS("51").Total = 0
            End If
        Catch ex As Exception
            ' mTRABAJADORc is assigned as the first step inside the Try so the message can name
            ' the worker's Clave.
            Windows.Forms.MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADORc.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaIncisoCMixto, passing Operacion through
    ''' unchanged. Only the error message is specific to this method.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns the period's PGR1 into a figure over DiasProyecta days, applies the bracket tables to
    ''' that figure, and scales every result back to the period's own length. From these it derives
    ''' IMP1, SUBS, SUBN, CRED and the net split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc = Nothing
        Try
            mTRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim Limite_Inferior As Double, Cuota_Fija As Double, Excedente As Double, Sub_Total As Double, Total As Double,
                Limite_Inferior_114 As Double, Cuota_Fija_114 As Double, Excedente_114 As Double,
                PGR1 As Double, Impuesto As Double, DiasProyecta As Double, Sueldo As Double, Pension As Double,
                Subsidio As Double, Subsidio_Neto As Double
            Dim Tabla_Impuestos_113 As CLS_TABLAS_IMPUESTOS, Tabla_Impuestos_114 As CLS_TABLAS_IMPUESTOS, Tabla_Impuestos_115 As CLS_TABLAS_IMPUESTOS

            DiasProyecta = MOD_GLOBAL.gPARAMS02.DiasProyecta
            DiasProyecta = 30.4166


            ' Sueldo is the sum of DNOM and DPEND. It is the divisor for normalising and the
            ' multiplier for scaling back. A zero sum makes these Double divisions yield Infinity
            ' or NaN instead of raising an exception.
            Sueldo = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            ' Ratio of PGR1 to Sueldo times DiasProyecta. For example, 6000 over 15 gives 400 ×
            ' DiasProyecta. Any nonzero capture below replaces PGR1's Total and repeats the same
            ' normalisation.
            PGR1 = CONCEPTOS("PGR1").Total / Sueldo * DiasProyecta

            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                PGR1 = CONCEPTOS("PGR1").Total / Sueldo * DiasProyecta
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                PGR1 = CONCEPTOS("PGR1").Total / Sueldo * DiasProyecta
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                PGR1 = CONCEPTOS("PGR1").Total / Sueldo * DiasProyecta
            End If

            ' All three bracket rows are chosen by the normalised PGR1, so they match the scale of
            ' the formulas that use them.
            Tabla_Impuestos_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
            Tabla_Impuestos_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
            Tabla_Impuestos_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

            Limite_Inferior = Tabla_Impuestos_113.LimiteInferior
            Cuota_Fija = Tabla_Impuestos_113.CuotaFija
            Excedente = Tabla_Impuestos_113.Excedente / 100
            Sub_Total = ((PGR1 - Limite_Inferior) * Excedente) + Cuota_Fija
            Total = Sub_Total

            ' Inverse of the normalisation: the bracket tax divided by DiasProyecta and multiplied
            ' by Sueldo. For example, tax T with Sueldo 15 yields T / DiasProyecta × 15.
            CONCEPTOS("IMP1").Total = (Total / DiasProyecta) * Sueldo
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If

            Limite_Inferior_114 = Tabla_Impuestos_114.LimiteInferior
            Cuota_Fija_114 = Tabla_Impuestos_114.CuotaFija
            Excedente_114 = Tabla_Impuestos_114.Excedente / 100
            ' The excess over the table 114 lower limit is multiplied by both the table 113 rate
            ' and the table 114 rate, then the 114 fixed amount is added. The gross figure is then
            ' scaled by gPARAMS02.FactorSubcidio.
            Subsidio = (((PGR1 - Limite_Inferior_114) * Excedente * Excedente_114) + Cuota_Fija_114) * gPARAMS02.FactorSubcidio
            CONCEPTOS("SUBS").Total = (Subsidio / DiasProyecta) * Sueldo
            ' Rebuilds the same gross figure and subtracts the factored part, so SUBN equals gross
            ' × (1 − FactorSubcidio). With a factor of 0.5, SUBS and SUBN come out equal.
            Subsidio_Neto = ((PGR1 - Limite_Inferior_114) * Excedente * Excedente_114) + Cuota_Fija_114 - Subsidio
            CONCEPTOS("SUBN").Total = (Subsidio_Neto / DiasProyecta) * Sueldo

            Pension = Tabla_Impuestos_115.CuotaFija
            CONCEPTOS("CRED").Total = (Pension / DiasProyecta) * Sueldo

            ' CRED overrides are not gated by Capturado: any nonzero Cap1, Cap2 or Cap3 replaces
            ' the scaled table 115 amount.
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If

            ' Net tax is IMP1 minus subsidy and credit. Unlike the projection method, zero falls
            ' into the Else branch and sets both 51 and 51A to zero.
            Impuesto = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)

            If Impuesto > 0 Then
                CONCEPTOS("51").Total = Impuesto
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = Impuesto
            End If

            ' Here a captured 51 does not clear 51A.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            ' 51A takes any nonzero Cap value even when it is not flagged as captured.
            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
            ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51_ISPT_SA_ (" + mTRABAJADORc.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as the tax attributable to concepts 30, 21 and 29 when each is marked
    ''' Reglamento 86. Each part prorates the amount to 30 days, measures how much the tax on
    ''' SueldoDiario × 30 grows when that prorated slice is added, and applies the resulting
    ''' effective rate to the full amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_COLLECTION_CONCEPTOS
        Dim Dias As Integer, Sueldo_Reglamento As Double,
            Sueldo_1_A_365 As Double, Impuesto_Reglamento As Double,
            IVA_1_A_365 As Double, ISPT_1_A_365 As Double, Impuesto_Proporcional As Double,
            ISPT_por_IVA As Double, Suma_ISPT_Percepcion_E As Double,
            ISPT_Dev_de_I_S_R As Double, ISPT_Dev_de_S_E As Double, Suma_ISPT_Dev_de_S As Double,
            Resultado_Final As Double

        Dim mISPT_Cuarto_Mes As New CLS_IMPUESTOS,
            mISPT_Acumulado As New CLS_IMPUESTOS,
            mISPT_Resto_Meses As New CLS_IMPUESTOS
        Try
            concepto = mCONCEPTOS
            Suma_ISPT_Dev_de_S = 0
            Suma_ISPT_Percepcion_E = 0
            ISPT_Dev_de_S_E = 0

            Dias = 30
            Sueldo_Reglamento = mTRABAJADOR.SueldoDiario * Dias
            ' Baseline tax on the plain 30-day salary. Every part subtracts this same result, so
            ' it is computed once, before any part runs.
            mISPT_Cuarto_Mes.CalculoReglamento113SinSubsEmp_(Sueldo_Reglamento)

            If concepto("30").Reglamento = 86 Then
                If concepto("51B").Capturado Then
                    Suma_ISPT_Percepcion_E = concepto("51B").Cap1
                Else
                    ' Only the non-exempt part of concept 30 is used. For example, 36500 prorates
                    ' to 36500 / 365 × 30 = 3000. If the tax on 18000 exceeds the baseline on
                    ' 15000 by 600, the rate is 0.2 and this part is 7300.
                    Impuesto_Reglamento = concepto("30").Total - concepto("EX30").Total               'I_Reglamento
                    IVA_1_A_365 = Impuesto_Reglamento / 365 * Dias    '30                           'IVA_1_A_365
                    Sueldo_1_A_365 = Sueldo_Reglamento + IVA_1_A_365                                'Sueldo_1_A_365
                    mISPT_Acumulado.CalculoReglamento113SinSubsEmp_(Sueldo_1_A_365)
                    ISPT_1_A_365 = mISPT_Acumulado.ISPT
                    ISPT_por_IVA = ISPT_1_A_365 - mISPT_Cuarto_Mes.ISPT                             'ISPT_por_IVA
                    ' A zero prorated amount (non-exempt total of zero) skips the division and
                    ' contributes nothing.
                    If IVA_1_A_365 <> 0 Then
                        Impuesto_Proporcional = ISPT_por_IVA / IVA_1_A_365
                        Suma_ISPT_Percepcion_E = Impuesto_Reglamento * Impuesto_Proporcional
                    Else
                        Suma_ISPT_Percepcion_E = 0
                    End If
                    ' Uses the non-short-circuit Or and And, so all four concept lookups run every
                    ' time. A nonzero Cap1 on a captured 890Z or 590Z, as set by
                    ' d_51D_AjusteAnualIspt, cancels the concept 30 part.
                    If ((concepto("890Z").Capturado) Or (concepto("590Z").Capturado)) And ((concepto("890Z").Cap1 <> 0) Or (concepto("590Z").Cap1 <> 0)) Then
                        Suma_ISPT_Percepcion_E = 0
                    End If

                End If
            Else
                Suma_ISPT_Percepcion_E = 0
            End If

            If concepto("21").Reglamento = 86 Then
                ISPT_Dev_de_I_S_R = concepto("21").Total - concepto("EX21").Total  'I_Reglamento
                IVA_1_A_365 = ISPT_Dev_de_I_S_R / 365 * Dias    '30                'IVA_1_A_365
                Sueldo_1_A_365 = Sueldo_Reglamento + IVA_1_A_365                   'Sueldo_1_A_365
                ' mISPT_Resto_Meses is reused for concepts 21 and 29. Its ISPT is read right after
                ' each call, before the next recalculation overwrites it.
                mISPT_Resto_Meses.CalculoReglamento113SinSubsEmp_(Sueldo_1_A_365)
                ISPT_1_A_365 = mISPT_Resto_Meses.ISPT
                ISPT_por_IVA = ISPT_1_A_365 - mISPT_Cuarto_Mes.ISPT                  'ISPT_por_IVA
                If IVA_1_A_365 <> 0 Then
                    Impuesto_Proporcional = ISPT_por_IVA / IVA_1_A_365
                    Suma_ISPT_Dev_de_S = ISPT_Dev_de_I_S_R * Impuesto_Proporcional
                Else
                    Suma_ISPT_Dev_de_S = 0
                End If
            Else
                Suma_ISPT_Dev_de_S = 0
            End If

            If concepto("29").Reglamento = 86 Then
                ' Unlike concepts 30 and 21, no exempt amount is subtracted for concept 29.
                ISPT_Dev_de_I_S_R = concepto("29").Total  'I_Reglamento
                IVA_1_A_365 = ISPT_Dev_de_I_S_R / 365 * Dias    '30                'IVA_1_A_365
                Sueldo_1_A_365 = Sueldo_Reglamento + IVA_1_A_365                   'Sueldo_1_A_365
                mISPT_Resto_Meses.CalculoReglamento113SinSubsEmp_(Sueldo_1_A_365)
                ISPT_1_A_365 = mISPT_Resto_Meses.ISPT
                ISPT_por_IVA = ISPT_1_A_365 - mISPT_Cuarto_Mes.ISPT                  'ISPT_por_IVA
                If IVA_1_A_365 <> 0 Then
                    Impuesto_Proporcional = ISPT_por_IVA / IVA_1_A_365
                    ISPT_Dev_de_S_E = ISPT_Dev_de_I_S_R * Impuesto_Proporcional
                Else
                    ISPT_Dev_de_S_E = 0
                End If
            Else
                ISPT_Dev_de_S_E = 0
            End If

            ' A capture makes 51B's Total equal to Cap1 regardless of the parts. Otherwise the
            ' three parts are summed and floored at zero.
            If concepto("51B").Capturado Then
                concepto("51B").Total = concepto("51B").Cap1
            Else
                Resultado_Final = Suma_ISPT_Percepcion_E + Suma_ISPT_Dev_de_S + ISPT_Dev_de_S_E
                concepto("51B").Total = Resultado_Final
                If concepto("51B").Total < 0 Then
                    concepto("51B").Total = 0
                End If
            End If

            ' A period with IsEspecial set and IsEspecial2 clear keeps only 51B. The regular
            ' withholding concepts 51, 51A, IMP1 and CRED are zeroed so the two calculations do
            ' not both apply.
            If mPERIODO.IsEspecial And (mPERIODO.IsEspecial2 = False) Then
                concepto("51A").Total = 0
                concepto("51").Total = 0
                concepto("IMP1").Total = 0
                concepto("CRED").Total = 0
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("CLS_CRYSTAL_LORRITOR_505DRANORO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 51C either from a capture or by applying the worker's effective monthly tax rate to
    ''' PGR3.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Concepto As CLS_CONCEPTO, Sueldo As Double, mvarDIAS_MES As Integer, Tasa_ISR As Double = 0,
            Pago_mes As Double
        Dim mISPT As New CLS_IMPUESTOS
        Try
            Concepto = mCONCEPTOS.Item("51C")
            ' The first nonzero of Cap1, Cap2, Cap3 wins. A capture with all three zero forces the
            ' Total to zero rather than computing.
            If Concepto.Capturado Then
                If Concepto.Cap1 <> 0 Then
                    Concepto.Total = Concepto.Cap1
                ElseIf Concepto.Cap2 <> 0 Then
                    Concepto.Total = Concepto.Cap2
                ElseIf Concepto.Cap3 <> 0 Then
                    Concepto.Total = Concepto.Cap3
                Else
                    Concepto.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, so the base is SueldoDiario
                ' × 28 to 31 days. For example, 400 × 31 = 12400.
                mvarDIAS_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Sueldo = mTRABAJADOR.SueldoDiario * mvarDIAS_MES
                mISPT.CalculoReglamento113SinSubsEmp_(Sueldo)
                ' Effective rate is tax over base. With a tax of 1240 on 12400 the rate is 0.1,
                ' and a PGR3 of 5000 gives 500. A zero SueldoDiario gives NaN here.
                Tasa_ISR = mISPT.ISPT / Sueldo
                Pago_mes = mCONCEPTOS!PGR3.Total * Tasa_ISR
                ' A negative result is not stored in 51C. Its magnitude is written to concept 800
                ' and 51C is set to zero.
                If Pago_mes < 0 Then 'Para que el impuesto no sea negativo
                    mCONCEPTOS("800").Total = Pago_mes * -1
                    Concepto.Total = 0
                Else
                    Concepto.Total = Pago_mes
                End If
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D amount into 890Z (as a positive magnitude when Cap1 is negative) or
    ''' 590Z (when positive). It then resets 51D completely, which d_51x_REGLAMENTO_86_ later checks
    ''' through 890Z and 590Z.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("51D")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    If concepto.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = concepto.Cap1 * -1
                    ElseIf concepto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = concepto.Cap1
                    End If
                End If
                ' Clearing the captures and Capturado makes the transfer happen once: a second
                ' call finds 51D uncaptured and does nothing, and d_51D_ISR_AJUSTE_ANUAL_
                ' afterwards also sees it uncaptured.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. If all are zero,
    ''' 51B's Total is left as it was.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from its capture or, if not captured, from pending balances in mSALDOS whose
    ''' ClaveConcepto is 51C.
    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Saldo As CLS_SALDOS, Importe As Double
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each Saldo In mSALDOS
                        If Saldo.ClaveConcepto = "51C" Then
                            ' Deducts the scheduled Descuento while the balance covers it,
                            ' otherwise the whole remaining Saldo. For example, Saldo 1000 and
                            ' Descuento 300 add 300 and leave 700, while Saldo 200 and Descuento
                            ' 300 add 200 and leave 0.
                            Importe = (Saldo.Saldo - Saldo.Descuento)
                            ' The Total is accumulated with +=, so it adds to whatever 51C already
                            ' holds, and several matching balances add up. The Saldo field is
                            ' overwritten, so it keeps only the last match's remainder.
                            mCONCEPTOS("51C").Total += IIf(Importe > 0, Saldo.Descuento, Saldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(Importe > 0, Importe, 0)
                        End If

                    Next
                End If
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same override pattern as d_51B_AJUSTE_ISPT_, applied to 51E: the first nonzero Cap wins, and
    ''' all zeros leave the Total untouched.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' A captured 51B takes Cap1 even when it is zero. Exento and Gravado are cleared on every
    ''' call, captured or not.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the 51B method, for 51C: Cap1 replaces the Total only when captured, and the
    ''' exempt and taxable parts are always zeroed.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51D. If d_51D_AjusteAnualIspt has already run, 51D is uncaptured and its
    ''' Total stays as that method left it.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-clear pattern, for 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always recomputed from 01A with no capture check, and Exento and Gravado are left as they
    ''' were. For example, an 01A of 1000 gives 100.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim val As Double = .Item("01A").Total * 0.1
                .Item("51G").Total = val
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-clear pattern, for 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-then-clear pattern, for 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, the Total is 01A × 0.16 stored as a negative number. For example, 1000
    ''' gives −160.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derived from 51J's Total, so 51J must be computed first. Two thirds of it is taken and the
    ''' sign flipped back. For example, a 51J of −160 gives 106.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
End Class
