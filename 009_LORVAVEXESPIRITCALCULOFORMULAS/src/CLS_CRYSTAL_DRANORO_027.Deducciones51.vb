' Calculates the withholding-tax deduction concepts of a payroll run for one worker by reading and
' writing amounts in a concept collection keyed by code. The formulas take inputs such as the
' taxable base PGR1, day counts, amounts already accumulated this month and captured values. Where
' tax is computed, they apply a bracket table of lower limit, fixed fee and percent over the
' limit, then write totals back into the same collection. Captured Cap1..Cap3 values override
' computed totals. Several formulas write the same keys (51B, 51C, 51D, 51E), and some read totals
' that others write, such as 51F reading 51J, so call order decides the final values. Errors are
' shown in a message box, and only d_51_ISPT_Proyecta and d_51_ISPT_ProyectaSUBSMen rethrow them.
Imports LORVAVEX.CORE
Imports LORVAVEX.SISTEMAS
Imports LORVAVEX.PROCESOS
Imports System.Data.SqlClient
Imports LORVAVEX.DATOS
Imports LORVAVEX.FORMULAS
Imports LORVAVEX.UTILERIAS
Imports LORVAVEX.FUNCIONES

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

#Region "Formulas ISPT"

    ''' <summary>
    ''' Projects the month's ISR onto the current pay period. It scales the period's taxable base
    ''' PGR1 to the rest of the month and applies the bracket tables to that monthly figure. It then
    ''' subtracts what was already charged this month in mANUALES and spreads the remainder evenly
    ''' over the periods left. Tax IMP1 minus credit CRED becomes the withholding 51 or, when
    ''' negative, the excess 51A, and captured values override each step.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONTROL = mTRABAJADOR
            With mCONCEPTOS

                Dim lim_inf As Double
                Dim cuota_fija As Double
                Dim excedente As Double
                Dim tMARGINAL As Double
                Dim REMANENTE As Double
                Dim tablaISR As CLS_TABLAS_IMPUESTOS
                Dim tablaSUB As CLS_TABLAS_IMPUESTOS
                Dim tablaCRED As CLS_TABLAS_IMPUESTOS
                Dim mesactual = mPERIODO

                ' Counts the periods left in the month, including the current one; with
                ' SecuenciasMes = 4 and SecuenciaActual = 2, mes is 3.
                Dim mes = mesactual.SecuenciasMes - mesactual.SecuenciaActual + 1

                ' Keeps mes at least 1 when the current sequence runs past the month's count, so
                ' the divisions by mes further down never see zero or a negative count.
                If mes <= 0 Then mes = 1

                Dim BaseCalc As Double
                ' A captured base replaces the projection outright: Cap1 becomes both the period
                ' total and the full monthly base, with no multiplication by mes and no
                ' accumulated amount added.
                If mCONCEPTOS("PGR1").Capturado Then
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                    BaseCalc = mCONCEPTOS("PGR1").Total
                Else
                    ' Projected monthly base is this period's taxable amount repeated for each
                    ' remaining period plus what was already taxed earlier in the month; 2000 with
                    ' mes 3 and 4000 accumulated gives 10000.
                    BaseCalc = (mCONCEPTOS("PGR1").Total * mes) + mANUALES("PGR1").AcumuladoMensual
                End If

                'Indica el total gravado hasta el momento
                If mCONCEPTOS("PGR1").Total > 0 Then

                    ' Rows are chosen by the projected monthly base, so the bracket limits and
                    ' rates apply to the monthly figure, not to the single period.
                    tablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseCalc)
                    tablaSUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseCalc)
                    tablaCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseCalc)

                    'TABLA ISR
                    If mCONCEPTOS("IMP1").Capturado Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                    Else
                        lim_inf = tablaISR.LimiteInferior
                        cuota_fija = tablaISR.CuotaFija
                        excedente = tablaISR.Excedente / 100
                        ' Marginal tax is the part over the bracket's lower limit times the
                        ' percent rate, plus the fixed fee. With base 10000, lower limit 8000,
                        ' rate 20 and fee 500, tMARGINAL is 2000 × 0.20 + 500 = 900, and 300
                        ' already charged this month leaves 600.
                        tMARGINAL = (BaseCalc - lim_inf) * excedente + cuota_fija
                        mCONCEPTOS("IMP1").Total = tMARGINAL - mANUALES("IMP1").AcumuladoMensual
                    End If

                    'TABLA DE CREDITO
                    If mCONCEPTOS("CRED").Capturado Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                    Else
                        ''Manual, se debe saber cual es la base para aplicar el impuesto
                        REMANENTE = tablaCRED.CuotaFija
                        ' Credit is the bracket's fixed amount for the monthly base, less the
                        ' credit already applied earlier in the month.
                        mCONCEPTOS("CRED").Total = REMANENTE - mANUALES("CRED").AcumuladoMensual
                    End If

                    ' Spreads the month's remaining tax and credit evenly over the periods left,
                    ' so the 600 above with mes 3 gives 200 this period. A captured IMP1 or CRED
                    ' is divided too, so a captured value is treated as a monthly amount.
                    mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / mes
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / mes

                Else
                    'se calcula  el I.S.R.
                    'la base gravable es cero , se debe aplicar la formula de marginales, no aplica
                    mCONCEPTOS("IMP1").Total = 0
                    mCONCEPTOS("CRED").Total = 0
                    mCONCEPTOS("SUBS").Total = 0
                End If

                ' When the difference is exactly zero, neither branch below runs, so 51 and 51A
                ' keep whatever totals they held before this call.
                Dim IMPUESTO_A_RETENER = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total

                If IMPUESTO_A_RETENER > 0 Then
                    'Es el A Retener
                    mCONCEPTOS("51").Total = IMPUESTO_A_RETENER
                    mCONCEPTOS("51A").Total = 0
                ElseIf IMPUESTO_A_RETENER < 0 Then
                    mCONCEPTOS("51").Total = 0
                    'Es el De Mas
                    mCONCEPTOS("51A").Total = IMPUESTO_A_RETENER
                End If

                ' VB treats a nonzero Cap value as True, so the first nonzero of Cap1, Cap2 and
                ' Cap3 replaces the total; if all three are zero, the computed total stays. Either
                ' way 51A is cleared, leaving only the captured withholding.
                If mCONCEPTOS("51").Capturado Then
                    If mCONCEPTOS("51").Cap1 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    ElseIf mCONCEPTOS("51").Cap2 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                    ElseIf mCONCEPTOS("51").Cap3 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                    End If
                    mCONCEPTOS("51A").Total = 0
                End If

                ' Runs after the 51 block, so when both are captured the captured excess wins and
                ' 51 is cleared.
                If mCONCEPTOS("51A").Capturado Then
                    If mCONCEPTOS("51A").Cap1 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                    ElseIf mCONCEPTOS("51A").Cap2 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                    ElseIf mCONCEPTOS("51A").Cap3 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                    End If
                    mCONCEPTOS("51").Total = 0
                End If

            End With

        Catch ex As Exception
            ' Errors are shown and rethrown. The concepts keep any values already
            ' written before the failure.
            MessageBox.Show("d_51_ISPT_Proyecta (" + mTRABAJADOR.Clave.Trim() + "): " & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Passes every argument unchanged to CalculaISRNominaIncisoCMixto; the only added behavior is
    ''' showing the error message and rethrowing.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal Operacion As String)

        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Computes ISR, employment subsidy and credit for a period by scaling its taxable base to a
    ''' 30.4166-day month. It applies the bracket tables to that monthly figure and scales each
    ''' result back to the period's days. Unlike d_51_ISPT_Proyecta, it uses no monthly
    ''' accumulations, subtracts subsidy as well as credit, and on error only shows the message, so
    ''' callers never see the exception.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONTROL = mTRABAJADOR

            With mCONCEPTOS

                Dim lim_inf As Double
                Dim cuota_fija As Double
                Dim excedente As Double
                Dim tMARGINAL As Double
                Dim lim_inf_sub As Double
                Dim cuota_fija_sub As Double
                Dim excedente_sub As Double
                Dim REMANENTE As Double
                Dim TOTAL_DIAS_PERIODO As Double

                '[Proyetar para 30.4166 dias]
                Dim DIAS_PROYECTAR As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta
                ' The month length used by every projection and scale-back below is the 30.4166
                ' assigned here.
                DIAS_PROYECTAR = 30.4166

                '[Proyecta la base gravable]
                TOTAL_DIAS_PERIODO = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total

                '**********************************************************************************************
                '**********************************************************************************************

                '[Calcula I.S.R. Para la base gravable del mes]
                Dim BaseCalc = (mCONCEPTOS("PGR1").Total / TOTAL_DIAS_PERIODO) * DIAS_PROYECTAR
                ' Period days are nominal days plus DPEND days; a base of 5000 over 15 days
                ' projects to 5000 / 15 × 30.4166 ≈ 10138.87. This override reads the Cap values
                ' without checking Capturado: the first nonzero one replaces PGR1's total, and the
                ' projection is redone from it.
                If mCONCEPTOS("PGR1").Cap1 Then         ' BASE GRAVABLE
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                    BaseCalc = (mCONCEPTOS("PGR1").Total / TOTAL_DIAS_PERIODO) * DIAS_PROYECTAR
                ElseIf mCONCEPTOS("PGR1").Cap2 Then
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                    BaseCalc = (mCONCEPTOS("PGR1").Total / TOTAL_DIAS_PERIODO) * DIAS_PROYECTAR
                ElseIf mCONCEPTOS("PGR1").Cap3 Then
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                    BaseCalc = (mCONCEPTOS("PGR1").Total / TOTAL_DIAS_PERIODO) * DIAS_PROYECTAR
                End If

                ' With zero days, the Double divisions above give infinity or NaN rather than an
                ' exception. Forcing the base to 0 keeps the table lookups on a finite value, and
                ' because IMP1, SUBS, SUBN and CRED are each multiplied by the day count, their
                ' computed values come out 0.
                If TOTAL_DIAS_PERIODO = 0 Then BaseCalc = 0

                Dim tabla = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseCalc)
                Dim tabla_subsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseCalc)
                Dim tabla_credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseCalc)

                'ISR
                lim_inf = tabla.LimiteInferior
                cuota_fija = tabla.CuotaFija
                excedente = tabla.Excedente / 100
                tMARGINAL = (BaseCalc - lim_inf) * excedente + cuota_fija
                ' Monthly tax is turned back into a period amount by dividing by the month length
                ' and multiplying by the period's days; 900 monthly over 15 days gives 900 /
                ' 30.4166 × 15 ≈ 443.84.
                mCONCEPTOS("IMP1").Total = (tMARGINAL / DIAS_PROYECTAR) * TOTAL_DIAS_PERIODO

                ' Unlike the PGR1 and CRED overrides, this one checks Capturado first; inside it,
                ' the first nonzero Cap wins.
                If mCONCEPTOS("IMP1").Capturado Then
                    If mCONCEPTOS("IMP1").Cap1 Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                    ElseIf mCONCEPTOS("IMP1").Cap2 Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2
                    ElseIf mCONCEPTOS("IMP1").Cap3 Then
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3
                    End If
                End If

                'SUBS
                lim_inf_sub = tabla_subsidio.LimiteInferior
                cuota_fija_sub = tabla_subsidio.CuotaFija
                excedente_sub = tabla_subsidio.Excedente / 100

                'Calcula Subsidio y subsidio NO utlizado
                Dim subs As Double = ((BaseCalc - lim_inf_sub) * excedente * excedente_sub + cuota_fija_sub) * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio
                ' SUBS is the subsidy expression scaled by the FactorSubcidio parameter, and SUBN
                ' is the part that factor leaves out (0 when the factor is 1). Both are prorated
                ' to the period's days.
                mCONCEPTOS("SUBS").Total = (subs / DIAS_PROYECTAR) * TOTAL_DIAS_PERIODO
                mCONCEPTOS("SUBN").Total = (((BaseCalc - lim_inf_sub) * excedente * excedente_sub + cuota_fija_sub - subs) / DIAS_PROYECTAR) * TOTAL_DIAS_PERIODO

                'TABLA DE CREDITO
                REMANENTE = tabla_credito.CuotaFija
                ' Credit is the bracket's fixed amount prorated to the period's days; the override
                ' that follows reads the Cap values without checking Capturado.
                mCONCEPTOS("CRED").Total = (REMANENTE / DIAS_PROYECTAR) * TOTAL_DIAS_PERIODO

                If mCONCEPTOS("CRED").Cap1 Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                ElseIf mCONCEPTOS("CRED").Cap2 Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2
                ElseIf mCONCEPTOS("CRED").Cap3 Then
                    mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3
                End If

                '**********************************************************************************************
                '**********************************************************************************************


                Dim IMPUESTO_A_RETENER = mCONCEPTOS("IMP1").Total - (mCONCEPTOS("SUBS").Total + mCONCEPTOS("CRED").Total)

                ' Subsidy and credit both reduce the tax. A zero result falls to the Else branch,
                ' so 51 and 51A are both set every time, and 51A takes a negative or zero amount.
                If IMPUESTO_A_RETENER > 0 Then
                    'Es el A Retener
                    mCONCEPTOS("51").Total = IMPUESTO_A_RETENER
                    mCONCEPTOS("51A").Total = 0
                Else
                    mCONCEPTOS("51").Total = 0
                    'Es el De Mas
                    mCONCEPTOS("51A").Total = IMPUESTO_A_RETENER
                End If

                ' Captured withholding replaces 51 but, unlike d_51_ISPT_Proyecta, leaves 51A as
                ' computed.
                If mCONCEPTOS("51").Capturado Then
                    If mCONCEPTOS("51").Cap1 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                    ElseIf mCONCEPTOS("51").Cap2 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                    ElseIf mCONCEPTOS("51").Cap3 Then
                        mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                    End If
                End If

                ' No Capturado check here: any nonzero Cap on 51A replaces its total, and 51 is
                ' not cleared.
                If mCONCEPTOS("51A").Cap1 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                ElseIf mCONCEPTOS("51A").Cap2 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                ElseIf mCONCEPTOS("51A").Cap3 Then
                    mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                End If

            End With

        Catch ex As Exception
            ' The error is only shown, not rethrown, so the concepts keep whatever was written
            ' before the failure and the caller carries on.
            MessageBox.Show("d_51_ISPT_SA_ (" + mTRABAJADOR.Clave.Trim() + "): " & ex.Message)
        End Try

    End Function

#End Region

#Region "ART. 151 LIGEZ 89 "

#End Region

#Region "ART. 141 LIGEZ 89 "
    ''' <summary>
    ''' Computes the extra withholding 51B for concepts 30, 21 and 29 when they are marked
    ''' Reglamento 86. Each taxable annual amount becomes a 30-day share that is added to a month of
    ''' salary. The tax increase this causes, divided by the share, gives an effective rate that is
    ''' applied to the whole annual amount, and the three results are summed into 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim base_d21_C86 As Double, tasa_d21_c86 As Double, ISR_d21_c86 As Double               'Guarda la base, la tasa
        Dim base_d29_C86 As Double, tasa_d29_c86 As Double, ISR_d29_c86 As Double               'de  impuestos  y el RETENIDO(ISR)
        Dim base_d30_C86 As Double, tasa_d30_c86 As Double, ISR_d30_c86 As Double
        Dim mISPT As New CLS_IMPUESTOS
        Dim mISPT_c86_d30 As New CLS_IMPUESTOS
        Dim mISPT_D_21_c86 As New CLS_IMPUESTOS
        Dim dias_laborar As Integer
        Dim concepto As CLS_COLLECTION_CONCEPTOS

        Try

            With mCONCEPTOS
                concepto = mCONCEPTOS
                ISR_d30_c86 = 0
                ISR_d21_c86 = 0
                ISR_d29_c86 = 0
                ' The reference month is 30 days of daily salary; mISPT holds the tax on that
                ' salary alone and is the baseline for all three increments.
                dias_laborar = 30

                'Base mensual
                Dim BASE = mTRABAJADOR.SueldoDiario * dias_laborar
                'calcula ISR30 sin salario gravable
                mISPT.CalculoReglamento113SinSubsEmp_(BASE)

                ' A captured 51B supplies this amount directly; otherwise concept 30's taxable
                ' part is its total less the exempt EX30.
                If concepto("30").Reglamento = 86 Then
                    If concepto("51B").Capturado Then
                        ISR_d30_c86 = concepto("51B").Cap1
                    Else
                        base_d30_C86 = concepto("30").Total - (concepto("EX30").Total)
                        'proyetar
                        tasa_d30_c86 = (base_d30_C86 / 365) * dias_laborar
                        'CALCULA NUEVO BASE
                        Dim NEW_BASE = BASE + tasa_d30_c86

                        mISPT_c86_d30.CalculoReglamento113SinSubsEmp_(NEW_BASE)

                        'proyetando
                        Dim x = mISPT_c86_d30.ISPT - mISPT.ISPT
                        ' Worked case: a daily salary of 300 gives BASE 9000, and a taxable 7300
                        ' gives a share of 7300 / 365 × 30 = 600 and NEW_BASE 9600. If the tax
                        ' rises by 120, TTA is 0.2 and ISR_d30_c86 is 7300 × 0.2 = 1460. The zero
                        ' check skips the rate division when the taxable amount is 0.
                        If tasa_d30_c86 <> 0 Then
                            Dim TTA = x / tasa_d30_c86
                            ISR_d30_c86 = base_d30_C86 * TTA
                        Else
                            ISR_d30_c86 = 0
                        End If

                        'Si existe ajuste anual   por pagar acreditable no se tome el art. 86
                        If (concepto("890Z").Capturado Or concepto("590Z").Capturado) And (concepto("890Z").Cap1 <> 0 Or concepto("590Z").Cap1 <> 0) Then
                            ISR_d30_c86 = 0
                        End If

                    End If
                Else
                    ISR_d30_c86 = 0
                End If
                '21
                If concepto("21").Reglamento = 86 Then
                    ' Same increment method as concept 30, with EX21 as the exempt part.
                    base_d21_C86 = concepto("21").Total - (concepto("EX21").Total)
                    'proyectar
                    tasa_d21_c86 = base_d21_C86 / 365 * dias_laborar
                    'CALCULA NUEVO BASE
                    Dim NEW_BASE = BASE + tasa_d21_c86
                    mISPT_D_21_c86.CalculoReglamento113SinSubsEmp_(NEW_BASE)

                    '**********************************************************
                    'proyetando
                    Dim x = mISPT_D_21_c86.ISPT - mISPT.ISPT
                    If tasa_d21_c86 <> 0 Then
                        Dim TTA = x / tasa_d21_c86
                        ISR_d21_c86 = base_d21_C86 * TTA
                    Else
                        ISR_d21_c86 = 0
                    End If
                    '**********************************************************
                    '**********************************************************

                Else
                    ISR_d21_c86 = 0
                End If
                '29
                If concepto("29").Reglamento = 86 Then
                    ' Unlike 30 and 21, concept 29 subtracts no exempt amount. Reusing
                    ' mISPT_D_21_c86 recomputes its ISPT for the new base; concept 21's amount was
                    ' already copied into ISR_d21_c86 and is not affected.
                    base_d29_C86 = concepto("29").Total
                    'proyectar
                    tasa_d29_c86 = base_d29_C86 / 365 * dias_laborar
                    'CALCULA NUEVO BASE
                    Dim NEW_BASE = BASE + tasa_d29_c86
                    mISPT_D_21_c86.CalculoReglamento113SinSubsEmp_(NEW_BASE)

                    '**********************************************************
                    'proyetando

                    Dim x = mISPT_D_21_c86.ISPT - mISPT.ISPT
                    If tasa_d29_c86 <> 0 Then
                        Dim TTA = x / tasa_d29_c86
                        ISR_d29_c86 = base_d29_C86 * TTA
                    Else
                        ISR_d29_c86 = 0
                    End If
                    '**********************************************************
                    '**********************************************************
                Else
                    ISR_d29_c86 = 0
                End If

                ' A captured 51B wins over the three computed amounts; the computed sum is floored
                ' at 0, which matters when a tax increment x comes out negative.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    .Item("51B").Total = (ISR_d30_c86 + ISR_d21_c86 + ISR_d29_c86)
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If

                'Salume el tratamiento del A-86 en Periodos Especiales
                'y reparto de PTU

                If (mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2) Then
                    ' In periods flagged IsEspecial but not IsEspecial2, the regular withholding
                    ' concepts are cleared and 51B is left as the period's tax. This holds only if
                    ' it runs after the formulas that set them.
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("CLS_IXLEDOR.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C on the amount in PGR3 at the worker's effective rate, which is a month's tax
    ''' divided by a month's salary; a captured 51C replaces the computation.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim DIAS As Integer
        Dim BASE As Double
        Dim TASA As Double = 0
        Dim ISR_D37 As Double
        Dim mISPT As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS
                Dim ISPD_DIF As CLS_CONCEPTO = mCONCEPTOS("51C")

                'Tasa Global de I.S.R.
                If ISPD_DIF.Capturado Then
                    ' The first nonzero Cap wins; a capture with all three zero sets the total to
                    ' 0 instead of computing it.
                    If ISPD_DIF.Cap1 Then
                        ISPD_DIF.Total = ISPD_DIF.Cap1
                    ElseIf ISPD_DIF.Cap2 Then
                        ISPD_DIF.Total = ISPD_DIF.Cap2
                    ElseIf ISPD_DIF.Cap3 Then
                        ISPD_DIF.Total = ISPD_DIF.Cap3
                    Else
                        ISPD_DIF.Total = 0
                    End If
                Else
                    ' Uses the calendar length of the month holding the period's start date. A
                    ' daily salary of 200 in a 28-day February gives BASE 5600; a tax of 400 gives
                    ' a rate of about 0.0714, so a PGR3 of 1000 yields about 71.43.
                    DIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    BASE = mTRABAJADOR.SueldoDiario * DIAS
                    mISPT.CalculoReglamento113SinSubsEmp_(BASE)
                    ' If SueldoDiario is 0, BASE is 0 and the rate stays 0.
                    If BASE <> 0 Then TASA = mISPT.ISPT / BASE
                    ISR_D37 = mCONCEPTOS("PGR3").Total * TASA
                    ' A negative result is not kept in 51C: its magnitude goes to concept 800 and
                    ' 51C is set to 0.
                    If ISR_D37 < 0 Then
                        mCONCEPTOS("800").Total = ISR_D37 * -1
                        ISPD_DIF.Total = 0
                    Else
                        ISPD_DIF.Total = ISR_D37
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "OTROS ANTERIORES "

    ''' <summary>
    ''' Moves a captured annual adjustment from 51D into one of two concepts chosen by its sign,
    ''' then wipes the capture.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                Dim mCONCEPTOS_2 = mCONCEPTOS
                'Cálculo I.S.R.
                Dim AjusteAnual = mCONCEPTOS_2("51D")
                If AjusteAnual.Capturado Then
                    If AjusteAnual.Cap1 <> 0 Then
                        ' A negative Cap1 goes to 890Z as a positive amount, and a positive one
                        ' goes to 590Z; only their Total is written. For example, a Cap1 of −350
                        ' sets 890Z to 350.
                        If AjusteAnual.Cap1 < 0 Then
                            mCONCEPTOS_2("890Z").Total = AjusteAnual.Cap1 * (-1)
                        Else
                            If AjusteAnual.Cap1 > 0 Then
                                mCONCEPTOS_2("590Z").Total = AjusteAnual.Cap1
                            End If
                        End If
                    End If
                    ' Clearing every field and Capturado consumes the capture, so a second call
                    ' does nothing and a later d_51D_ISR_AJUSTE_ANUAL_ sees 51D as not captured. A
                    ' capture with Cap1 zero is cleared without moving anything.
                    .Item("51D").Cap1 = 0
                    .Item("51D").Cap2 = 0
                    .Item("51D").Cap3 = 0
                    .Item("51D").Total = 0
                    .Item("51D").Exento = 0
                    .Item("51D").Capturado = False
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51B from the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. With all
    ''' three zero, the total keeps whatever an earlier formula left in it, such as the amount
    ''' d_51x_REGLAMENTO_86_ computes.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOS_2 = mCONCEPTOS
            'Cálculo I.S.R.
            With mCONCEPTOS_2
                If .Item("51B").Cap1 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSaldos As CLS_SALDOS_COLLECTION)
        Dim lSaldo As CLS_SALDOS
        Dim ld_ajuste As Double
        Try

            ' When captured, only Cap1 is used: Cap2 and Cap3 are ignored, and a zero Cap1 gives
            ' 0.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' When not captured, each 51C balance row adds to the total: the scheduled
                ' Descuento while it is less than the balance, otherwise the remaining balance.
                ' Saldo 500 with Descuento 200 adds 200 and leaves 300, while Saldo 150 with
                ' Descuento 200 adds 150 and leaves 0. Because of +=, the total grows on top of
                ' any amount it already held, and with several rows Saldo ends with the last row's
                ' remainder.
                If Not mSaldos Is Nothing Then
                    For Each lSaldo In mSaldos
                        If lSaldo.ClaveConcepto = "51C" Then
                            'Verificar si ya se pago todo el credito, revisar que no haya descontado mas debido algun dia de falta
                            ld_ajuste = lSaldo.Saldo - lSaldo.Descuento
                            mCONCEPTOS("51C").Total += IIf(ld_ajuste > 0, lSaldo.Descuento, lSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(ld_ajuste > 0, ld_ajuste, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51E from the first nonzero of Cap1, Cap2 and Cap3 with no Capturado check; if all three
    ''' are zero, the total is left as it was.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTOS_DESPENSA = mCONCEPTOS

            'D51E COMPLEMENTO SUBSIDIO EMPLEO 
            With mCONCEPTOS_DESPENSA
                If .Item("51E").Cap1 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTOS 511"

    ''' <summary>
    ''' The routines in this region mostly share one pattern: a captured Cap1 becomes the total,
    ''' otherwise the existing total is kept. Exento and Gravado are zeroed, so the amount counts as
    ''' neither exempt nor taxable.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then .Item("51B").Total = .Item("51B").Cap1
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51C. When captured, it overwrites whatever d_51C_AJUSTE_CREDITO_ or
    ''' d_51xx_REGLAMENTO_79_ set, so call order decides which value remains.
    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then .Item("51C").Total = .Item("51C").Cap1
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern for 51D. After d_51D_AjusteAnualIspt has consumed a capture, Capturado is false
    ''' here and only the zeroing of Exento and Gravado happens.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then .Item("51D").Total = .Item("51D").Cap1
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51E, which d_51E_ComplementoSubsidioEmpleo also sets from any of its three
    ''' Cap values.
    ''' </summary>
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always 10% of 01A, with no capture override and no change to Exento or Gravado; an 01A of
    ''' 10000 gives 1000.
    ''' </summary>
    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim ISR_RET_HON As Double
                ISR_RET_HON = .Item("01A").Total * 0.1
                .Item("51G").Total = ISR_RET_HON
            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function

    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function

    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then .Item("51I").Total = .Item("51I").Cap1
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The uncaptured value is minus 16% of 01A, so an 01A of 10000 gives −1600.
    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped, so a 51J of −1600 gives 1066.67. It
                    ' reads 51J's current total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first
                    ' for this period's value to be used.
                    .Item("51F").Total = (.Item("51J").Total / 3 * 2) * -1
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
