' Holds payroll formulas that read captured values, day counts and accumulated figures, then write
' results back into a worker's concept collection. Inputs come from the current-period items
' (mCONCEPTOS), the month's accumulated items (mANUALES.AcumuladoMensual), the period dates and
' flags, and the global gPARAMS02 parameters. Each method writes the Total, Exento or Gravado of
' fixed concept keys. Methods pass data to each other only through those items: 45 adds to PSGR,
' while 50 and 56B add to PGR1, and d_51_ISPT_ taxes PGR1 plus PSGR, so those must run first.
' Every method catches any exception, shows it in a MessageBox, keeps whatever was already written
' and never sets a return value.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region "Percepciones"
    ''' <summary>
    ''' Sets concept 45 from either its captured amount or a prorated share of
    ''' gPARAMS02.ValesDespensaSc, caps the exempt part at a monthly limit, and mirrors that exempt
    ''' part into 49 and EX49. Because the innermost With is mCONCEPTOS, every bare .Item below
    ''' reads and writes current-period items.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            Dim dblDIAS_TRABAJADOR As Double
                            ' Days counted for the worker this period, built from day-type
                            ' concepts before absences are taken off.
                            dblDIAS_TRABAJADOR = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total
                            ' Only the part of DAUS above DIASO is subtracted. Example: DVIG 15,
                            ' DIASO 1, DAUS 2 gives 16 - (2 - 1) = 15.
                            dblDIAS_TRABAJADOR = dblDIAS_TRABAJADOR - (.Item("DAUS").Total - .Item("DIASO").Total)
                            ' A worker hired inside the period is counted by calendar days
                            ' instead, discarding the concept sum. Example: hired on the 10th with
                            ' the period ending on the 15th gives DateDiff 5 + 1 = 6 days.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                '***********************************************************************************
                                '***********************************************************************************
                                'Considera días trabajados desde la Fecha de Ingreso a la Fecha final del periodo
                                '***********************************************************************************
                                '***********************************************************************************
                                dblDIAS_TRABAJADOR = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            Dim dblDIAS_TRABAJADOR_ACUM As Double
                            'Dias Acumulados
                            dblDIAS_TRABAJADOR_ACUM = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual
                            ' Same day formula as the period count, but taken from this month's
                            ' accumulated values in mANUALES.
                            dblDIAS_TRABAJADOR_ACUM = dblDIAS_TRABAJADOR_ACUM - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)

                            'Total Dias del Mes
                            Dim TotDias As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                            Dim dblTotalPeriodo As Double
                            Dim dblTotalPeriodo_ACUM As Double
                            Dim dblTotalPeriodo_EXENTO As Double

                            Dim dblTotalMes_GRAV As Double
                            Dim dblTotalMes_EXE As Double

                            ' The string flag AplicaUma selects which daily rate feeds the annual
                            ' limit. Any value other than "SI" falls back to SalarioMinimoDf. IIf
                            ' reads both parameters whichever is chosen.
                            Dim UMA As Double = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exempt rate is chosen separately from the limit rate, by the
                            ' Exento_UMA flag of the same item 45.
                            Dim UMAExcento As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Example: a daily rate of 100 with a DPEND total of 0 gives a limit
                            ' of 100 * 15 = 1500.
                            Dim dblLimiteAnual As Double = UMA * (15 + .Item("DPEND").Total)
                            ' The monthly exempt ceiling is 30 days of the chosen exempt rate.
                            ' Example: 100 * 30 = 3000.
                            Dim dblExentoUMA As Double = UMAExcento * 30

                            'Limite Mensual
                            dblExentoUMA = dblExentoUMA - mANUALES.Item("EX49").AcumuladoMensual
                            ' Takes off what EX49 has already exempted this month and floors the
                            ' result at zero. Example: 3000 - 2000 = 1000, but 3000 - 3500 becomes
                            ' 0, so everything paid this period is taxed.
                            dblExentoUMA = IIf(dblExentoUMA <= 0, 0, dblExentoUMA)

                            dblTotalPeriodo = 0
                            'Se aplica el Proporcional
                            If .Item("45").Capturado Then
                                ' A captured amount is taken as-is, with no proration and no
                                ' annual limit. A captured Cap1 of 0 leaves the total at 0, so
                                ' nothing is written at the end.
                                If .Item("45").Cap1 <> 0 Then
                                    dblTotalPeriodo = .Item("45").Cap1
                                Else
                                    dblTotalPeriodo = 0
                                End If

                                ' The exempt part is the smaller of the period total and the
                                ' remaining monthly ceiling.
                                If dblTotalPeriodo > dblExentoUMA Then
                                    dblTotalMes_EXE = dblExentoUMA
                                Else
                                    dblTotalMes_EXE = dblTotalPeriodo
                                End If
                            Else
                                'Se aplica el Proporcional
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    ' Only workers whose trimmed CategoriaFactor is "S" get the
                                    ' automatic amount; every other category stays at 0. Example:
                                    ' 3100 / 31 days * 15 worked days = 1500.
                                    dblTotalPeriodo = (gPARAMS02.ValesDespensaSc / TotDias) * dblDIAS_TRABAJADOR
                                    If mPERIODO.IsMesFin Then
                                        'En Meses diferentes se calcula al final, porque la antigüedad no siempre es constante
                                        dblTotalPeriodo = 0
                                    End If
                                End If

                                ' The automatic amount cannot exceed dblLimiteAnual. Example: 1600
                                ' against a limit of 1500 becomes 1500.
                                If dblTotalPeriodo > dblLimiteAnual Then
                                    'Se calcula sobre el gravado
                                    dblTotalPeriodo = dblLimiteAnual
                                End If

                                ' Same min rule as the captured path, applied after the limit cap.
                                If dblTotalPeriodo > dblExentoUMA Then
                                    dblTotalMes_EXE = dblExentoUMA
                                Else
                                    dblTotalMes_EXE = dblTotalPeriodo
                                End If
                            End If

                            ' Results are written only for a positive total. A zero total leaves
                            ' 45, 49, EX49 and PSGR exactly as they were before the call.
                            If dblTotalPeriodo > 0 Then
                                .Item("45").Total = dblTotalPeriodo
                                .Item("45").Exento = dblTotalMes_EXE
                                .Item("49").Total = dblTotalMes_EXE
                                .Item("EX49").Total = dblTotalMes_EXE
                                ' Only the taxed remainder is added to PSGR. Example: a total of
                                ' 1500 with 1000 exempt adds 500. Because this is +=, running the
                                ' formula twice in one calculation adds it twice.
                                .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message carries the worker's Clave so the failing record can be found. Any items
            ' set before the error keep their values.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 45A as a per-30-day captured amount scaled by the worker's basic days this
    ''' period. Unlike 45, it adds nothing to PSGR or PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mPERIODO
                    With mCONCEPTOS
                        ' Resetting first guarantees a 0 total when nothing is captured, instead
                        ' of keeping a value left from a previous calculation.
                        .Item("45A").Total = 0
                        ' Runs before any item is read, so whatever LoadKardexBasico loads is in
                        ' place for the steps below.
                        mTRABAJADOR.LoadKardexBasico()
                        Dim TotDias As Double = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                        ' Basic days are DNOM + DIASO + DPEND for the current period. No absences
                        ' are subtracted.
                        Dim Basico As Double = .Item("DNOM").Total + .Item("DIASO").Total + .Item("DPEND").Total
                        Dim BasicoA As Double = mANUALES.Item("DNOM").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                        Dim UMA As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The captured Cap1 is treated as a 30-day amount. Example: 600 / 30 * 15
                        ' basic days = 300.
                        If mCONCEPTOS.Item("45A").Capturado Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * Basico
                            Else
                                .Item("45A").Total = .Item("45A").Cap1 / 30 * Basico

                            End If
                        End If
                        'Esté caso esta incompleto(no maneja UMAS)
                        .Item("45A").Exento = 0
                        ' Exento is forced to 0, so Gravado always equals Total for this concept.
                        .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Deducciones"
    ''' <summary>
    ''' Sets concept 46 from the first captured field that is nonzero, then splits it into taxed or
    ''' exempt according to gPARAMS02.Subsidio_Incap. A mode of 0 skips the whole calculation. A
    ''' mode other than 1 or 2 sets the total but leaves Exento and Gravado unchanged.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*************************************************************************
        ' OBJETIVO:
        ' Cálculo del SUBSIDIO POR INCAPACIDAD
        '*************************************************************************
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        ' The checks run in the order Cap1, Cap2, Cap3. If all three are zero,
                        ' Total keeps its previous value and is still split below.
                        If .Item("46").Cap1 <> 0 Then
                            ' Cap1 is a count of days paid at 40% of SueldoDiario. Example: 500 *
                            ' 0.4 * 3 = 600.
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0 Then
                            ' Cap2 is a count of days paid at the full daily salary.
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0 Then
                            ' Cap3 is taken as a direct amount.
                            .Item("46").Total = .Item("46").Cap3
                        End If

                        ' Mode 1 makes the whole amount taxed.
                        If gPARAMS02.Subsidio_Incap = 1 Then 'Gravado
                            .Item("46").Exento = 0
                            .Item("46").Gravado = .Item("46").Total
                        End If

                        ' Mode 2 makes the whole amount exempt.
                        If gPARAMS02.Subsidio_Incap = 2 Then 'Exento
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error is only displayed. Items 46 may be left with a new Total but the old
            ' split.
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Otras Percepciones"
    ''' <summary>
    ''' Sets concept 50 from the first nonzero captured field, adds it in full to the PGR1 taxable
    ''' base, and marks it fully taxed.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When Cap1, Cap2 and Cap3 are all zero, the existing Total is kept and is still
                ' added to PGR1 below.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                'ACUMULA AL PAGO POR GRAVADO............
                .Item("PGR1").Total += .Item("50").Total
                ' Exento is fixed at 0 so that Gravado equals Total. This matches the full amount
                ' already added to PGR1 just above.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same precedence and PGR1 accumulation as concept 50, applied to concept 56B.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Cap1 takes precedence over Cap2, and Cap2 over Cap3. Only the first nonzero
                ' value is used.
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                'ACUMULA AL PAGO POR GRAVADO............
                .Item("PGR1").Total += .Item("56B").Total
                ' Treated as fully taxed, consistent with the full Total just added to PGR1.
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Otros"
    '***************************************************
    '*** 890Z AJUSTE
    '***************************************************
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The value is set only when captured. Otherwise 890Z keeps whatever Total it
                ' already had.
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '***************************************************
    '*** 590Z AJUSTE
    '***************************************************
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-only rule as 890Z, applied to deduction 590Z.
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '***************************************************
    '*** 51X REGLAMENTO 86 PTU
    '***************************************************
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' ImpuestoMensual holds the tax on the base salary alone. ImpuestoMensualTEORICO is reused
        ' for each extra payment, so its ISPT is overwritten before every difference is taken.
        Dim ImpuestoMensual As New CLS_IMPUESTOS
        Dim ImpuestoMensualTEORICO As New CLS_IMPUESTOS
        Dim ImpuestoMENSUAL_ANUAL As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                Dim TotDias As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                ' The base is 30 days of SueldoDiario. Example: 400 * 30 = 12000.
                Dim SDEstimado As Double = mTRABAJADOR.SueldoDiario * 30

                Dim CONCEPTO As String
                Dim PagoImpues, ImpuestoMeses, TOtImpuesto, ImpuestoTotal As Double
                Dim PagoImpuestoPagoAnual, Tasa_ISPT, PagoImpuestoTOTAL As Double
                Dim ISPT_PTU_A_AJUSTAR As Double = 0
                Dim ISPT_MES_A_AJUSTAR As Double = 0

                Dim dblTotalMes As Double
                Dim dblTotalMesNG As Double
                Dim dblTotalMesG As Double

                Dim InfoIMPUESTOS As String

                ' Baseline tax on the base salary alone. Each block below measures only the extra
                ' tax above this figure.
                ImpuestoMensual.CalculoReglamento113SinSubsEmp_(SDEstimado)

                ' A captured 51B replaces the whole computation with Cap1, negative values
                ' included.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    '*****************************************************************************************
                    'C-0159: 07/AGO/2008 SE GENERAN LAS VARIABLES PARA CONSIDERAR EL REGLAMENTO DE PTU Y AOG
                    '*****************************************************************************************
                    'Primero si es Aguinaldo
                    If .Item("08A").Reglamento = 86 Then
                        ' Concept 08A is included only when its Reglamento equals 86. Otherwise
                        ' its part of the adjustment is 0.
                        PagoImpues = .Item("08A").Total
                        ' Spreads the payment to a monthly share. Example: 10000 / 365 * 30.4 ≈
                        ' 832.88.
                        PagoImpuestoPagoAnual = PagoImpues / 365 * 30.4
                        PagoImpuestoTOTAL = SDEstimado + PagoImpuestoPagoAnual
                        ImpuestoMensualTEORICO.CalculoReglamento113SinSubsEmp_(PagoImpuestoTOTAL)
                        ' The extra tax caused by adding the monthly share to the base salary.
                        ImpuestoTotal = ImpuestoMensualTEORICO.ISPT - ImpuestoMensual.ISPT

                        'CALCULO EL % A PAGAR DE IMPUESTO
                        If PagoImpuestoPagoAnual <> 0 Then
                            ' The extra tax divided by the monthly share gives an effective rate,
                            ' which is then applied to the whole payment. Example: 200 / 832.88 ≈
                            ' 0.2401, and 10000 * 0.2401 ≈ 2401.
                            Tasa_ISPT = ImpuestoTotal / PagoImpuestoPagoAnual
                            ISPT_MES_A_AJUSTAR = PagoImpues * Tasa_ISPT
                        Else
                            ISPT_MES_A_AJUSTAR = 0
                        End If
                    Else
                        ISPT_MES_A_AJUSTAR = 0
                    End If

                    'segundo PTU GRAVADO
                    If .Item("31").Reglamento = 86 Then
                        ' Only the part of 31 not covered by EX31 goes through the rate
                        ' calculation.
                        PagoImpues = .Item("31").Total - .Item("EX31").Total
                        PagoImpuestoPagoAnual = PagoImpues / 365 * 30.4
                        PagoImpuestoTOTAL = SDEstimado + PagoImpuestoPagoAnual
                        ImpuestoMensualTEORICO.CalculoReglamento113SinSubsEmp_(PagoImpuestoTOTAL)
                        ImpuestoTotal = ImpuestoMensualTEORICO.ISPT - ImpuestoMensual.ISPT

                        'CALCULO EL % A PAGAR DE IMPUESTO
                        If PagoImpuestoPagoAnual <> 0 Then
                            Tasa_ISPT = ImpuestoTotal / PagoImpuestoPagoAnual
                            ISPT_PTU_A_AJUSTAR = ISPT_PTU_A_AJUSTAR + ((PagoImpues) * Tasa_ISPT)
                        Else
                            ISPT_PTU_A_AJUSTAR = ISPT_PTU_A_AJUSTAR + 0
                        End If
                    Else
                        ISPT_PTU_A_AJUSTAR = ISPT_PTU_A_AJUSTAR + 0
                    End If

                    'Tercero PTU NO GRAVADO
                    If .Item("31A").Reglamento = 86 Then
                        ' For 31A the full Total is used, with nothing exempt subtracted.
                        PagoImpues = .Item("31A").Total
                        PagoImpuestoPagoAnual = PagoImpues / 365 * 30.4
                        PagoImpuestoTOTAL = SDEstimado + PagoImpuestoPagoAnual
                        ImpuestoMensualTEORICO.CalculoReglamento113SinSubsEmp_(PagoImpuestoTOTAL)
                        ImpuestoTotal = ImpuestoMensualTEORICO.ISPT - ImpuestoMensual.ISPT

                        'CALCULO EL % A PAGAR DE IMPUESTO
                        If PagoImpuestoPagoAnual <> 0 Then
                            Tasa_ISPT = ImpuestoTotal / PagoImpuestoPagoAnual
                            ISPT_PTU_A_AJUSTAR = ISPT_PTU_A_AJUSTAR + ((PagoImpues) * Tasa_ISPT)
                        Else
                            ISPT_PTU_A_AJUSTAR = ISPT_PTU_A_AJUSTAR + 0
                        End If
                    Else
                        ISPT_PTU_A_AJUSTAR = ISPT_PTU_A_AJUSTAR + 0
                    End If


                    ' Deduction 51B is the sum of the aguinaldo and PTU adjustments computed
                    ' above.
                    .Item("51B").Total = ISPT_PTU_A_AJUSTAR + ISPT_MES_A_AJUSTAR

                    ' A negative result, possible when the theoretical tax falls below the
                    ' baseline, is floored at 0.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If

                End If

            End With
        Catch ex As Exception
            ' On error, 51B keeps whatever value it already had.
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    '***************************************************
    '*** ISPT
    '***************************************************
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The whole calculation is left to CalculaISRNominaSegunTabla; this wrapper only adds
            ' the message box. Being Overridable, it can be replaced per class.
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    '***************************************************
    '*** ISPT
    '***************************************************
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes tax 51 or credit 51A from PGR1 plus PSGR. Mid-month the base is projected to a
        ' full month, taxed with table 113, and scaled back by worked days. At month end the
        ' accumulated figures are used and earlier IMP1 and CRED are subtracted. Captured values
        ' can override PGR1, IMP1, CRED, 51 and 51A at the points shown.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim LimiteInferior As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim ISR_Final As Double
                            Dim ISR_Relacionado As Double
                            Dim ISR_Exento As Double
                            Dim ISR_Gravado As Double
                            Dim ISR_Mes As Double
                            Dim CREDITO_AL_SALARIO As Double
                            Dim SUBSIDIO_EMPLEO As Double
                            Dim DIFERENCIA_ISR_C_S As Double
                            ' The projection length comes from gPARAMS02.DiasProyecta, not from
                            ' the calendar.
                            Dim Dias_Del_Mes As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta
                            Dim DIAS_DEL_TRABAJADOR As Double
                            Dim DIAS_DEL_TRABAJADOR_ACUM As Double
                            Dim SUELDO_PAGADO As Double

                            Dim PGR As Double

                            Dim DiaProyectadoIncoming As Double


                            ' This day count adds DIASC, unlike the concept 45 formula, and
                            ' subtracts the full DAUS total.
                            DIAS_DEL_TRABAJADOR = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                            DIAS_DEL_TRABAJADOR -= .Item("DAUS").Total
                            'Acum
                            DIAS_DEL_TRABAJADOR_ACUM = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                            ' The accumulated day count is built from mANUALES but is not needed
                            ' by the lines below.
                            DIAS_DEL_TRABAJADOR_ACUM -= mANUALES.Item("DAUS").AcumuladoMensual

                            If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                                If mPERIODO.IsMesFin Then
                                    ' At month end the base is the month's accumulated taxable pay
                                    ' plus this period, with no projection.
                                    PGR = IIf(DIAS_DEL_TRABAJADOR > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                                Else
                                    ' Mid-month the base is projected to a full month. Example: 0
                                    ' accumulated + 6000 this period over 15 days * 30.4 = 12160.
                                    ' IIf evaluates the division even when days ≤ 0, but Double
                                    ' division by zero gives Infinity or NaN instead of throwing,
                                    ' so the guard still returns 0.
                                    PGR = IIf(DIAS_DEL_TRABAJADOR > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / DIAS_DEL_TRABAJADOR * Dias_Del_Mes, 0)

                                End If

                                'CASO ESPECIAL CAPTURA DEL PAGO GRAVADO Y CALCULO DE RETENCION DE IMPUESTO CONTRA CAPTURADO
                                If .Item("PGR1").Cap1 <> 0 Then
                                    ' A captured PGR1 replaces both the projected base and
                                    ' PGR1.Total, in the order Cap1, Cap2, Cap3. No day scaling is
                                    ' applied to it.
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    PGR = .Item("PGR1").Total
                                Else
                                    If .Item("PGR1").Cap2 <> 0 Then
                                        .Item("PGR1").Total = .Item("PGR1").Cap2
                                        PGR = .Item("PGR1").Total
                                    Else
                                        If .Item("PGR1").Cap3 <> 0 Then
                                            .Item("PGR1").Total = .Item("PGR1").Cap3
                                            PGR = .Item("PGR1").Total
                                        End If
                                    End If
                                End If

                                Dim T113 As CLS_TABLAS_IMPUESTOS
                                Dim T114 As CLS_TABLAS_IMPUESTOS
                                Dim T115 As CLS_TABLAS_IMPUESTOS

                                ' Each table is looked up by the same PGR. The T113 row supplies
                                ' the bracket for the tax, and the T115 row supplies the credit
                                ' amount.
                                T113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR)
                                T114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR)
                                T115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR)

                                LimiteInferior = T113.LimiteInferior
                                CuotaFija = T113.CuotaFija
                                Excedente = T113.Excedente / 100

                                ' Example: PGR 12160, LimiteInferior 10000, Excedente 20 (0.20
                                ' after dividing by 100) and CuotaFija 1000 give 2160 * 0.2 + 1000
                                ' = 1432.
                                ISR_Relacionado = (PGR - LimiteInferior) * Excedente + CuotaFija

                                If mPERIODO.IsMesFin Then
                                    ' At month end only the tax not already charged this month
                                    ' remains. The result can go negative if more was charged
                                    ' earlier.
                                    ISR_Relacionado = ISR_Relacionado - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    ' Mid-month the monthly tax is scaled back to this period's
                                    ' days. Example: 1432 / 30.4 * 15 ≈ 706.58.
                                    ISR_Relacionado = ISR_Relacionado / Dias_Del_Mes * DIAS_DEL_TRABAJADOR
                                End If


                                .Item("IMP1").Total = ISR_Relacionado

                                ' A captured IMP1 replaces the computed value but leaves PGR and
                                ' the credit lookup unchanged.
                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                End If

                                'Subsidio al Empleo
                                .Item("SUBS").Total = 0

                                ' The credit is the CuotaFija of the table 115 row for the same
                                ' PGR.
                                CREDITO_AL_SALARIO = T115.CuotaFija

                                If mPERIODO.IsMesFin Then
                                    ' At month end the credit already given is subtracted, and the
                                    ' remainder is prorated by mPERIODO.Dias and this period's
                                    ' days only.
                                    CREDITO_AL_SALARIO = CREDITO_AL_SALARIO - mANUALES.Item("CRED").AcumuladoMensual
                                    CREDITO_AL_SALARIO = CREDITO_AL_SALARIO / mPERIODO.Dias * DIAS_DEL_TRABAJADOR
                                Else
                                    CREDITO_AL_SALARIO = CREDITO_AL_SALARIO / Dias_Del_Mes * DIAS_DEL_TRABAJADOR
                                End If

                                .Item("CRED").Total = CREDITO_AL_SALARIO

                                ' A captured CRED overrides the computed credit before it is
                                ' netted against IMP1.
                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                End If
                            Else
                                .Item("IMP1").Total = 0
                                .Item("SUBS").Total = 0
                                .Item("CRED").Total = 0
                            End If

                            ' A positive net goes to 51 and a negative net to 51A, keeping its
                            ' minus sign. Exactly 0 leaves both 51 and 51A untouched.
                            ISR_Final = .Item("IMP1").Total - .Item("CRED").Total

                            If ISR_Final > 0 Then
                                .Item("51").Total = ISR_Final
                                .Item("51A").Total = 0
                            Else
                                If ISR_Final < 0 Then
                                    .Item("51").Total = 0
                                    .Item("51A").Total = ISR_Final
                                End If
                            End If

                            '********************************************************
                            'C152 SE DISMINUYE DEVOLUCION DE ISR MENSUAL CUANDO
                            'SE GENERAN RETROACTIVOS AUTOMATICOS
                            '********************************************************
                            If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                                '*******************************
                                'CALCULO EL TOTAL DEL MES
                                '*******************************
                                Dim TDIAMES As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                                ' Counts current plus accumulated days for the month, less
                                ' absences and incapacity days.
                                Dim DIAS_DEL_TRAMITE_CONTRA_DEV_ISR As Double = 0
                                Dim SUELDO_PAGADO_REAL As Double


                                'Dias Actuales
                                DIAS_DEL_TRAMITE_CONTRA_DEV_ISR += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                ' DINCAP is subtracted as an absolute value, so -3 and 3 both
                                ' remove 3 days.
                                DIAS_DEL_TRAMITE_CONTRA_DEV_ISR -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                                'Dias Acumulados
                                DIAS_DEL_TRAMITE_CONTRA_DEV_ISR += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                DIAS_DEL_TRAMITE_CONTRA_DEV_ISR -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))


                                'AQUI SE DETERMINO QUE SI SE GENERA ISR NEGATIVO
                                'Y ESTA CONFIGURADO EL TRAMITE DE DEVOLUCION DE SUB
                                If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                                    ' Concept 800 gets the negative IMP1 as a positive amount.
                                    ' Deduction 51A becomes the credit prorated over the counted
                                    ' days. Example: CRED 400 / 30 * 30 days gives 51A = -400.
                                    .Item("800").Total = .Item("IMP1").Total * -1
                                    .Item("51").Total = 0
                                    .Item("51A").Total = (.Item("CRED").Total / TDIAMES * DIAS_DEL_TRAMITE_CONTRA_DEV_ISR) * -1

                                    'Se el ISR anterior es negativo y la compensación
                                    ' no alcanza a abatir ese ISR Negativo, se resetea.

                                    If .Item("PERC").Total <= 0 Then
                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0
                                    End If
                                ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                                    'Estos valores se ponen en 0 ya que mas adelante en forma
                                    'general se les suman los acumlados. Así se pierden los ISRS
                                    'anteriores que generaron devolucion si es que no aplica el trámite
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0
                                End If
                            End If
                            '********************************************************



                            If .Item("51").Capturado Then 'SI se ha capturado un valor igual pasalo a nómina
                                ' A captured 51 wins over the computed split and zeroes 51A.
                                .Item("51").Total = .Item("51").Cap1
                                .Item("51A").Total = 0
                            End If

                            ' This check runs after the 51 override, so when both 51 and 51A are
                            ' captured, 51A wins and 51 is zeroed.
                            If .Item("51A").Capturado Then 'SI se ha capturado un valor negativo el que sea y amenor a cero, menor a cero
                                .Item("51").Total = 0
                                .Item("51A").Total = .Item("51A").Cap1
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message names the routine as d_51_ISR_ and includes the worker's Clave.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '***************************************************
    '*** ISPT  CON PROYECCION a PARTIR DE MES
    '***************************************************
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Projects this period's PGR1 over the sequences left in the month. It taxes the projected
        ' month with tables 113 and 115, subtracts what has already been charged and credited, and
        ' spreads the remainder evenly over the remaining sequences. The net result goes to 51 or
        ' 51A, and captured values override it.
        Try
            With mTRABAJADOR

                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS
                            Dim LimiteInferior As Double
                            Dim CuotaFija As Double
                            Dim Excedente As Double
                            Dim ISR_Final As Double
                            Dim ISR_Relacionado As Double
                            Dim ISR_Exento As Double
                            Dim ISR_Gravado As Double
                            Dim ISR_Mes As Double
                            Dim CREDITO_AL_SALARIO As Double
                            Dim SUBSIDIO_EMPLEO As Double
                            Dim DIFERENCIA_ISR_C_S As Double

                            ' Counts the remaining sequences including the current one. Example:
                            ' SecuenciasMes 4 and SecuenciaActual 2 give 3. The value is floored
                            ' at 1 so the later divisions never use 0 or a negative count.
                            Dim DiasSemana As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                            If DiasSemana <= 0 Then
                                DiasSemana = 1
                            End If

                            Dim PGR As Double

                            ' A captured PGR1 is used as the whole monthly base, with no
                            ' projection or accumulation added.
                            If .Item("PGR1").Capturado Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                PGR = .Item("PGR1").Total
                            Else
                                ' Example: 3000 this period * 3 remaining sequences + 3000
                                ' accumulated = 12000.
                                PGR = (.Item("PGR1").Total * DiasSemana) + mANUALES.Item("PGR1").AcumuladoMensual
                            End If

                            ' The gate tests PGR1.Total, not the projected PGR, so PSGR plays no
                            ' part here.
                            If .Item("PGR1").Total > 0 Then
                                Dim T113 As CLS_TABLAS_IMPUESTOS
                                Dim T115 As CLS_TABLAS_IMPUESTOS

                                T113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR)
                                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR)
                                T115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR)

                                If .Item("IMP1").Capturado Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                Else
                                    LimiteInferior = T113.LimiteInferior
                                    CuotaFija = T113.CuotaFija
                                    Excedente = T113.Excedente / 100

                                    ' Tax for the projected month, minus the IMP1 already charged
                                    ' this month.
                                    ISR_Relacionado = (PGR - LimiteInferior) * Excedente + CuotaFija
                                    .Item("IMP1").Total = ISR_Relacionado - mANUALES.Item("IMP1").AcumuladoMensual
                                End If

                                If .Item("CRED").Capturado Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                Else
                                    CREDITO_AL_SALARIO = T115.CuotaFija
                                    ' Credit for the projected month, minus the CRED already given
                                    ' this month.
                                    .Item("CRED").Total = CREDITO_AL_SALARIO - mANUALES.Item("CRED").AcumuladoMensual
                                End If

                                ' The remaining amounts are split evenly over the remaining
                                ' sequences, captured IMP1 and CRED included. Example: 900 / 3 =
                                ' 300 this period.
                                .Item("IMP1").Total /= DiasSemana
                                .Item("CRED").Total /= DiasSemana

                            Else
                                ' With no taxable pay this period, IMP1, CRED and SUBS are zeroed.
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("SUBS").Total = 0

                            End If

                            ' Same sign rule as d_51_ISPT_: positive goes to 51, negative to 51A,
                            ' and exactly 0 changes neither.
                            ISR_Final = .Item("IMP1").Total - .Item("CRED").Total

                            If ISR_Final > 0 Then
                                .Item("51").Total = ISR_Final
                                .Item("51A").Total = 0
                            Else
                                If ISR_Final < 0 Then
                                    .Item("51").Total = 0
                                    .Item("51A").Total = ISR_Final
                                End If
                            End If

                            ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3. If all
                            ' are zero, the computed 51 stays, but 51A is still zeroed.
                            If .Item("51").Capturado Then
                                If .Item("51").Cap1 <> 0 Then
                                    .Item("51").Total = .Item("51").Cap1

                                Else
                                    If .Item("51").Cap2 <> 0 Then
                                        .Item("51").Total = .Item("51").Cap2

                                    Else
                                        If .Item("51").Cap3 <> 0 Then
                                            .Item("51").Total = .Item("51").Cap3


                                        End If
                                    End If
                                End If

                                .Item("51A").Total = 0
                            End If

                            ' Checked after 51, so when both are captured, 51A wins and 51 is
                            ' zeroed.
                            If .Item("51A").Capturado Then
                                If .Item("51A").Cap1 <> 0 Then
                                    .Item("51A").Total = .Item("51A").Cap1

                                Else
                                    If .Item("51A").Cap2 <> 0 Then
                                        .Item("51A").Total = .Item("51A").Cap2

                                    Else
                                        If .Item("51A").Cap3 <> 0 Then
                                            .Item("51A").Total = .Item("51A").Cap3

                                        End If
                                    End If
                                End If

                                .Item("51").Total = 0
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes Operacion unchanged to CalculaISRNominaIncisoCMixto, which does all the work. This
    ''' wrapper only shows any exception in a message box.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

#End Region

End Class
