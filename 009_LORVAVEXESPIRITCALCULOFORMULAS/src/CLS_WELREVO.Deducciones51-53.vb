' Computes payroll deduction concepts "51", "51A", "51B", "51C", "51D", "52" and "53" by reading
' and writing Total, Cap1–Cap3, Capturado and Saldo on the CLS_COLLECTION_CONCEPTOS passed to
' every method. Most methods follow one pattern: a captured value overrides the result, and
' otherwise the amount is derived from other concepts' Totals, from month accumulators in a second
' collection, and from tax tables or CLS_IMPUESTOS calculations. Several methods write the same
' keys (IMP1, CRED, 51, 51A, 51B), so whichever runs later decides the final value. No function
' assigns a return value, so results exist only in the collection. Each method catches its own
' exceptions and shows them in a message box, which can leave the collection partly updated.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DATOS
Imports System.Windows.Forms
Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills 51 (positive net tax) or 51A (net of zero or below). A captured 51 takes its first
    ''' nonzero capture. Otherwise the method builds a monthly perception, prices it with table 113
    ''' for the tax and table 115 for the credit, and nets the two. In the first month the results
    ''' are prorated to this run's days. In later months the amounts IMP1 and CRED already
    ''' accumulated this month are subtracted, so each run carries only the difference.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'nueva formula de ajuste anual de ISPT
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Try
            gTRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim ACUMULADOS_MENSUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Captures are tried in order Cap1, Cap2, Cap3, and a zero capture counts as unset. A
            ' captured 51 whose three captures are all zero ends with Total 0 and skips the whole
            ' calculation.
            If gCONCEPTOS.Item("51").Capturado = True Then
                If gCONCEPTOS.Item("51").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap1

                ElseIf gCONCEPTOS.Item("51").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap2
                ElseIf gCONCEPTOS.Item("51").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap3
                Else
                    gCONCEPTOS.Item("51").Total = 0
                End If
            Else
                Dim InferiorGravable As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim Gravable As Double
                Dim CRED As Double
                'Percepcion Mensual
                Dim TOTAL_DIAS = gCONCEPTOS.Item("DVIG").Total + gCONCEPTOS.Item("DIAS").Total _
                + gCONCEPTOS.Item("DPEND").Total + gCONCEPTOS.Item("DPXP").Total

                ' These month-accumulated day counts are used only by the month-end block further
                ' down.
                Dim Dias_Vigente_Ac = ACUMULADOS_MENSUALES.Item("DVIG").AcumuladoMensual
                Dim Dias_Pendiente_Ac = ACUMULADOS_MENSUALES.Item("DPEND").AcumuladoMensual
                Dim Dias_Incapacidad_Ac = ACUMULADOS_MENSUALES.Item("DIAS").AcumuladoMensual
                Dim Dias_Pxp_Ac = ACUMULADOS_MENSUALES.Item("DPXP").AcumuladoMensual

                Dim Percepcion_Monto As Double = 0
                ' In the first month, this run's PGR1 plus PSGR is divided by the run's days and
                ' multiplied by 30.4166. For example, 6000 over 15 days gives 6000/15*30.4166 =
                ' 12166.64. In later months, the current and accumulated PGR1 and PSGR are summed
                ' with no scaling. With no days, the first-month perception is 0.
                If gPERIODO.IsMesInicio() Then
                    ' Cuando es el primer mes de la planilla  NO TOMA INFO DE LAS ACUMULADAS
                    If TOTAL_DIAS > 0 Then
                        Percepcion_Monto = (gCONCEPTOS.Item("PGR1").Total + gCONCEPTOS.Item("PSGR").Total) / TOTAL_DIAS * 30.4166  'PARA QUE SE CUBRA TODO EL CICLO
                    Else
                        Percepcion_Monto = 0
                    End If
                Else
                    ' TRAE INFORMACIÓN DE LAS ACUMULADAS
                    Percepcion_Monto = gCONCEPTOS.Item("PGR1").Total + ACUMULADOS_MENSUALES.Item("PGR1").AcumuladoMensual _
                    + gCONCEPTOS.Item("PSGR").Total + ACUMULADOS_MENSUALES.Item("PSGR").AcumuladoMensual
                End If
                ' A captured PGR1 overwrites its Total and replaces the perception from the
                ' previous block in every month. It uses PGR1 alone, scaled by days, and drops
                ' PSGR and the accumulators. For example, Cap1 5000 over 10 days gives 15208.3.
                If gCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    gCONCEPTOS.Item("PGR1").Total = gCONCEPTOS.Item("PGR1").Cap1
                    Percepcion_Monto = If(TOTAL_DIAS > 0, gCONCEPTOS.Item("PGR1").Total / TOTAL_DIAS * 30.4166, 0)
                ElseIf gCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    gCONCEPTOS.Item("PGR1").Total = gCONCEPTOS.Item("PGR1").Cap2
                    Percepcion_Monto = If(TOTAL_DIAS > 0, gCONCEPTOS.Item("PGR1").Total / TOTAL_DIAS * 30.4166, 0)

                ElseIf gCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    gCONCEPTOS.Item("PGR1").Total = gCONCEPTOS.Item("PGR1").Cap3
                    Percepcion_Monto = If(TOTAL_DIAS > 0, gCONCEPTOS.Item("PGR1").Total / TOTAL_DIAS * 30.4166, 0)

                End If
                'obtenemos cada una de las tablas 
                Dim ISPT1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Percepcion_Monto)
                Dim TBL_SUB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Percepcion_Monto)
                Dim TBL_CRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Percepcion_Monto)
                'PARAMETROS DE CADA TABLA
                InferiorGravable = ISPT1.LimiteInferior
                CuotaFija = ISPT1.CuotaFija
                Excedente = ISPT1.Excedente / 100

                ' The excess over the row's lower limit is taxed at Excedente, which is stored as
                ' a percentage, and the fixed quota is added. For example, with limit 10000, quota
                ' 1000 and Excedente 20, a perception of 12166.64 gives 2166.64*0.20+1000 =
                ' 1433.33.
                Gravable = (Percepcion_Monto - InferiorGravable) * Excedente + CuotaFija
                If gPERIODO.IsMesInicio() Then
                    ' In the first month the monthly tax is prorated back to this run's days:
                    ' 1433.33/30.4166*15 = 706.85. In later months, the IMP1 already accumulated
                    ' this month is subtracted instead.
                    gCONCEPTOS.Item("IMP1").Total = Gravable / 30.4166 * TOTAL_DIAS
                Else
                    gCONCEPTOS.Item("IMP1").Total = Gravable - ACUMULADOS_MENSUALES.Item("IMP1").AcumuladoMensual
                End If

                ' On the computed path SUBS and SUBN are always cleared.
                gCONCEPTOS.Item("SUBS").Total = 0
                gCONCEPTOS.Item("SUBN").Total = 0

                ' The credit is the fixed quota of table 115 for the same perception. It is
                ' prorated or reduced by its accumulator in the same way as IMP1.
                CRED = TBL_CRED.CuotaFija
                If gPERIODO.IsMesInicio() Then
                    gCONCEPTOS.Item("CRED").Total = CRED / 30.4166 * TOTAL_DIAS
                Else
                    gCONCEPTOS.Item("CRED").Total = CRED - ACUMULADOS_MENSUALES.Item("CRED").AcumuladoMensual
                End If

                ' Only Cap1 is used for captured IMP1 and CRED. It replaces the computed value
                ' before the net is taken, so a capture changes 51 and 51A as well.
                If gCONCEPTOS.Item("IMP1").Capturado = True Then
                    gCONCEPTOS.Item("IMP1").Total = gCONCEPTOS.Item("IMP1").Cap1
                End If
                If gCONCEPTOS.Item("CRED").Capturado = True Then
                    gCONCEPTOS.Item("CRED").Total = gCONCEPTOS.Item("CRED").Cap1
                End If

                'TOTAL FINAL EN ELL MES AJUSTADO

                Dim TotalFinal = gCONCEPTOS.Item("IMP1").Total - gCONCEPTOS.Item("CRED").Total

                ' A positive net goes to 51 and clears 51A. A zero or negative net is stored as-is
                ' in 51A with 51 at 0. For example, IMP1 706.85 and CRED 800 give 51A = -93.15.
                If TotalFinal > 0 Then
                    gCONCEPTOS.Item("51").Total = TotalFinal
                    gCONCEPTOS.Item("51A").Total = 0
                Else
                    gCONCEPTOS.Item("51").Total = 0
                    gCONCEPTOS.Item("51A").Total = TotalFinal
                End If

                ' The block runs only in the period flagged as month end, and only when PERC is
                ' positive. Both operands of And are always evaluated.
                If gPERIODO.IsMesFin = True And gCONCEPTOS.Item("PERC").Total > 0 Then
                    'obtenemos los dias reales del mes 
                    Dim dias_mes As Integer = DateTime.DaysInMonth(Year(gPERIODO.FechaInicial), Month(gPERIODO.FechaInicial))
                    ' Days worked this run are DVIG+SEPD+DPEND+DIAS, less DAUS and the absolute
                    ' value of DINCAP. The same sum is then added from the month accumulators. For
                    ' example, 15+0+0+0-1 this run plus 14 accumulated gives 28.
                    Dim Dias_Actuales As Double = 0
                    'Agrupamos todos los Dias Laborados por el Trabajador tomando en cuenta las incidencias
                    Dias_Actuales += gCONCEPTOS.Item("DVIG").Total +
                            gCONCEPTOS.Item("SEPD").Total +
                            gCONCEPTOS.Item("DPEND").Total +
                            gCONCEPTOS.Item("DIAS").Total

                    'Descontamos todas las faltas del trabajador 
                    Dias_Actuales -= (gCONCEPTOS.Item("DAUS").Total + IIf(gCONCEPTOS.Item("DINCAP").Total < 0, gCONCEPTOS.Item("DINCAP").Total * -1, gCONCEPTOS.Item("DINCAP").Total))

                    'agregamos las acumuladas dias actuales--------------
                    Dias_Actuales += (Dias_Vigente_Ac +
                            ACUMULADOS_MENSUALES.Item("SEPD").AcumuladoMensual +
                            Dias_Pendiente_Ac +
                            Dias_Incapacidad_Ac)

                    ' The accumulated DINCAP is taken as an absolute value, matching the
                    ' current-run treatment, so a negative count still reduces the days.
                    Dias_Actuales -= (ACUMULADOS_MENSUALES.Item("DAUS").AcumuladoMensual + IIf(ACUMULADOS_MENSUALES.Item("DINCAP").AcumuladoMensual < 0, ACUMULADOS_MENSUALES.Item("DINCAP").AcumuladoMensual * -1, ACUMULADOS_MENSUALES.Item("DINCAP").AcumuladoMensual))
                    '----------------------------------------------------


                    If gTRABAJADOR.Aplica_Dev_ISR = True And gCONCEPTOS.Item("IMP1").Total < 0 Then
                        'PROCESAMOS DEVOLUCION DE ISR
                        gCONCEPTOS.Item("800").Total = gCONCEPTOS.Item("IMP1").Total * -1
                        ' When Aplica_Dev_ISR is set and IMP1 is negative, the negative tax moves
                        ' to 800 as a positive amount. 51A then becomes the credit per calendar
                        ' day times the days worked, negated. For example, CRED 400 in a 30-day
                        ' month with 28 days gives 51A = -373.33.
                        gCONCEPTOS.Item("51").Total = 0
                        gCONCEPTOS.Item("51A").Total = (gCONCEPTOS.Item("CRED").Total / dias_mes) * Dias_Actuales * -1


                        If gCONCEPTOS.Item("PERC").Total <= 0 Then
                            gCONCEPTOS.Item("IMP1").Total = 0
                            gCONCEPTOS.Item("CRED").Total = 0
                            gCONCEPTOS.Item("800").Total = 0
                        End If
                    ElseIf gTRABAJADOR.Aplica_Dev_ISR = False And gCONCEPTOS.Item("IMP1").Total < 0 Then
                        ' Without Aplica_Dev_ISR, a negative IMP1 clears IMP1, CRED, 51 and 51A,
                        ' so no negative amount is carried.
                        gCONCEPTOS.Item("IMP1").Total = 0
                        gCONCEPTOS.Item("CRED").Total = 0
                        gCONCEPTOS.Item("51").Total = 0
                        gCONCEPTOS.Item("51A").Total = 0

                    End If


                End If


                ' A 51A capture is applied last, taking the first nonzero of Cap1, Cap2 and Cap3.
                ' It overrides the net and the month-end results. All-zero captures leave the
                ' computed 51A.
                If gCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap1

                ElseIf gCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap2
                ElseIf gCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The worker's Clave is included so that a failure can be traced to one worker.
            MessageBox.Show("d_51_ISR_ (" + gTRABAJADOR.Clave.Trim() + "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month's tax over the runs still left in the month. The method estimates the
    ''' full-month perception, taxes it, subtracts what is already accumulated, and spreads the
    ''' remainder evenly over the remaining runs. Captures of PGR1, IMP1, CRED, 51 and 51A override
    ''' their computed parts.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'nueva formula de ajuste anual de ISPT
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Try
            gTRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim gANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            'Dias Calculados para el pago del ISPT 
            Dim Dias_Ac As Integer = gPERIODO.SecuenciasMes - gPERIODO.SecuenciaActual + 1
            If Dias_Ac <= 0 Then
                ' Dias_Ac counts the remaining runs including the current one. For example, 4 runs
                ' with the current run at 2 gives 3. It is forced to at least 1 so that the later
                ' divisions never divide by zero or a negative number.
                Dias_Ac = 1
            End If
            Dim InferiorGravable As Double
            Dim CuotaFija As Double
            Dim Excedente As Double
            Dim Gravable As Double
            Dim CRED As Double
            'Percepcion Mensual

            Dim PERCEPCION_MENSUAL As Double
            ' A captured PGR1 is taken as the whole monthly perception. Otherwise the current
            ' run's PGR1 is assumed to repeat for every remaining run and is added to the
            ' accumulated amount. For example, 3000*3 + 3000 accumulated = 12000.
            If gCONCEPTOS.Item("PGR1").Capturado = True Then
                gCONCEPTOS.Item("PGR1").Total = gCONCEPTOS.Item("PGR1").Cap1
                PERCEPCION_MENSUAL = gCONCEPTOS.Item("PGR1").Total
            Else
                PERCEPCION_MENSUAL = gCONCEPTOS.Item("PGR1").Total * Dias_Ac
                PERCEPCION_MENSUAL += gANUALES.Item("PGR1").AcumuladoMensual
            End If
            ' A nonpositive PGR1 clears IMP1, CRED and SUBS. The net below is then 0, and a net of
            ' exactly 0 matches neither branch, so 51 and 51A keep whatever Totals they already
            ' had.
            If gCONCEPTOS.Item("PGR1").Total <= 0 Then
                gCONCEPTOS.Item("IMP1").Total = 0
                gCONCEPTOS.Item("CRED").Total = 0
                gCONCEPTOS.Item("SUBS").Total = 0
            Else
                'obtenemos cada una de las tablas 
                Dim ISPT1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPCION_MENSUAL)
                Dim TBL_SUB As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPCION_MENSUAL)
                Dim TBL_CRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPCION_MENSUAL)

                'PARAMETROS DE CADA TABLA
                If gCONCEPTOS.Item("IMP1").Capturado = False Then
                    InferiorGravable = ISPT1.LimiteInferior
                    CuotaFija = ISPT1.CuotaFija
                    Excedente = ISPT1.Excedente / 100
                    Gravable = (PERCEPCION_MENSUAL - InferiorGravable) * Excedente + CuotaFija
                    gCONCEPTOS.Item("IMP1").Total = Gravable - gANUALES.Item("IMP1").AcumuladoMensual
                Else
                    gCONCEPTOS.Item("IMP1").Total = gCONCEPTOS.Item("IMP1").Cap1

                End If

                If gCONCEPTOS.Item("CRED").Capturado = False Then
                    CRED = TBL_CRED.CuotaFija
                    gCONCEPTOS.Item("CRED").Total = CRED - gANUALES.Item("CRED").AcumuladoMensual
                Else
                    gCONCEPTOS.Item("CRED").Total = gCONCEPTOS.Item("CRED").Cap1
                End If
                ' The remaining amount is split evenly over the remaining runs: 1050/3 = 350 per
                ' run. Captured Cap1 values for IMP1 and CRED are divided in the same way.
                gCONCEPTOS.Item("IMP1").Total = gCONCEPTOS.Item("IMP1").Total / Dias_Ac
                gCONCEPTOS.Item("CRED").Total = gCONCEPTOS.Item("CRED").Total / Dias_Ac
            End If


            'TOTAL FINAL EN ELL MES AJUSTADO
            Dim TotalFinal = gCONCEPTOS.Item("IMP1").Total - gCONCEPTOS.Item("CRED").Total
            If TotalFinal > 0 Then
                gCONCEPTOS.Item("51").Total = TotalFinal
                gCONCEPTOS.Item("51A").Total = 0
            ElseIf TotalFinal < 0 Then
                gCONCEPTOS.Item("51").Total = 0
                gCONCEPTOS.Item("51A").Total = TotalFinal
            End If
            ' Captures are checked in order, 51 first and then 51A. When both are captured, 51A
            ' takes its Cap1 and 51 ends at 0.
            If gCONCEPTOS.Item("51").Capturado = True Then
                gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap1
                gCONCEPTOS.Item("51A").Total = 0
            End If
            If gCONCEPTOS.Item("51A").Capturado = True Then
                gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap1
                gCONCEPTOS.Item("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" + gTRABAJADOR.Clave.Trim() + "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole calculation, including the Operacion string, to
    ''' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto. Its errors are shown without the worker's Clave.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        'nueva formula de ajuste anual de ISPT

        Try

            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prices concepts 31 (less EX31), 31C, 03 and 04A when their Reglamento is 86, and stores the
    ''' sum in 51B. Each concept's amount is scaled by /365*30.4 and added to a monthly wage of
    ''' SueldoDiario times the days in the period's starting month. The extra tax over the wage-only
    ''' tax, divided by the added portion, gives an effective rate that is applied to the full
    ''' amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ISPT As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Dim ISPTCAL As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Dim ISR As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim ISPT31 As Double
            Dim ISPT31C As Double
            Dim ISPT30 As Double
            Dim ISPT_04A As Double


            Dim dias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim GravadoMensual As Double = mTRABAJADOR.SueldoDiario * dias

            ' ISPT keeps the wage-only tax as the baseline for every concept. ISPTCAL is reused
            ' and recalculated before each subtraction, so its ISPT always reflects the latest
            ' call.
            ISPT.CalculoReglamento113SinSubsEmp_(GravadoMensual)

            If gCONCEPTOS.Item("31").Reglamento = 86 Then
                Dim ConceptoISR31 As Double = (gCONCEPTOS.Item("31").Total - gCONCEPTOS.Item("EX31").Total)
                Dim gravISR31 As Double = ConceptoISR31 / 365 * 30.4

                Dim GravadoMensual31 As Double = GravadoMensual + gravISR31

                ISPTCAL.CalculoReglamento113SinSubsEmp_(GravadoMensual31)

                ' For example, a wage of 300 over 31 days gives 9300. An amount of 12000 adds
                ' 12000/365*30.4 = 999.45. If the tax is 800 at 9300 and 1000 at 10299.45, the
                ' rate is 200/999.45 = 0.2001, and the part is 12000*0.2001 = 2401.3.
                Dim IMPCAL31 As Double = ISPTCAL.ISPT - ISPT.ISPT
                Dim TasaISR31 As Double

                ' A zero portion would divide by zero, so that concept contributes 0. Concepts
                ' whose Reglamento is not 86 also contribute 0.
                If gravISR31 <> 0 Then
                    TasaISR31 = IMPCAL31 / gravISR31
                    ISPT31 = ConceptoISR31 * TasaISR31

                Else
                    ISPT31 = 0

                End If


            Else
                ISPT31 = 0
            End If

            If gCONCEPTOS.Item("31C").Reglamento = 86 Then
                Dim ConceptoISR31C As Double = gCONCEPTOS.Item("31C").Total
                Dim gravISR31C As Double = ConceptoISR31C / 365 * 30.4

                Dim GravadoMensual31C As Double = GravadoMensual + gravISR31C

                ISPTCAL.CalculoReglamento113SinSubsEmp_(GravadoMensual31C)

                Dim IMPCAL31C As Double = ISPTCAL.ISPT - ISPT.ISPT
                Dim TasaISR31C As Double

                If gravISR31C <> 0 Then
                    TasaISR31C = IMPCAL31C / gravISR31C
                    ISPT31C = ConceptoISR31C * TasaISR31C

                Else

                    ISPT31C = 0
                End If


            Else
                ISPT31C = 0
            End If

            If gCONCEPTOS.Item("03").Reglamento = 86 Then
                Dim ConceptoISR3 As Double = gCONCEPTOS.Item("03").Total
                Dim gravISR3 As Double = ConceptoISR3 / 365 * 30.4


                Dim GravadoMensual3 As Double = GravadoMensual + gravISR3

                ISPTCAL.CalculoReglamento113SinSubsEmp_(GravadoMensual3)

                Dim IMPCAL3 As Double = ISPTCAL.ISPT - ISPT.ISPT
                Dim TasaISR3 As Double

                If gravISR3 <> 0 Then
                    TasaISR3 = IMPCAL3 / gravISR3
                    ISPT30 = ConceptoISR3 * TasaISR3

                Else
                    ISPT30 = 0
                End If

            Else

                ISPT30 = 0

            End If
            If gCONCEPTOS.Item("04A").Reglamento = 86 Then
                Dim ConceptoISR04A As Double = gCONCEPTOS.Item("04A").Total
                Dim gravISR04A As Double = ConceptoISR04A / 365 * 30.4


                Dim GravadoMensual04A As Double = GravadoMensual + gravISR04A

                ISPTCAL.CalculoReglamento113SinSubsEmp_(GravadoMensual04A)

                Dim IMPCAL04A As Double = ISPTCAL.ISPT - ISPT.ISPT
                Dim TasaISR04A As Double

                If gravISR04A <> 0 Then
                    TasaISR04A = IMPCAL04A / gravISR04A
                    ISPT_04A = ConceptoISR04A * TasaISR04A

                Else
                    ISPT_04A = 0
                End If

            Else

                ISPT_04A = 0

            End If
            ' 51B is overwritten, not added to, so any earlier value in its Total is lost.
            gCONCEPTOS.Item("51B").Total = ISPT31 + ISPT30 + ISPT31C + ISPT_04A

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the same incremental-rate method to concepts 30 (less EX30), 21 (less EX21) and 03.
    ''' Here the month is fixed at 30 days and amounts are scaled by /365*30. The sum replaces 51B.
    ''' In periods that are IsEspecial but not IsEspecial2, the method also clears 51, 51A, IMP1 and
    ''' CRED.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ISPT As CLS_IMPUESTOS = New CLS_IMPUESTOS


        Dim ISPTCAL As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Dim ISR As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim ISPT32 As Double
            Dim ISPT_21 As Double
            Dim ISPT_03 As Double

            Dim dias As Integer = 30
            Dim GravadoMensual As Double = mTRABAJADOR.SueldoDiario * dias

            ISPT.CalculoReglamento113SinSubsEmp_(GravadoMensual)

            If gCONCEPTOS.Item("30").Reglamento = 86 Then
                ' A captured 51B supplies concept 30's part directly from Cap1, skipping the
                ' calculation.
                If gCONCEPTOS.Item("51B").Capturado = True Then
                    ISPT32 = gCONCEPTOS.Item("51B").Cap1
                Else

                    Dim ConceptoISR32 As Double = (gCONCEPTOS.Item("30").Total - gCONCEPTOS.Item("EX30").Total)
                    Dim gravISR32 As Double = ConceptoISR32 / 365 * 30

                    Dim GravadoMensual32 As Double = GravadoMensual + gravISR32

                    ISPTCAL.CalculoReglamento113SinSubsEmp_(GravadoMensual32)

                    Dim IMPCAL32 As Double = ISPTCAL.ISPT - ISPT.ISPT
                    Dim TasaISR32 As Double

                    If gravISR32 <> 0 Then
                        TasaISR32 = IMPCAL32 / gravISR32
                        ISPT32 = ConceptoISR32 * TasaISR32

                    Else
                        ISPT32 = 0
                    End If
                    ' When 890Z or 590Z is captured and either has a nonzero Cap1, concept 30
                    ' contributes nothing to 51B.
                    If (gCONCEPTOS.Item("890Z").Capturado = True Or gCONCEPTOS.Item("590Z").Capturado) And (gCONCEPTOS.Item("890Z").Cap1 <> 0 Or gCONCEPTOS.Item("590Z").Cap1 <> 0) Then
                        ISPT32 = 0
                    End If

                End If
            Else
                ISPT32 = 0
            End If

            If gCONCEPTOS.Item("21").Reglamento = 86 Then
                ' A nonzero 51B Cap1 skips the calculation for concept 21, and the same check
                ' applies to 03 below, so their parts stay 0.
                If gCONCEPTOS.Item("51B").Cap1 <> 0 Then
                    gCONCEPTOS.Item("5B").Total = gCONCEPTOS.Item("5B").Cap1
                Else
                    Dim ConceptoISR22 As Double = (gCONCEPTOS.Item("21").Total - gCONCEPTOS.Item("EX21").Total)
                    Dim gravISR22 As Double = ConceptoISR22 / 365 * 30


                    Dim GravadoMensual22 As Double = GravadoMensual + gravISR22


                    ' ISR serves as the recalculated object for 21 and 03, while ISPT still holds
                    ' the 30-day wage-only baseline.
                    ISR.CalculoReglamento113SinSubsEmp_(GravadoMensual22)

                    Dim IMPCAL22 As Double = ISR.ISPT - ISPT.ISPT
                    Dim TasaISR22 As Double

                    If gravISR22 <> 0 Then
                        TasaISR22 = IMPCAL22 / gravISR22
                        ISPT_21 = ConceptoISR22 * TasaISR22

                    Else
                        ISPT_21 = 0
                    End If
                End If

            Else
                ISPT_21 = 0
            End If


            If gCONCEPTOS.Item("03").Reglamento = 86 Then
                If gCONCEPTOS.Item("51B").Cap1 <> 0 Then
                    gCONCEPTOS.Item("5B").Total = gCONCEPTOS.Item("5B").Cap1
                Else
                    Dim ConceptoISR03 As Double = gCONCEPTOS.Item("03").Total
                    Dim gravISR03 As Double = ConceptoISR03 / 365 * 30

                    Dim GravadoMensual03 As Double = GravadoMensual + gravISR03


                    ISR.CalculoReglamento113SinSubsEmp_(GravadoMensual03)

                    Dim IMPCAL03 As Double = ISR.ISPT - ISPT.ISPT
                    Dim TasaISR03 As Double

                    If gravISR03 <> 0 Then
                        TasaISR03 = IMPCAL03 / gravISR03
                        ISPT_03 = ConceptoISR03 * TasaISR03

                    Else
                        ISPT_03 = 0
                    End If
                End If

            Else
                ISPT_03 = 0
            End If
            gCONCEPTOS.Item("51B").Total = ISPT32 + ISPT_21 + ISPT_03
            ' In these special periods only the 51B result survives; the regular net tax concepts
            ' are cleared even if another method set them.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                gCONCEPTOS.Item("51A").Total = 0
                gCONCEPTOS.Item("51").Total = 0
                gCONCEPTOS.Item("IMP1").Total = 0
                gCONCEPTOS.Item("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes the ratio of CalculoReglamento113_'s tax to the month's wage (SueldoDiario times the
    ''' days in the starting month) as a flat rate, and applies it to PGR3 to fill 51C. A zero
    ''' SueldoDiario makes the divisor zero. Double division then yields NaN or infinity rather than
    ''' an exception, and that value is written to 51C.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ISR As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim GravadoMensual As Double = mTRABAJADOR.SueldoDiario * dias
            Dim TasaISR As Double = 0
            ISR.CalculoReglamento113_(GravadoMensual)
            TasaISR = ISR.ISPT / GravadoMensual
            Dim TotalISR As Double = gCONCEPTOS.Item("PGR3").Total * TasaISR
            gCONCEPTOS.Item("51C").Total = TotalISR
        Catch ex As Exception
            MessageBox.Show("CLS_WELREVO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51D is split by sign. A negative Cap1 becomes a positive 890Z, and a positive
    ''' Cap1 becomes 590Z. 51D is then fully reset, Capturado included, so a second call in the same
    ''' run changes nothing. A zero Cap1 only resets 51D.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gConcepto As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If gConcepto.Capturado Then
                'Existe el registro 
                If gConcepto.Cap1 <> 0 Then
                    If gConcepto.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = gConcepto.Cap1 * -1
                    ElseIf gConcepto.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = gConcepto.Cap1
                    End If
                End If
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into 51B. When all three are zero, 51B's
    ''' Total is left as it was rather than set to 0.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim gconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gconceptos.Item("51B").Cap1 <> 0 Then
                gconceptos.Item("51B").Total = gconceptos.Item("51B").Cap1
            ElseIf gconceptos.Item("51B").Cap2 <> 0 Then
                gconceptos.Item("51B").Total = gconceptos.Item("51B").Cap2
            ElseIf gconceptos.Item("51B").Cap3 <> 0 Then
                gconceptos.Item("51B").Total = gconceptos.Item("51B").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1, or 0. Otherwise each balance record for 51C adds to the existing
    ''' Total. If the balance exceeds the scheduled discount, the discount is added and the
    ''' remainder stays as Saldo. If not, the whole balance is added and Saldo becomes 0. For
    ''' example, balance 1000 and discount 300 adds 300 and leaves 700, while balance 200 and
    ''' discount 300 adds 200 and leaves 0. With several matching records, Saldo keeps the last
    ''' record's value. With no balances collection, nothing changes.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado = True Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then
                    For Each SALDO As CLS_SALDOS In mSALDOS
                        If SALDO.ClaveConcepto = "51C" Then
                            Dim SDAJUSTE As Double = SALDO.Saldo - SALDO.Descuento
                            mCONCEPTOS.Item("51C").Total += IIf(SDAJUSTE > 0, SALDO.Descuento, SALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(SDAJUSTE > 0, SDAJUSTE, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 52 from the first nonzero capture. Otherwise, and only when concept 01 is positive, it
    ''' is computed from the rate row in dbPORCIMSS. The base is UMA_Diario when 52's AplicaUma is
    ''' "SI" and SalarioMinimoDf otherwise. An integrated wage below SalarioMinimoDf*1.0452 gives 0.
    ''' When 01 is not positive and nothing is captured, 52 and 52A are left unchanged.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim UMA As Double = IIf(gCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim UMA2 As Double = IIf(gCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If gCONCEPTOS.Item("52").Cap1 <> 0 Then
                gCONCEPTOS.Item("52").Total = gCONCEPTOS.Item("52").Cap1

            ElseIf gCONCEPTOS.Item("52").Cap2 <> 0 Then
                gCONCEPTOS.Item("52").Total = gCONCEPTOS.Item("52").Cap2
            ElseIf gCONCEPTOS.Item("52").Cap3 <> 0 Then
                gCONCEPTOS.Item("52").Total = gCONCEPTOS.Item("52").Cap3
            ElseIf gCONCEPTOS.Item("01").Total > 0 Then
                If gTRABAJADOR.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    gCONCEPTOS.Item("52").Total = 0
                    gCONCEPTOS.Item("52A").Total = 0
                Else
                    Dim PrimaAguinaldo As Double = ((gCONCEPTOS.Item("DIAS").Total * gCONCEPTOS.Item("21").Total) + gCONCEPTOS.Item("30").Total) / 365
                    Dim PrimaVacaciones As Double = (gCONCEPTOS.Item("10").Total + gCONCEPTOS.Item("19").Total + gCONCEPTOS.Item("18").Total + gCONCEPTOS.Item("17").Total + gCONCEPTOS.Item("45").Total) / gTRABAJADOR.DiasTrabajados
                    Dim SueldoDiario As Double = gTRABAJADOR.SueldoIntegrado + 0
                    Dim tablaStts As DataRow()
                    Dim tablaSt As DataRow
                    ' The newest rate row dated on or before the period's end is used. With no
                    ' row, every rate and cap is zero.
                    tablaStts = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    Dim POBRERO_DEDUCIBLE As Double
                    Dim ENFERMEDAD_PD3_CUOTAFIJA As Double
                    Dim ENFERMEDAD_PD3_EXCEDENTE As Double
                    Dim INVALIDEZ As Double
                    Dim CESANTA_VEJEZ As Double
                    Dim TOPE_CV As Integer
                    Dim TOPE_CF As Integer
                    If (tablaStts.Length > 0) Then
                        tablaSt = tablaStts(0)
                        ' DBNull columns become 0. The two caps are assigned to Integer variables,
                        ' so a fractional cap is rounded.
                        POBRERO_DEDUCIBLE = IIf(Not IsDBNull(tablaSt("cpt")), tablaSt("cpt"), 0)
                        ENFERMEDAD_PD3_CUOTAFIJA = IIf(Not IsDBNull(tablaSt("pdt")), tablaSt("pdt"), 0)
                        ENFERMEDAD_PD3_EXCEDENTE = IIf(Not IsDBNull(tablaSt("crpt")), tablaSt("crpt"), 0)
                        INVALIDEZ = IIf(Not IsDBNull(tablaSt("ivt")), tablaSt("ivt"), 0)
                        CESANTA_VEJEZ = IIf(Not IsDBNull(tablaSt("cvt")), tablaSt("cvt"), 0)
                        TOPE_CV = IIf(Not IsDBNull(tablaSt("cvst")), tablaSt("cvst"), 0)
                        TOPE_CF = IIf(Not IsDBNull(tablaSt("ivst")), tablaSt("ivst"), 0)
                    End If

                    Dim PD2F As Double
                    Dim PD2V As Double
                    Dim InvalidezVida As Double
                    Dim TOTAL_IV As Double
                    Dim TOTAL_CV As Double

                    ' The day counts are stored as Integer, which rounds fractional totals. The
                    ' three uncapped parts below multiply by TotalDias plus the DAUS total, while
                    ' the two capped parts use TotalDias only.
                    Dim TotalDias As Integer = gCONCEPTOS.Item("DVIG").Total + gCONCEPTOS.Item("DPEND").Total + gCONCEPTOS.Item("DIAS").Total + gCONCEPTOS.Item("DPXP").Total
                    Dim DINCAP As Integer = gCONCEPTOS.Item("DAUS").Total
                    Dim DPXP As Integer = gCONCEPTOS.Item("DINCAP").Total

                    ' Only the integrated wage above three times the base pays the cpt rate, and a
                    ' wage under that threshold gives 0. For example, a wage of 500, base 100,
                    ' rate 0.4 and 15 days gives (500-300)*0.004*15 = 12.
                    PD2F = (SueldoDiario - (UMA * 3)) * (POBRERO_DEDUCIBLE / 100) * (TotalDias + DINCAP)
                    If PD2F < 0 Then
                        PD2F = 0
                    End If

                    PD2V = SueldoDiario * (ENFERMEDAD_PD3_CUOTAFIJA / 100) * (TotalDias + DINCAP)
                    InvalidezVida = SueldoDiario * (ENFERMEDAD_PD3_EXCEDENTE / 100) * (TotalDias + DINCAP)

                    ' A wage at or above the cap times the base is charged on cap*base instead. A
                    ' missing rate row makes the cap 0, and because the wage is then always at or
                    ' above the limit, the part becomes 0.
                    If gTRABAJADOR.SueldoIntegrado >= TOPE_CF * UMA Then
                        TOTAL_IV = (UMA * TOPE_CF * (INVALIDEZ / 100) * TotalDias)
                    Else
                        TOTAL_IV = (gTRABAJADOR.SueldoIntegrado * (INVALIDEZ / 100)) * TotalDias
                    End If

                    If gTRABAJADOR.SueldoIntegrado >= TOPE_CV * UMA Then
                        TOTAL_CV = (UMA * TOPE_CV * (CESANTA_VEJEZ / 100) * TotalDias)
                    Else
                        TOTAL_CV = (gTRABAJADOR.SueldoIntegrado * (CESANTA_VEJEZ / 100)) * TotalDias
                    End If

                    If PD2F < 0 Then
                        PD2F = 0
                    End If

                    ' 52 is the sum of the five parts, and 52A is always cleared on this path.
                    gCONCEPTOS.Item("52").Total = PD2F + PD2V + InvalidezVida + TOTAL_IV + TOTAL_CV
                    gCONCEPTOS.Item("52A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 53 with a nonzero Cap1 sets both 53 and 45 to that value. A capture of 0 leaves
    ''' both untouched. Without a capture, 53 simply mirrors 45's current Total, so 45 must already
    ''' be computed when this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOS = mCONCEPTOS

            If gCONCEPTOS.Item("53").Capturado Then
                If gCONCEPTOS.Item("53").Cap1 <> 0 Then
                    gCONCEPTOS.Item("53").Total = gCONCEPTOS.Item("53").Cap1
                    gCONCEPTOS.Item("45").Total = gCONCEPTOS.Item("53").Cap1
                End If
            Else
                gCONCEPTOS.Item("53").Total = gCONCEPTOS.Item("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

End Class
