' Computes payroll concepts held in a CLS_COLLECTION_CONCEPTOS keyed by concept code. The
' perception routines set a concept's Total from its manual captures and add it into "PGR1". The
' deduction routines read "PGR1", apply the tax tables, and split the net of "IMP1" minus credit
' between "51" (positive) and "51A" (negative). Perceptions therefore have to run before any d_51
' routine in the same calculation, and the projection routines take month-to-date values from
' mANUALES through AcumuladoMensual. Most manual captures follow one rule: the first nonzero of
' Cap1, Cap2, Cap3 wins. Any exception is shown in a message box, and the concepts keep whatever
' was written before it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTO

Partial Public Class CLS_WELMEDEX
    Implements CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Total depends on which capture is the first nonzero one. Cap1 is multiplied by 40% of
    ''' SueldoDiario, Cap2 by the full SueldoDiario, and Cap3 is taken as an amount. With
    ''' SueldoDiario 500 and Cap1 = 3, Total is 500 * 0.4 * 3 = 600. If all three are zero, Total
    ''' keeps its earlier value, and that value is still added to "PGR1".
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PERCEPCIONES
            With mCONCEPTOS
                '========SUBSIDIO POR INCAPACIDAD
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If

                ' This adds rather than assigns, so "PGR1" accumulates across perceptions, and
                ' calling this routine again in the same calculation adds the amount again.
                .Item("PGR1").Total += .Item("46").Total
                ' The whole amount is treated as taxable: Exento is fixed at zero, so Gravado
                ' equals Total.
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each capture is taken as an amount with no wage factor, unlike concept "46". The result then
    ''' goes into "PGR1" and is fully taxable, as in the routine above.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PERCEPCIONES
            With mCONCEPTOS
                '========Ajuste A Sueldos Netos
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-as-amount pattern as concept "50", added into "PGR1" with Exento fixed at zero.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'PERCEPCIONES
            With mCONCEPTOS
                '========REMBOLSO INFONAVIT
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Estimates the tax on the amounts in "31" and "31A" when their Reglamento is 86, and writes
    ''' the sum to "51B", overwriting any earlier Total. Each amount is spread over a month as a
    ''' slice. The routine measures how much the monthly table tax rises from that slice and applies
    ''' that ratio to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim sueldomensual As Double, Diasmes As Double, SueMensual As Double, Ptu As Double
        Dim PtuDiaria As Double, ISPTBase As Double, factor As Double, ImpuestoPtu As Double
        Dim impB As New CLS_IMPUESTOS, impP As New CLS_IMPUESTOS, impTOTAL As New CLS_IMPUESTOS
        Try

            Const ct_31_PTU = "31"
            Const ct_31A_PTU = "31A"
            With mCONCEPTOS
                Diasmes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly base uses a flat 30 days of SueldoDiario. impB holds the table tax
                ' on this base alone, which both branches below subtract.
                sueldomensual = mTRABAJADOR.SueldoDiario * 30
                ImpuestoPtu = 0
                impB.CalculoReglamento113_(sueldomensual)

                'en caso del que el trabajador obtenga PTU en su ultima nomina
                If .Item(ct_31_PTU).Reglamento = 86 Then

                    'Obtencio de PTU y convertirla a Diaria
                    Ptu = .Item(ct_31_PTU).Total - .Item("EX31").Total
                    ' Only the part of "31" above the amount in "EX31" is taxed. Converting to a
                    ' monthly slice, 3650 / 365 * 30.4 = 304.
                    PtuDiaria = Ptu / 365 * 30.4

                    'caltularle el ispt1
                    SueMensual = sueldomensual + PtuDiaria
                    impP.CalculoReglamento113_(SueMensual)
                    ' ISPTBase is the extra tax caused by the slice alone, because the tax on the
                    ' salary in impB is removed.
                    ISPTBase = impP.ISPT - impB.ISPT

                    'si la ptu carga mas de una tasa sacar el factor y ver su impacto
                    If PtuDiaria <> 0 Then
                        ' factor is the effective rate on the slice. If a slice of 304 raises the
                        ' tax by 30.4, factor is 0.1, and an amount of 3650 adds 365. The zero
                        ' check avoids dividing by zero when the amount net of "EX31" is zero.
                        factor = ISPTBase / PtuDiaria
                        ImpuestoPtu += Ptu * factor
                    Else
                        ImpuestoPtu += 0
                    End If

                Else
                    ImpuestoPtu += 0
                End If

                'EN CASO QUE EL TRABAJADOR TENGA PTU EXTRA
                If .Item(ct_31A_PTU).Reglamento = 86 Then

                    'Obtencio de PTU y convertirla a Diaria
                    Ptu = .Item(ct_31A_PTU).Total
                    ' Unlike "31", the whole Total of "31A" is taxed with nothing subtracted. impP
                    ' is recalculated for the new base, so the value from the "31" branch does not
                    ' carry over.
                    PtuDiaria = Ptu / 365 * 30.4

                    'caltularle el ispt1
                    SueMensual = sueldomensual + PtuDiaria
                    impP.CalculoReglamento113_(SueMensual)
                    ISPTBase = impP.ISPT - impB.ISPT

                    'si la ptu carga mas de una tasa sacar el factor y ver su impacto
                    If PtuDiaria <> 0 Then
                        factor = ISPTBase / PtuDiaria
                        ImpuestoPtu += Ptu * factor
                    Else
                        ImpuestoPtu += 0
                    End If
                Else
                    ImpuestoPtu += 0
                End If
                'APLICARLE EL IMPUESTO DE PTU
                .Item("51B").Total = ImpuestoPtu
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Plain table method: the current period's "PGR1" goes to the table named in Tabla_Ispt for
    ''' both tax and credit, with no accumulation or projection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabjador As CLS_TRABAJADORc
        Try
            oTrabjador = mTRABAJADOR
            With mCONCEPTOS

                Dim PGR1 As Double = .Item("PGR1").Total
                Dim ISPT As Double = 0
                Dim Subs As Double = 0
                Dim ImpuestoNeto As Double
                ' A zero or negative "PGR1" skips both lookups, so "IMP1" and "CRED" both become
                ' zero.
                If PGR1 > 0 Then
                    ' Tabla_Ispt is trimmed before use, and both lookups read the same table name.
                    ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), PGR1)
                    Subs = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), PGR1)
                End If

                .Item("IMP1").Total = ISPT
                .Item("CRED").Total = Subs
                ImpuestoNeto = .Item("IMP1").Total - .Item("CRED").Total

                ' A net of exactly zero matches neither branch, so "51" and "51A" keep whatever
                ' Totals they held before this call.
                If ImpuestoNeto > 0 Then
                    .Item("51").Total = ImpuestoNeto
                    .Item("51A").Total = 0
                ElseIf ImpuestoNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoNeto
                End If

                ' Captured amounts replace the computed tax. If all three Caps are zero, the
                ' computed "51" stays but "51A" is still cleared. The "51A" block runs second, so
                ' when both are marked Capturado, "51" ends at zero and "51A" wins.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & oTrabjador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Month-based method. Before the last period of the month it projects the month's income from
    ''' the days counted so far; on the last period it settles the whole month's tax against what
    ''' was already withheld.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabjador As CLS_TRABAJADORc
        Try
            oTrabjador = mTRABAJADOR
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim oC_Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim DiasProyecta As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
                Dim Dias As Double = 0
                Dim DiasAnuales As Double = 0
                Dim DiasTotales As Double = 0

                Dim PGR1 As Double = 0
                Dim vTabla1 As CLS_TABLAS_IMPUESTOS
                Dim vTabla2 As CLS_TABLAS_IMPUESTOS
                Dim vTabla3 As CLS_TABLAS_IMPUESTOS
                Dim LimInf As Double
                Dim CuoFij As Double
                Dim Porcentaje As Double
                Dim ImpPos As Double
                Dim ImpuestoNeto As Double

                ' Days counted for this period: "DVIG", "DPEND", "DVAC", "DIASC" and "SEPD", less
                ' "DAUS".
                Dias = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total _
                       + .Item("SEPD").Total
                Dias -= .Item("DAUS").Total

                ' These are days accumulated earlier in the month, used with Dias in the
                ' projection and in the month-end proration.
                DiasAnuales = oC_Manuales.Item("DVIG").AcumuladoMensual + oC_Manuales.Item("DPEND").AcumuladoMensual _
                            + oC_Manuales.Item("DVAC").AcumuladoMensual

                ' The month-to-date part sums only "DVIG", "DPEND" and "DVAC", while Dias also
                ' counts "DIASC" and "SEPD".
                DiasTotales = Dias + DiasAnuales


                If .Item("PGR1").Total > 0 Then

                    ' At month end the base is the month's actual income. Otherwise it is scaled
                    ' to DiasProyecta days: 10500 earned over 21 days with DiasProyecta 30.4
                    ' projects to 10500 / 21 * 30.4 = 15200. When this period has no days, the
                    ' base is 0.
                    If oPeriodo.IsMesFin Then
                        PGR1 = IIf(Dias > 0, oC_Manuales.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                    Else
                        ' IIf evaluates both arguments, so this division runs even when Dias is
                        ' not positive; its result is then discarded in favour of 0.
                        PGR1 = IIf(Dias > 0, (oC_Manuales.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total) / DiasTotales * DiasProyecta, 0)
                    End If


                    ' A captured "PGR1" replaces both the stored Total and the base directly,
                    ' skipping the month-end or projection step. This point is reached only when
                    ' the computed Total was positive.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PGR1 = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        PGR1 = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        PGR1 = .Item("PGR1").Total
                    End If

                    vTabla1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                    vTabla2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                    vTabla3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                    LimInf = vTabla1.LimiteInferior
                    CuoFij = vTabla1.CuotaFija
                    Porcentaje = vTabla1.Excedente / 100
                    ' Table formula: the excess over the lower limit times the marginal percent,
                    ' plus the fixed fee.
                    ImpPos = (PGR1 - LimInf) * Porcentaje + CuoFij

                    ' At month end the tax already charged this month is subtracted, which can
                    ' make the result negative. Mid-month the monthly tax is prorated to this
                    ' period's days, e.g. 1520 / 30.4 * 7 = 350.
                    If oPeriodo.IsMesFin Then
                        ImpPos -= oC_Manuales.Item("IMP1").AcumuladoMensual
                    Else
                        ImpPos = (ImpPos / DiasProyecta) * Dias
                    End If

                    .Item("IMP1").Total = ImpPos

                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    ' This method sets "SUBS" only to zero; the credit comes from table 115 in
                    ' "CRED".
                    .Item("SUBS").Total = 0

                    'Calculo Subsidio 02
                    CuoFij = vTabla3.CuotaFija
                    ' The credit follows the same month-end subtraction or day proration as the
                    ' tax.
                    If oPeriodo.IsMesFin Then
                        CuoFij -= oC_Manuales.Item("CRED").AcumuladoMensual
                    Else
                        CuoFij = (CuoFij / DiasProyecta) * Dias
                    End If

                    .Item("CRED").Total = CuoFij

                    ' Unlike "IMP1", the credit capture is not gated by Capturado, so any nonzero
                    ' Cap overrides it.
                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If


                ' A zero net leaves "51" and "51A" unchanged from before.
                ImpuestoNeto = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If ImpuestoNeto > 0 Then
                    .Item("51").Total = ImpuestoNeto
                    .Item("51A").Total = 0
                ElseIf ImpuestoNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoNeto
                End If

                ' At month end a negative net is scaled by DiasTotales / DiasProyecta, so fewer
                ' days counted gives a proportionally smaller amount: -304 with 15 days and 30.4
                ' becomes -150.
                If oPeriodo.IsMesFin And .Item("51A").Total < 0 Then
                    .Item("51A").Total = (.Item("51A").Total / DiasProyecta) * DiasTotales
                End If
                '-------------------
                'Cuando el sueldo bruto es anual, el impuesto calculado es negativo
                '-------------------
                If .Item("IMP1").Total < 0 Then

                    ' A negative "IMP1" means more tax was charged earlier in the month than the
                    ' month's total. The excess goes to "800" as a positive amount, and both "51"
                    ' and "51A" are cleared.
                    .Item("800").Total = .Item("IMP1").Total * -1
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If

                '-------------------
                'Captura Manual en Impuesto
                '-------------------
                If .Item("51").Capturado Then
                    ' Same capture order as d_51_ISPT_SegunTabla: "51A" is handled last and wins
                    ' if both are marked.
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & oTrabjador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's income by assuming the current "PGR1" repeats in every period left in
    ''' the month. It taxes that projection, subtracts what was already charged this month, and
    ''' spreads the rest evenly over the remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabjador As CLS_TRABAJADORc
        Try
            oTrabjador = mTRABAJADOR
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim oC_Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' Remaining periods including the current one: with SecuenciasMes 4 and
                ' SecuenciaActual 2 this is 3. It is raised to at least 1 below, so the later
                ' divisions never use zero or a negative count.
                Dim PeriodoActual As Integer = oPeriodo.SecuenciasMes - oPeriodo.SecuenciaActual + 1
                Dim LimInf As Double
                Dim CuoFij As Double
                Dim Porcentaje As Double
                Dim ImpPos As Double
                Dim PGR1 As Double

                Dim vTabla1 As CLS_TABLAS_IMPUESTOS
                Dim vTabla2 As CLS_TABLAS_IMPUESTOS
                Dim vTabla3 As CLS_TABLAS_IMPUESTOS
                Dim ImpuestoNeto As Double
                If PeriodoActual <= 0 Then PeriodoActual = 1

                ' Only Cap1 is used here, even when it is zero. A capture replaces the projected
                ' base with the captured amount alone.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PGR1 = .Item("PGR1").Total
                Else
                    ' For example, 3000 this period with 3 periods left and 3000 accumulated gives
                    ' 3000 * 3 + 3000 = 12000.
                    PGR1 = (.Item("PGR1").Total * PeriodoActual) + oC_Manuales.Item("PGR1").AcumuladoMensual
                End If


                ' The test is on the period's "PGR1" Total, not on the projection.
                If .Item("PGR1").Total > 0 Then
                    vTabla1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                    vTabla2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)

                    vTabla3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                    'Calculo Impuesto 01
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LimInf = vTabla1.LimiteInferior
                        CuoFij = vTabla1.CuotaFija
                        Porcentaje = vTabla1.Excedente / 100
                        ImpPos = (PGR1 - LimInf) * Porcentaje + CuoFij

                        ' The projected month tax less the tax already charged this month is the
                        ' amount still to collect.
                        .Item("IMP1").Total = ImpPos - oC_Manuales.Item("IMP1").AcumuladoMensual

                    End If


                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        CuoFij = vTabla3.CuotaFija
                        .Item("CRED").Total = CuoFij - oC_Manuales.Item("CRED").AcumuladoMensual
                    End If

                    ' The amount is spread over the remaining periods: 1200 projected less 300
                    ' accumulated leaves 900, and divided by 3 that gives 300. Captured "IMP1" and
                    ' "CRED" values are divided as well.
                    .Item("IMP1").Total = .Item("IMP1").Total / PeriodoActual
                    .Item("CRED").Total = .Item("CRED").Total / PeriodoActual

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ImpuestoNeto = .Item("IMP1").Total - .Item("CRED").Total

                If ImpuestoNeto > 0 Then
                    .Item("51").Total = ImpuestoNeto
                    .Item("51A").Total = 0
                ElseIf ImpuestoNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoNeto
                End If

                ' "51A" is cleared whenever "51" is marked Capturado, even when all three Caps are
                ' zero and "51" keeps its computed value. "51A" is handled last and wins if both
                ' are marked.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTrabjador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Weekly or fortnightly variant. Future pay in the month is estimated from SueldoDiario, and
    ''' the month's tax and credit from that estimate are prorated by days. A mid-month negative net
    ''' becomes zero tax instead of a negative "51A".
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabjador As CLS_TRABAJADORc
        Try
            oTrabjador = mTRABAJADOR
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim oC_Manuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PeriodoActual As Double = oPeriodo.SecuenciasMes - oPeriodo.SecuenciaActual + 1
                Dim LimInf As Double
                Dim CuoFij As Double
                Dim Porcentaje As Double
                Dim ImpPos As Double
                Dim PGR1 As Double

                Dim vTabla1 As CLS_TABLAS_IMPUESTOS
                Dim vTabla2 As CLS_TABLAS_IMPUESTOS
                Dim vTabla3 As CLS_TABLAS_IMPUESTOS
                Dim ImpuestoNeto As Double
                Dim NumeroSemanas As Integer

                If PeriodoActual <= 0 Then PeriodoActual = 1

                Dim DiasIny As Double
                Dim Dias As Double
                Dim DiasTotales As Double = 0
                Dim DiasAnuales As Integer
                Dim DiasPeriodo As Integer

                'Numero Dias
                DiasPeriodo = IIf(oPeriodo.Categoria = "SEMANAL", 7, 15)

                ' Any category other than "SEMANAL" is treated as 15-day periods. DiasIny counts
                ' the days of the periods after the current one, and Dias counts the remaining
                ' periods including it: with 7-day periods and 3 left, DiasIny is 14 and Dias is
                ' 21. Both are 0 at month end. Outside month end, Dias is at least DiasPeriodo
                ' because PeriodoActual was raised to at least 1.
                DiasIny = IIf(oPeriodo.IsMesFin, 0, PeriodoActual * DiasPeriodo)
                If DiasIny > 0 Then
                    DiasIny -= DiasPeriodo
                End If
                Dias = IIf(oPeriodo.IsMesFin, 0, PeriodoActual * DiasPeriodo)

                ' This counts days, not weeks: the days covered by all periods of the month, e.g.
                ' 4 * 7 = 28.
                NumeroSemanas = oPeriodo.SecuenciasMes * DiasPeriodo
                DiasTotales = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DVAC").Total
                ' DiasAnuales already includes DiasTotales and is an Integer, so a fractional day
                ' count is rounded when assigned. It and DiasTotales are only used in the zero
                ' tests below.
                DiasAnuales = DiasTotales + oC_Manuales.Item("DVIG").AcumuladoMensual + oC_Manuales.Item("SEPD").AcumuladoMensual _
                            + oC_Manuales.Item("DVAC").AcumuladoMensual

                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PGR1 = .Item("PGR1").Total
                Else
                    ' Income so far plus the daily wage for the days still to come: 2100 now, 2100
                    ' accumulated, and SueldoDiario 300 over 14 days gives 8400.
                    PGR1 = .Item("PGR1").Total + oC_Manuales.Item("PGR1").AcumuladoMensual + (oTrabjador.SueldoDiario * DiasIny)
                End If

                If .Item("PGR1").Total > 0 Then
                    vTabla1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                    vTabla2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                    vTabla3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                    'Calculo Impuesto 01
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LimInf = vTabla1.LimiteInferior
                        CuoFij = vTabla1.CuotaFija
                        Porcentaje = vTabla1.Excedente / 100
                        ImpPos = (PGR1 - LimInf) * Porcentaje + CuoFij

                        ' Categories other than "SEMANAL" and "QUINCENAL" match neither block and
                        ' leave "IMP1" at its earlier value.
                        If oPeriodo.Categoria = "SEMANAL" Then
                            If oPeriodo.IsMesFin Then
                                If DiasAnuales + DiasTotales = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = ImpPos - oC_Manuales.Item("IMP1").AcumuladoMensual
                                End If

                            Else
                                If DiasAnuales + DiasTotales = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' Weekly, mid-month: the month's tax still to collect is
                                    ' spread by this period's share of the remaining days, e.g.
                                    ' (840 - 210) / 21 * 7 = 210.
                                    .Item("IMP1").Total = ((ImpPos - oC_Manuales.Item("IMP1").AcumuladoMensual) / Dias * DiasTotales)
                                End If
                            End If
                        End If

                        If oPeriodo.Categoria = "QUINCENAL" Then
                            If oPeriodo.IsMesFin Then
                                If DiasAnuales + DiasTotales = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    .Item("IMP1").Total = ImpPos - oC_Manuales.Item("IMP1").AcumuladoMensual
                                End If

                            Else
                                If DiasAnuales + DiasTotales = 0 Then
                                    .Item("IMP1").Total = 0
                                Else
                                    ' Fortnightly mid-month differs from weekly: accumulated
                                    ' "IMP1" is not subtracted, so the whole month's tax is
                                    ' prorated by DiasTotales / Dias.
                                    .Item("IMP1").Total = ImpPos / Dias * DiasTotales
                                End If
                            End If
                        End If
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        CuoFij = vTabla3.CuotaFija
                        ' When table 115 gives no credit, any credit already granted this month is
                        ' reversed through a negative "CRED".
                        If CuoFij > 0 Then
                            'Modificacion para calculo de sueldo neto cuando gana abajo de la base del ISPT. 
                            If oPeriodo.Categoria = "SEMANAL" Then
                                If oPeriodo.IsMesFin Then
                                    If DiasAnuales + DiasTotales = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = CuoFij - oC_Manuales.Item("CRED").AcumuladoMensual
                                    End If

                                Else
                                    If DiasAnuales + DiasTotales = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = ((CuoFij - oC_Manuales.Item("CRED").AcumuladoMensual) / Dias * DiasTotales)
                                    End If
                                End If
                            End If

                            If oPeriodo.Categoria = "QUINCENAL" Then
                                If oPeriodo.IsMesFin Then
                                    If DiasAnuales + DiasTotales = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        .Item("CRED").Total = CuoFij - oC_Manuales.Item("CRED").AcumuladoMensual
                                    End If

                                Else
                                    If DiasAnuales + DiasTotales = 0 Then
                                        .Item("CRED").Total = 0
                                    Else
                                        ' As with the tax, the fortnightly mid-month case does not
                                        ' subtract the accumulated credit.
                                        .Item("CRED").Total = CuoFij / Dias * DiasTotales
                                    End If
                                End If
                            End If
                        Else
                            .Item("CRED").Total = 0
                            If oC_Manuales.Item("CRED").AcumuladoMensual > 0 Then
                                .Item("CRED").Total = (oC_Manuales.Item("CRED").AcumuladoMensual * (-1))
                            End If
                        End If
                    End If

                Else
                    ' Unlike the other methods, "SUBS" is not reset here.
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

                ImpuestoNeto = .Item("IMP1").Total - .Item("CRED").Total

                If ImpuestoNeto > 0 Then
                    .Item("51").Total = ImpuestoNeto
                    .Item("51A").Total = 0
                ElseIf ImpuestoNeto < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoNeto
                End If

                'lo mas correto seria llevar el ISPT Anual a la nomina del periodo en caso de fin de mes
                If oPeriodo.IsMesFin = False And .Item("51A").Total <> 0 Then
                    ' Mid-month, a nonzero "51A" is not kept. Both results are cleared and "CRED"
                    ' is set equal to "IMP1", so the stored net is zero, and only a month-end run
                    ' leaves a negative "51A".
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                    .Item("CRED").Total = .Item("IMP1").Total
                End If

                If oPeriodo.IsMesFin And .Item("51A").Total < 0 Then
                    ' At month end a negative net is scaled by the days counted this month over
                    ' NumeroSemanas: -280 with 28 month days and 14 counted becomes -140.
                    ' Accumulated "DVAC" is not part of this sum.
                    .Item("51A").Total = (.Item("51A").Total / NumeroSemanas) *
                                                 (oC_Manuales.Item("DVIG").AcumuladoMensual + oC_Manuales.Item("SEPD").AcumuladoMensual + DiasTotales)
                End If

                ' Same capture order as d_51_ISPT_Proyecta: "51" clears "51A", and "51A" is
                ' handled last.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & oTrabjador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Method with a fixed 30.4166-day month and a separate subsidy. The period's "PGR1" is turned
    ''' into a monthly amount and taxed and credited from the tables, and each result is brought
    ''' back to the period's days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabjador As CLS_TRABAJADORc

        Try
            oTrabjador = mTRABAJADOR
            With mCONCEPTOS
                Dim DiasProyecta As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
                ' The parameter value read above is always replaced, so the monthly factor here is
                ' fixed at 30.4166.
                DiasProyecta = 30.4166
                Dim Dias As Double
                Dim PGR1 As Double
                Dim LimInf As Double
                Dim CuoFij As Double
                Dim Porcentaje As Double
                Dim Porcentaje2 As Double
                Dim Excedente As Double
                Dim vTabla1 As CLS_TABLAS_IMPUESTOS
                Dim vTabla2 As CLS_TABLAS_IMPUESTOS
                Dim vTabla3 As CLS_TABLAS_IMPUESTOS
                Dim ISPT1 As Double
                Dim ImpuestoNeto As Double

                ' Days paid this period; every conversion below divides or multiplies by this
                ' count.
                Dias = .Item("DNOM").Total + .Item("DPEND").Total

                ' Monthly equivalent of the period's income: 6000 over 15 days gives 6000 / 15 *
                ' 30.4166 = 12166.64.
                PGR1 = (.Item("PGR1").Total / Dias) * DiasProyecta

                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PGR1 = (.Item("PGR1").Total / Dias) * DiasProyecta
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    PGR1 = (.Item("PGR1").Total / Dias) * DiasProyecta
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    PGR1 = (.Item("PGR1").Total / Dias) * DiasProyecta
                End If

                vTabla1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                vTabla2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                vTabla3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                'Calculo Impuesto 01
                LimInf = vTabla1.LimiteInferior
                CuoFij = vTabla1.CuotaFija
                Porcentaje = vTabla1.Excedente / 100

                ISPT1 = (PGR1 - LimInf) * Porcentaje + CuoFij
                ' The monthly tax is prorated back to the period: a monthly tax of 608.33 over 15
                ' days becomes about 300.
                .Item("IMP1").Total = (ISPT1 / DiasProyecta) * Dias

                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                LimInf = vTabla2.LimiteInferior
                CuoFij = vTabla2.CuotaFija
                Porcentaje2 = vTabla2.Excedente / 100

                ' The subsidy applies table 114's percent on top of table 113's rate to the excess
                ' over table 114's lower limit, adds that table's fixed fee, and keeps the
                ' FactorSubcidio share. "SUBS" gets that share and "SUBN" gets the rest, both
                ' prorated to Dias.
                Excedente = (((PGR1 - LimInf) * Porcentaje * Porcentaje2 + CuoFij) * MOD_GLOBAL.gPARAMS02.FactorSubcidio)
                .Item("SUBS").Total = (Excedente / DiasProyecta) * Dias
                .Item("SUBN").Total = ((((PGR1 - LimInf) * Porcentaje * Porcentaje2 + CuoFij) - Excedente) / DiasProyecta) * Dias

                'Calculo Subsidio 02
                CuoFij = vTabla3.CuotaFija
                ' Table 115 credit prorated to the period's days. Captures override it without a
                ' Capturado check.
                .Item("CRED").Total = (CuoFij / DiasProyecta) * Dias

                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' Both the subsidy share and the credit reduce the tax.
                ImpuestoNeto = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' Unlike the other methods, a zero net also takes the else branch, so "51" and
                ' "51A" are both set to 0.
                If ImpuestoNeto > 0 Then
                    .Item("51").Total = ImpuestoNeto
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = ImpuestoNeto
                End If

                ' A captured "51" does not clear "51A". The "51A" captures below apply without a
                ' Capturado check and without clearing "51", so both can end up nonzero.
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
            MessageBox.Show("d_51_ISPT_SA_ (" & oTrabjador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
