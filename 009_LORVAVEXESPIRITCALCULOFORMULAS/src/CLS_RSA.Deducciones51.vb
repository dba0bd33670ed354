' Computes the per-period tax concept "51" and its companions for one worker by reading and
' overwriting Total values in a concept collection, using month-to-date figures from a second
' collection where one is passed. Each main calculation derives a taxable base (current, projected
' or prorated), looks up bracket rows through CLS_TABLAS_IMPUESTOS, computes IMP1 and CRED, and
' splits their difference into "51" when positive or "51A" when negative. Captured Cap1, Cap2 and
' Cap3 values override computed totals throughout, and the first nonzero one wins. The smaller
' methods fill the adjustment concepts 51B, 51C, 51D and 51E, and some of them write the same 51B
' or 51C total, so the order in which the caller runs them decides which value survives. No method
' sets a return value; results live only in the mutated concepts, and an exception is shown in a
' message box while totals already written stay in place.
Imports ESPIRIT.CALCULO.FORMULAS
Imports ESPIRIT
Imports ESPIRIT.CALCULO.IDS
Imports LORVAVEX.ESPIRIT.CALCULO.MODELOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_RSA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prorates a projected monthly tax onto the days of this period: it scales period plus
    ''' month-to-date PGR1 to a full month, applies the bracket formula, subtracts IMP1 already
    ''' taken this month and scales back to the period's days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc
        Try

            Trabajador = mTRABAJADOR
            ' Inside the nested With, a bare .Item refers to mANUALES (month-to-date values),
            ' while current-period values are always reached through the explicit mCONCEPTOS.Item.
            With mCONCEPTOS
                With mANUALES
                    Dim LimiteInferior As Double
                    Dim CuotaFija As Double
                    Dim Porcentaje As Double
                    Dim LimiteImpuesto As Double
                    Dim CreditoS As Double
                    Dim SumaDias As Double
                    ' Number of days that a monthly projection is scaled to; it is read from the
                    ' global parameters.
                    Dim DiasMesReal As Double = gPARAMS02.DiasProyecta


                    ' Days counted for the current period: valid, pending, vacation and the DIASC
                    ' and SEPD day concepts.
                    SumaDias = mCONCEPTOS.Item("DVIG").Total +
                               mCONCEPTOS.Item("DPEND").Total +
                               mCONCEPTOS.Item("DVAC").Total +
                               mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total


                    ' The same five day concepts accumulated earlier in the month, so the
                    ' projection rate covers the whole month so far.
                    Dim SumaDiasMes As Double = (.Item("DVIG").AcumuladoMensual +
                                                  .Item("DPEND").AcumuladoMensual +
                                                  .Item("DVAC").AcumuladoMensual +
                                                  .Item("DIASC").AcumuladoMensual +
                                                  .Item("SEPD").AcumuladoMensual)

                    Dim SumaDiasT As Double = SumaDias + SumaDiasMes

                    ' Tax and credit are only computed when the period has a positive PGR1;
                    ' otherwise IMP1, SUBS and CRED are all zeroed in the Else branch below.
                    If mCONCEPTOS.Item("PGR1").Total > 0 Then

                        ' Daily rate over the month so far, times the projection days. Example:
                        ' accumulated 3000 plus current 1500 over 30 total days, with 30
                        ' projection days, gives 4500. The SumaDias check zeroes it when the
                        ' period has no days.
                        Dim Proyeccion As Double = IIf(SumaDias > 0, ((.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total) / SumaDiasT) * DiasMesReal, 0)

                        ' A nonzero capture replaces PGR1's total, and the projection is then
                        ' rebuilt from the current period's days alone, without the month-to-date
                        ' amount. This runs whether or not PGR1 is marked Capturado.
                        If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                            Proyeccion = mCONCEPTOS.Item("PGR1").Total / SumaDias * DiasMesReal
                        ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                            Proyeccion = mCONCEPTOS.Item("PGR1").Total / SumaDias * DiasMesReal
                        ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                            Proyeccion = mCONCEPTOS.Item("PGR1").Total / SumaDias * DiasMesReal
                        End If

                        ' Bracket rows are chosen by the projected amount; only the rows from
                        ' GetTablaImpuestos113 and GetTablaImpuestos115 are kept.
                        Dim TablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Proyeccion)
                        CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Proyeccion)
                        Dim TablaCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Proyeccion)

                        LimiteInferior = TablaImp.LimiteInferior
                        CuotaFija = TablaImp.CuotaFija
                        Porcentaje = TablaImp.Excedente / 100
                        ' Bracket formula: excess over the lower limit times the rate, plus the
                        ' fixed fee. Example: 4500 with limit 4000, Excedente 10 and fee 200 gives
                        ' 500 × 0.10 + 200 = 250.
                        LimiteImpuesto = (Proyeccion - LimiteInferior) * Porcentaje + CuotaFija
                        ' The monthly tax already withheld this month is removed, so only the
                        ' remainder is spread; continuing the example with 100 withheld, 150
                        ' remains.
                        LimiteImpuesto = LimiteImpuesto - .Item("IMP1").AcumuladoMensual

                        ' The remainder is converted back to this period's share. Example: 150 /
                        ' 30 × 15 days = 75.
                        mCONCEPTOS.Item("IMP1").Total = LimiteImpuesto / DiasMesReal * SumaDias

                        If mCONCEPTOS.Item("IMP1").Capturado Then
                            If mCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                            ElseIf mCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
                            ElseIf mCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
                            End If
                        End If

                        ' SUBS is always zero on this path, so the 51 split below is effectively
                        ' IMP1 minus CRED.
                        mCONCEPTOS.Item("SUBS").Total = 0

                        CreditoS = TablaCred.CuotaFija
                        ' Credit works like the tax: the table's fixed amount minus what was
                        ' granted this month, prorated by period days. Captured CRED values
                        ' override it below even when CRED is not marked Capturado.
                        CreditoS = CreditoS - .Item("CRED").AcumuladoMensual
                        mCONCEPTOS.Item("CRED").Total = CreditoS / DiasMesReal * SumaDias

                        If mCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                        ElseIf mCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap2
                        ElseIf mCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap3
                        End If
                    Else

                        ' Without positive PGR1 the worker gets no tax or credit this period.
                        mCONCEPTOS.Item("IMP1").Total = 0
                        mCONCEPTOS.Item("SUBS").Total = 0
                        mCONCEPTOS.Item("CRED").Total = 0

                    End If


                    ' A positive net goes to concept 51 and a negative net to 51A. When the net is
                    ' exactly zero, neither branch runs and both keep whatever totals they already
                    ' had.
                    Dim SUBSIDIO As Double = mCONCEPTOS.Item("IMP1").Total - (mCONCEPTOS.Item("SUBS").Total + mCONCEPTOS.Item("CRED").Total)
                    If SUBSIDIO > 0 Then
                        mCONCEPTOS.Item("51").Total = SUBSIDIO
                        mCONCEPTOS.Item("51A").Total = 0
                    ElseIf SUBSIDIO < 0 Then
                        mCONCEPTOS.Item("51").Total = 0
                        mCONCEPTOS.Item("51A").Total = SUBSIDIO
                    End If

                    ' A negative IMP1 is moved as a positive amount into concept 800, and both 51
                    ' and 51A are cleared; the capture checks below can still set them again.
                    If mCONCEPTOS.Item("IMP1").Total < 0 Then
                        mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * -1
                        mCONCEPTOS.Item("51").Total = 0
                        mCONCEPTOS.Item("51A").Total = 0
                    End If

                    ' A captured 51 clears 51A first. If 51A is also captured, the next block
                    ' clears 51, so a captured 51A takes precedence when both are flagged.
                    If mCONCEPTOS.Item("51").Capturado Then

                        mCONCEPTOS.Item("51A").Total = 0
                        If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                        ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                        ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                            mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                        End If

                    End If

                    If mCONCEPTOS.Item("51A").Capturado Then
                        mCONCEPTOS.Item("51").Total = 0
                        If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                        ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                        ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                        End If
                    End If


                End With
            End With

        Catch ex As Exception
            ' Any exception ends the calculation here; totals written before the failure remain in
            ' the collection.
            MessageBox.Show("d_51_ISR_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Spreads the month's remaining tax evenly over the pay periods left in the month, instead of
    ''' prorating by days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim Trabajador As CLS_TRABAJADORc
        Try

            Trabajador = mTRABAJADOR
            ' The With blocks nest so that .SecuenciasMes and .SecuenciaActual come from mPERIODO,
            ' and later .Item comes from mANUALES.
            With mCONCEPTOS
                With mPERIODO
                    Dim LimiteInferior As Double
                    Dim CuotaFija As Double
                    Dim Porcentaje As Double
                    Dim LimiteImpuesto As Double
                    Dim CreditoS As Double

                    Dim SecuenciasMesN As Integer

                    ' Periods left in the month including the current one. Example: 4 periods with
                    ' the current one at 2 gives 3; a count of zero or less is raised to 1 so the
                    ' later divisions stay valid.
                    SecuenciasMesN = .SecuenciasMes - .SecuenciaActual + 1
                    If SecuenciasMesN <= 0 Then SecuenciasMesN = 1

                    With mANUALES

                        Dim PGR1 As Double
                        ' A captured PGR1 takes only Cap1 and is used as the monthly figure
                        ' directly, without projection.
                        If mCONCEPTOS.Item("PGR1").Capturado Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                            PGR1 = mCONCEPTOS.Item("PGR1").Total
                        Else
                            ' Otherwise the current PGR1 is assumed to repeat for each remaining
                            ' period and is added to what was accrued. Example: 1000 × 3 + 2000
                            ' accumulated = 5000.
                            PGR1 = (mCONCEPTOS.Item("PGR1").Total * SecuenciasMesN) + .Item("PGR1").AcumuladoMensual
                        End If

                        ' The gate tests this period's PGR1 total, not the projected monthly
                        ' figure.
                        If mCONCEPTOS.Item("PGR1").Total > 0 Then

                            Dim TablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                            CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                            Dim TablaCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                            ' A captured IMP1 replaces the monthly remainder with Cap1; it is then
                            ' still divided by the remaining periods below.
                            If mCONCEPTOS.Item("IMP1").Capturado Then
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                            Else
                                LimiteInferior = TablaImp.LimiteInferior
                                CuotaFija = TablaImp.CuotaFija
                                Porcentaje = TablaImp.Excedente / 100
                                LimiteImpuesto = (PGR1 - LimiteInferior) * Porcentaje + CuotaFija
                                ' Monthly tax for the projected amount minus IMP1 already withheld
                                ' this month.
                                mCONCEPTOS.Item("IMP1").Total = LimiteImpuesto - .Item("IMP1").AcumuladoMensual
                            End If

                            ' A captured CRED likewise takes only Cap1; otherwise it is the
                            ' table's fixed credit minus credit already granted this month.
                            If mCONCEPTOS.Item("CRED").Capturado Then
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                            Else
                                CreditoS = TablaCred.CuotaFija
                                mCONCEPTOS.Item("CRED").Total = CreditoS - .Item("CRED").AcumuladoMensual
                            End If

                            ' Each remaining period takes an equal share. Example: 300 left with 3
                            ' periods to go gives 100 now.
                            mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / SecuenciasMesN
                            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / SecuenciasMesN
                        Else

                            ' Without positive PGR1 this period, tax, credit and SUBS are cleared.
                            mCONCEPTOS.Item("IMP1").Total = 0
                            mCONCEPTOS.Item("CRED").Total = 0
                            mCONCEPTOS.Item("SUBS").Total = 0

                        End If


                        ' Net of tax and credit, split into 51 or 51A; a zero net leaves both
                        ' untouched, as in d_51_ISPT_.
                        Dim SUBSIDIO As Double = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                        If SUBSIDIO > 0 Then
                            mCONCEPTOS.Item("51").Total = SUBSIDIO
                            mCONCEPTOS.Item("51A").Total = 0
                        ElseIf SUBSIDIO < 0 Then
                            mCONCEPTOS.Item("51").Total = 0
                            mCONCEPTOS.Item("51A").Total = SUBSIDIO
                        End If

                        ' Here the captured 51 value is applied first and 51A is cleared after it;
                        ' a captured 51A below still clears 51, so 51A wins when both are
                        ' captured.
                        If mCONCEPTOS.Item("51").Capturado Then
                            If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                            ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                            ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                            End If
                            mCONCEPTOS.Item("51A").Total = 0

                        End If


                        If mCONCEPTOS.Item("51A").Capturado Then
                            If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                            ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                            End If
                            mCONCEPTOS.Item("51").Total = 0
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' The message carries the worker's Clave so the failing record can be found.
            MessageBox.Show("d_51_ISPT_Proyecta (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month using the daily salary for the days still to come, then prorates tax and
    ''' credit by days worked. Its handling depends on the category "SEMANAL" or "QUINCENAL" and on
    ''' whether this is the month's last period.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Dim Trabajador As CLS_TRABAJADORc
        Try

            Trabajador = mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    Dim LimiteInferior As Double
                    Dim CuotaFija As Double
                    Dim Porcentaje As Double
                    Dim LimiteImpuesto As Double
                    Dim CreditoS As Double

                    Dim SecuenciasMesN As Double

                    ' Remaining periods including the current one, never below 1; here it is held
                    ' as a Double.
                    SecuenciasMesN = .SecuenciasMes - .SecuenciaActual + 1
                    If SecuenciasMesN <= 0 Then SecuenciasMesN = 1

                    With mANUALES

                        Dim PSubsidio As Double
                        Dim NSubsidio As Double
                        Dim Sumadias As Double
                        Dim Dias As Integer

                        ' Period length in days: 7 for "SEMANAL", 15 for any other category.
                        Dim DiasPeriodo As Integer = IIf(mPERIODO.Categoria = "SEMANAL", 7, 15)

                        ' Future days to project, excluding the current period. Example: weekly
                        ' with 3 periods left gives 21 − 7 = 14; at month end it is 0, and the
                        ' subtraction is skipped.
                        PSubsidio = IIf(mPERIODO.IsMesFin, 0, SecuenciasMesN * DiasPeriodo)

                        If PSubsidio > 0 Then
                            PSubsidio = PSubsidio - DiasPeriodo
                        End If
                        ' Days from the current period to the month's end, including the current
                        ' one; it is the divisor for the mid-month proration and is 0 at month
                        ' end, where no branch divides by it.
                        NSubsidio = IIf(mPERIODO.IsMesFin, 0, SecuenciasMesN * DiasPeriodo)

                        ' Nominal days in the whole month, used at month end to scale a negative
                        ' 51A.
                        Dias = mPERIODO.SecuenciasMes * DiasPeriodo

                        ' Days in this period from the DVIG, SEPD and DVAC concepts.
                        Sumadias = mCONCEPTOS.Item("DVIG").Total + _
                                   mCONCEPTOS.Item("SEPD").Total + _
                                   mCONCEPTOS.Item("DVAC").Total

                        ' The same days plus their month-to-date amounts from mANUALES.
                        Dim Dtotal As Double = (Sumadias + .Item("DVIG").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DVAC").AcumuladoMensual)


                        ' Converted to Integer by implicit rounding; it is only used to test
                        ' whether any days exist at all.
                        Dim DiasMesC As Integer = (Dtotal)
                        Dim PGR1 As Double

                        ' A captured PGR1 takes Cap1 as the whole monthly base.
                        If mCONCEPTOS.Item("PGR1").Capturado Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                            PGR1 = mCONCEPTOS.Item("PGR1").Total
                        Else
                            ' Otherwise: current plus accumulated PGR1 plus the daily salary for
                            ' the future days. Example: 14 days at 200 adds 2800.
                            PGR1 = mCONCEPTOS.Item("PGR1").Total + .Item("PGR1").AcumuladoMensual + _
                                  (Trabajador.SueldoDiario * PSubsidio)
                        End If

                        ' The gate uses the current period's PGR1 total; without it, IMP1 and CRED
                        ' are zeroed below.
                        If mCONCEPTOS.Item("PGR1").Total > 0 Then

                            Dim TablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1)
                            CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1)
                            Dim TablaCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1)

                            If mCONCEPTOS.Item("IMP1").Capturado Then
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                            Else
                                LimiteInferior = TablaImp.LimiteInferior
                                CuotaFija = TablaImp.CuotaFija
                                Porcentaje = TablaImp.Excedente / 100
                                LimiteImpuesto = (PGR1 - LimiteInferior) * Porcentaje + CuotaFija
                                ' For the two known categories the result is chosen here; any
                                ' other category leaves IMP1 as it was.
                                If mPERIODO.Categoria = "SEMANAL" Then
                                    If mPERIODO.IsMesFin Then
                                        ' With no days at all, the period gets no tax; otherwise,
                                        ' at month end, it takes the whole monthly remainder after
                                        ' IMP1 already withheld.
                                        If DiasMesC + Sumadias = 0 Then
                                            mCONCEPTOS.Item("IMP1").Total = 0
                                        Else
                                            mCONCEPTOS.Item("IMP1").Total = LimiteImpuesto - .Item("IMP1").AcumuladoMensual
                                        End If
                                    Else
                                        ' Mid-month weekly: the monthly remainder is spread over
                                        ' the days left and multiplied by this period's days.
                                        ' Example: 280 remaining / 21 days × 7 = 93.33.
                                        If DiasMesC + Sumadias = 0 Then
                                            mCONCEPTOS.Item("IMP1").Total = 0
                                        Else
                                            '_Dias * Dias - Trabajados *Dias de Proyecc
                                            mCONCEPTOS.Item("IMP1").Total = ((LimiteImpuesto - .Item("IMP1").AcumuladoMensual) / NSubsidio * Sumadias)
                                        End If
                                    End If
                                End If

                                ' Mid-month quincenal divides the full monthly tax without
                                ' subtracting IMP1 already withheld, unlike the weekly branch.
                                If mPERIODO.Categoria = "QUINCENAL" Then
                                    If mPERIODO.IsMesFin Then

                                        If DiasMesC + Sumadias = 0 Then
                                            mCONCEPTOS.Item("IMP1").Total = 0
                                        Else

                                            mCONCEPTOS.Item("IMP1").Total = LimiteImpuesto - .Item("IMP1").AcumuladoMensual
                                        End If
                                    Else
                                        ' The same zero-days guard as the weekly branch; otherwise
                                        ' the proration is LimiteImpuesto / NSubsidio × Sumadias.
                                        If DiasMesC + Sumadias = 0 Then
                                            mCONCEPTOS.Item("IMP1").Total = 0
                                        Else

                                            '_Dias * Dias - Trabajados * Dias de Proyecc
                                            mCONCEPTOS.Item("IMP1").Total = ((LimiteImpuesto) / NSubsidio * Sumadias)
                                        End If
                                    End If
                                End If

                            End If


                            ' A captured CRED takes Cap1; otherwise the credit follows the same
                            ' category, month-end and zero-days branches as IMP1.
                            If mCONCEPTOS.Item("CRED").Capturado Then
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                            Else
                                CreditoS = TablaCred.CuotaFija
                                ' Only a positive table credit is prorated; a zero or negative one
                                ' takes the Else branch.
                                If CreditoS > 0 Then


                                    If mPERIODO.Categoria = "SEMANAL" Then
                                        If mPERIODO.IsMesFin Then
                                            If DiasMesC + Sumadias = 0 Then
                                                mCONCEPTOS.Item("CRED").Total = 0
                                            Else
                                                mCONCEPTOS.Item("CRED").Total = ((CreditoS - .Item("CRED").AcumuladoMensual))
                                            End If
                                        Else
                                            If DiasMesC + Sumadias = 0 Then
                                                mCONCEPTOS.Item("CRED").Total = 0
                                            Else

                                                '_Dias * Dias - Trabajados * Dias de Proyecc
                                                mCONCEPTOS.Item("CRED").Total = ((CreditoS - .Item("CRED").AcumuladoMensual) / NSubsidio * Sumadias)
                                            End If
                                        End If

                                    End If
                                    ' Mid-month quincenal again uses the full table credit without
                                    ' removing credit already granted.
                                    If mPERIODO.Categoria = "QUINCENAL" Then
                                        If mPERIODO.IsMesFin Then

                                            If DiasMesC + Sumadias = 0 Then
                                                mCONCEPTOS.Item("CRED").Total = 0
                                            Else
                                                mCONCEPTOS.Item("CRED").Total = CreditoS - .Item("CRED").AcumuladoMensual
                                            End If
                                        Else
                                            If DiasMesC + Sumadias = 0 Then
                                                mCONCEPTOS.Item("CRED").Total = 0
                                            Else

                                                '_Dias * Dias - Trabajados * Dias de Proyecc
                                                mCONCEPTOS.Item("CRED").Total = (CreditoS / NSubsidio * Sumadias)
                                            End If
                                        End If
                                    End If
                                Else
                                    ' With no credit in the table, any credit granted earlier this
                                    ' month is reversed as a negative amount. Example: 120 granted
                                    ' gives −120.
                                    mCONCEPTOS.Item("CRED").Total = 0
                                    If .Item("CRED").AcumuladoMensual > 0 Then
                                        mCONCEPTOS.Item("CRED").Total = (.Item("CRED").AcumuladoMensual * -1)
                                    End If

                                End If

                            End If

                        Else

                            ' SUBS is not touched on this path, unlike the other calculations.
                            mCONCEPTOS.Item("IMP1").Total = 0
                            mCONCEPTOS.Item("CRED").Total = 0

                        End If


                        ' The net split ignores SUBS; a zero net leaves 51 and 51A unchanged.
                        Dim SUBSIDIO As Double = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                        If SUBSIDIO > 0 Then
                            mCONCEPTOS.Item("51").Total = SUBSIDIO
                            mCONCEPTOS.Item("51A").Total = 0
                        ElseIf SUBSIDIO < 0 Then
                            mCONCEPTOS.Item("51").Total = 0
                            mCONCEPTOS.Item("51A").Total = SUBSIDIO
                        End If


                        ' Before month end a negative net is not paid out: 51 and 51A are cleared
                        ' and CRED is set equal to IMP1, so the period nets to zero.
                        If Not mPERIODO.IsMesFin And mCONCEPTOS.Item("51A").Total <> 0 Then
                            mCONCEPTOS.Item("51").Total = 0
                            mCONCEPTOS.Item("51A").Total = 0
                            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("IMP1").Total
                        End If

                        ' At month end a negative 51A is scaled by days worked against the month's
                        ' nominal days. Example: −300 / 28 × 14 = −150.
                        If mPERIODO.IsMesFin And mCONCEPTOS.Item("51A").Total < 0 Then
                            mCONCEPTOS.Item("51A").Total = (mCONCEPTOS.Item("51A").Total / Dias) * (.Item("DVIG").AcumuladoMensual + Sumadias)
                        End If


                        ' A captured 51 wins over the computed value and clears 51A; a captured
                        ' 51A below clears 51 again.
                        If mCONCEPTOS.Item("51").Capturado Then
                            If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                            ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                            ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                            End If
                            mCONCEPTOS.Item("51A").Total = 0

                        End If


                        If mCONCEPTOS.Item("51A").Capturado Then
                            If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                            ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                            End If
                            mCONCEPTOS.Item("51").Total = 0
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Calculates tax, subsidy and credit for the current period alone, with no month-to-date
    ''' values, projecting the period to a month by days.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Trabajador As CLS_TRABAJADORc
        Try

            Trabajador = mTRABAJADOR
            With mCONCEPTOS
                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Porcentaje As Double
                Dim LimiteImpuesto As Double
                Dim CreditoS As Double
                Dim SumaDias As Double
                ' The parameter value is replaced on the next line by a fixed constant, so this
                ' method's projection and proration always use 30.4166.
                Dim DiasMesReal As Double = gPARAMS02.DiasProyecta
                DiasMesReal = 30.4166

                ' Days come from DNOM and DPEND, not the day concepts used by the other
                ' calculations.
                SumaDias = .Item("DNOM").Total + .Item("DPEND").Total
                ' Monthly projection from this period only. Example: 1500 over 15 days × 30.4166 ≈
                ' 3041.66.
                Dim Proyeccion As Double = (.Item("PGR1").Total / SumaDias) * DiasMesReal

                ' A nonzero capture replaces PGR1 even when PGR1 is not flagged Capturado, and the
                ' projection is rebuilt from it.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Proyeccion = .Item("PGR1").Total / SumaDias * DiasMesReal
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    Proyeccion = .Item("PGR1").Total / SumaDias * DiasMesReal
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    Proyeccion = .Item("PGR1").Total / SumaDias * DiasMesReal
                End If
                ' Zero days would make the division above non-finite, so the projection is forced
                ' to 0 before the table lookups.
                If SumaDias = 0 Then Proyeccion = 0

                ' All three lookups are kept here: tax rows, subsidy rows and credit rows.
                Dim TablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Proyeccion)
                Dim TablaSubs As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Proyeccion)
                Dim TablaCred As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Proyeccion)

                LimiteInferior = TablaImp.LimiteInferior
                CuotaFija = TablaImp.CuotaFija
                Porcentaje = TablaImp.Excedente / 100
                LimiteImpuesto = (Proyeccion - LimiteInferior) * Porcentaje + CuotaFija

                ' Monthly tax scaled back to this period's days; captures replace it only when
                ' IMP1 is flagged Capturado.
                .Item("IMP1").Total = LimiteImpuesto / DiasMesReal * SumaDias
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If

                End If

                Dim TOTALSUB As Double
                Dim LimiteInferiorSubs As Double
                Dim CuotaFijaSubs As Double
                Dim PorcentajeSubs As Double
                LimiteInferiorSubs = TablaSubs.LimiteInferior
                CuotaFijaSubs = TablaSubs.CuotaFija
                PorcentajeSubs = TablaSubs.Excedente / 100
                ' The subsidy base multiplies the excess by both the tax rate and the subsidy
                ' row's rate, adds the row's fixed amount and applies gPARAMS02.FactorSubcidio.
                ' Example: a base of 200 with factor 0.8 gives 160.
                TOTALSUB = ((Proyeccion - LimiteInferiorSubs) * Porcentaje * PorcentajeSubs + CuotaFijaSubs) * gPARAMS02.FactorSubcidio
                .Item("SUBS").Total = TOTALSUB / DiasMesReal * SumaDias
                ' SUBN gets the remaining part of the same base (200 − 160 = 40 in the example),
                ' prorated by days like SUBS.
                .Item("SUBN").Total = ((Proyeccion - LimiteInferiorSubs) * Porcentaje * PorcentajeSubs + CuotaFijaSubs - TOTALSUB) / DiasMesReal * SumaDias


                ' Prorated table credit; nonzero captures override it regardless of the Capturado
                ' flag.
                CreditoS = TablaCred.CuotaFija
                .Item("CRED").Total = CreditoS / DiasMesReal * SumaDias
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If
                ' Net of tax minus subsidy and credit; here a zero net clears both 51 and 51A.
                Dim SUBSIDIO As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If SUBSIDIO > 0 Then
                    .Item("51").Total = SUBSIDIO
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = SUBSIDIO
                End If

                ' Concept 51 is overridden only when flagged Capturado.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If


                ' 51A captures apply whenever nonzero, and 51 is not cleared when they do.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes an extra tax for concepts 30 and 21 when their Reglamento is 86, using the rate
    ''' increase their monthly share causes on salary, and stores the sum in 51B.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Three separate calculators keep the base salary's ISPT apart from the ISPT with each
        ' concept added.
        Dim oIMP As New CLS_IMPUESTOS
        Dim oIMP30 As New CLS_IMPUESTOS
        Dim oIMP21 As New CLS_IMPUESTOS
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            xCONCEPTOS = mCONCEPTOS

            Dim dAjuste21 As Double
            Dim dAjuste30 As Double
            Dim dSueldoM As Double
            Dim dDiasM As Integer

            Dim dISPT As Double
            Dim dTASA As Double

            Dim dISPT30 As Double
            Dim dISPT21 As Double

            Dim dIMPUESTO30 As Double
            Dim dIMPUESTO21 As Double

            ' The month is fixed at 30 days here.
            dDiasM = 30

            ' Base monthly salary and its ISPT, computed once and compared against both concepts.
            dSueldoM = mTRABAJADOR.SueldoDiario * dDiasM
            oIMP.CalculoReglamento113SinSubsEmp_(dSueldoM)

            '######## 30

            If xCONCEPTOS.Item("30").Reglamento = 86 Then


                '------------ IMPUESTO ADICIONAL POR LA GRATIFICACIÓN
                dAjuste30 = xCONCEPTOS.Item("30").Total - xCONCEPTOS.Item("EX30").Total

                ' Taxable part of the concept (total minus EX30) scaled to 30 days out of 365.
                ' Example: 3650 becomes 300.
                dISPT30 = dAjuste30 / 365 * dDiasM

                Dim dSueldoPGR30 As Double = dSueldoM + dISPT30

                oIMP30.CalculoReglamento113SinSubsEmp_(dSueldoPGR30)

                ' Extra ISPT caused by adding the monthly share. Example: salary 6000 becomes
                ' 6300, and if ISPT rises by 30 the rate is 30 / 300 = 0.10, so tax = 3650 × 0.10
                ' = 365.
                dISPT = oIMP30.ISPT - oIMP.ISPT

                ' A zero share would make the rate a division by zero, so the tax is set to 0
                ' instead.
                If dISPT30 <> 0 Then
                    dTASA = dISPT / dISPT30
                    dIMPUESTO30 = dAjuste30 * dTASA
                Else
                    dIMPUESTO30 = 0
                End If
            Else
                dIMPUESTO30 = 0
            End If

            '#### 21
            If xCONCEPTOS.Item("21").Reglamento = 86 Then


                '------------ IMPUESTO ADICIONAL POR LA PRIMA VACACIONAL
                dAjuste21 = xCONCEPTOS.Item("21").Total - xCONCEPTOS.Item("EX21").Total

                ' Same method for concept 21 with its exempt EX21; dISPT and dTASA are reused but
                ' fully recomputed.
                dISPT21 = dAjuste21 / 365 * dDiasM

                Dim dSueldoPGR21 As Double = dSueldoM + dISPT21

                oIMP21.CalculoReglamento113SinSubsEmp_(dSueldoPGR21)

                ' Increase over the same base ISPT computed before concept 30 was considered.
                dISPT = oIMP21.ISPT - oIMP.ISPT

                ' A zero monthly share for concept 21 gives no extra tax, as with concept 30.
                If dISPT21 <> 0 Then
                    dTASA = dISPT / dISPT21
                    dIMPUESTO21 = dAjuste21 * dTASA
                Else
                    dIMPUESTO21 = 0
                End If
            Else
                dIMPUESTO21 = 0
            End If


            '------------ EL IMPUESTO ADICIONAL RESULTANTE

            xCONCEPTOS.Item("51B").Total = dIMPUESTO30 + dIMPUESTO21
            ' 51B is always overwritten with the sum of the two extra taxes. In a period flagged
            ' IsEspecial but not IsEspecial2, the regular 51, 51A, IMP1 and CRED totals are all
            ' cleared, leaving the extra tax as the period's only tax.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                xCONCEPTOS.Item("51A").Total = 0
                xCONCEPTOS.Item("51").Total = 0
                xCONCEPTOS.Item("IMP1").Total = 0
                xCONCEPTOS.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_RSA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from its capture, or from PGR3 taxed at the worker's average monthly rate.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim dDiasM As Integer
        Dim dSueldoM As Double
        Dim dTASA As Double = 0
        Dim oIMP As New CLS_IMPUESTOS
        Try

            Dim xCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            ' When captured, the first nonzero Cap applies, and an all-zero capture sets the total
            ' to 0 explicitly.
            If xCONCEPTO.Capturado Then
                If xCONCEPTO.Cap1 <> 0 Then
                    xCONCEPTO.Total = xCONCEPTO.Cap1
                ElseIf xCONCEPTO.Cap2 <> 0 Then
                    xCONCEPTO.Total = xCONCEPTO.Cap2
                ElseIf xCONCEPTO.Cap3 <> 0 Then
                    xCONCEPTO.Total = xCONCEPTO.Cap3
                Else
                    xCONCEPTO.Total = 0
                End If

            Else
                ' Month length comes from the calendar month of the period's start date, e.g. 31
                ' for a start in a 31-day month.
                dDiasM = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                dSueldoM = mTRABAJADOR.SueldoDiario * dDiasM
                oIMP.CalculoReglamento113_(dSueldoM)
                ' Average rate on the monthly salary applied to PGR3. Example: daily 200 × 31 =
                ' 6200, ISPT 620 gives 0.10, so a PGR3 of 1000 yields 100.
                dTASA = oIMP.ISPT / dSueldoM
                Dim dIMPUESTO As Double = mCONCEPTOS.Item("PGR3").Total * dTASA
                xCONCEPTO.Total = dIMPUESTO
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Moves a captured 51D amount into 51B and clears 51D.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("51D")
            ' Only Cap1 is read; d_51x_REGLAMENTO_86_ and d_51B_AJUSTE_ISPT_ also write 51B, so
            ' whichever runs later decides its final total.
            If mCONCEPTO.Capturado Then
                mCONCEPTOS.Item("51B").Total = mCONCEPTO.Cap1
                mCONCEPTO.Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Replaces 51B with its own first nonzero capture; with no captures, the total set by earlier
    ''' steps is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The captures are applied without checking Capturado.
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
    ''' Fills 51C from a captured Cap1 or by taking this period's installment from the worker's 51C
    ''' balances.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim oSaldo As CLS_SALDOS
        Dim dPeriodo As Double
        Try
            ' A captured 51C with Cap1 zero is cleared to 0, even though Cap2 or Cap3 may be set.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                ' Every balance keyed "51C" is processed, so several matching balances add up in
                ' the total, while Saldo ends with the last one's remainder.
                For Each oSaldo In mSALDOS
                    If oSaldo.ClaveConcepto = "51C" Then
                        ' Balance left after this installment. Example: balance 500 with
                        ' installment 200 leaves 300.
                        dPeriodo = oSaldo.Saldo - oSaldo.Descuento
                        ' A positive remainder takes the installment; otherwise the whole balance
                        ' is taken and the saved remainder is 0. Example: balance 150 with
                        ' installment 200 takes 150. The += adds to whatever 51C total is already
                        ' present.
                        mCONCEPTOS.Item("51C").Total += IIf(dPeriodo > 0, oSaldo.Descuento, oSaldo.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(dPeriodo > 0, dPeriodo, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51E only from its captures; it is never computed.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' The first nonzero Cap wins without a Capturado check; with all zero, the
                ' existing total stays.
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

End Class
