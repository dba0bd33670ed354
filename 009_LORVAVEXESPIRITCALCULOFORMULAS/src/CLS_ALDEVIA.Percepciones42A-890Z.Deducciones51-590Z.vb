' Computes payroll concept amounts for one worker and period by reading and writing entries of a
' concept collection keyed by code strings. Most methods follow one pattern: a captured entry
' takes the first nonzero of Cap1, Cap2 and Cap3 as its Total, and otherwise a formula builds
' Total from other concepts' totals or accumulations. The methods share state only through the
' collections passed in, and many read totals that others write. For example, 46 and 50 add into
' PGR1, which d_51_ISPT_ later reads, and several methods write 51B, which d_51B_AJUSTE_ISPT_ can
' override, so the caller's order of calls decides the results. Each method catches its own
' exceptions and shows them in a message box instead of rethrowing, so fields set before the
' failure keep their new values.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

#Region "Percepciones"

    ''' <summary>
    ''' A captured 42A takes its first nonzero capture, for example Cap1=0, Cap2=150, Cap3=80 gives
    ''' 150, and all zeros give 0. An uncaptured 42A keeps whatever Total it already had. Exento and
    ''' Gravado are zeroed in both cases.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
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
                End If

                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as 42A, applied to concept 44, also zeroing its exempt and taxable parts.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44")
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
                End If

                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule for 44A, but unlike 42A and 44 it leaves Exento and Gravado as they were.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44A")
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
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured, the total is the annual accumulation of 54 minus half of 71's current Total. For
    ''' example, 12000 accumulated and 71 at 800 gives 11600. Concept 71 must already be computed
    ''' when this runs.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same sources and formula as 43, so when neither is captured 43 and 43A end with
    ''' equal totals.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds concept 45 from a daily rate times days worked, capped monthly, then rounds it. It
    ''' copies the result to 49 and splits 49 into exempt and taxable parts against a second,
    ''' day-based limit.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Day count used as the multiplier, summed from the current totals of
                        ' DVIG, DVAC and SEPD.
                        Dim AusUnosVac_ = .Item("DVIG").Total +
                                        .Item("DVAC").Total +
                                        .Item("SEPD").Total

                        ' The monthly cap uses daily UMA when the text flag AplicaUma equals "SI",
                        ' otherwise the daily minimum wage, times 30 and rounded to whole units.
                        Dim mTopeLey As Double = CDbl(IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Dim mTotLey As Double = mTopeLey * 30

                        mTotLey = Math.Round(mTotLey, 0) 'Redondea el limite

                        Dim mCapital, mPorc_vd As Double

                        ' A captured amount comes from Cap1 only and is not held to the monthly
                        ' cap. Otherwise the percentage depends on whether the worker type starts
                        ' with "S".
                        If .Item("45").Capturado Then
                            mCapital = .Item("45").Cap1
                        Else
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mPorc_vd = gPARAMS02.ValesDespensaSp / 100
                            Else
                                mPorc_vd = gPARAMS02.ValesDespensaCp / 100
                            End If
                            ' Multiplying by 30 and dividing by 30 cancel, leaving integrated
                            ' daily salary times the percentage. For example, 500 at 10% is 50 a
                            ' day, and 30 days give 1500, kept unless it exceeds the cap.
                            mCapital = (mTRABAJADOR.SueldoIntegrado * 30 * mPorc_vd) / 30
                            mCapital = mCapital * AusUnosVac_
                            'tope mensual
                            If mCapital > mTotLey Then mCapital = mTotLey
                        End If

                        'ARTICULO41BIS CONSIDERA PARA AUXILIAR ECONOMICAS A  LOS GERENTES O DIRECTORES CON RAZON SOCIAL
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" AndAlso InStr("11301,11303,11305,11307,11309,11310,11312,11314,11316,11318,11320,11322,11323,11325,11327,11329,11331,11333,11334,11336,11338,11340,11342,11344,11345,11347,11349,11351", mPERIODO.Clave.Trim) Then
                            ' InStr gives a nonzero position whenever the trimmed period key
                            ' occurs anywhere in the comma-separated text, so the amount is zeroed
                            ' for a category starting with "S" and such a key, including a
                            ' captured amount.
                            mCapital = 0 ' NO APLICA PARA GERENTES O DIRECTORES
                        End If

                        ' Rounds to whole units, going up only when the fraction is strictly above
                        ' 0.5. For example, 1234.5 becomes 1234 and 1234.51 becomes 1235. Negative
                        ' values always truncate toward zero.
                        If (mCapital - CDbl(Math.Truncate(CDec(mCapital)))) > 0.5 Then
                            mCapital = CDbl(Math.Truncate(CDec(mCapital)) + 1)
                        Else
                            mCapital = CDbl(Math.Truncate(CDec(mCapital)))
                        End If

                        .Item("45").Total = mCapital


                        ' Concept 49 carries the same rounded amount and holds the exempt/taxable
                        ' split below.
                        .Item("49").Total = mCapital


                        '** PARA EL ISR
                        mTopeLey = CDbl(IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * AusUnosVac_

                        ' This limit uses the boolean Exento_UMA rather than the AplicaUma text,
                        ' is multiplied by the day count instead of 30, and is not rounded. The
                        ' exempt part is the smaller of the total and the limit. For example, a
                        ' total of 1500 with 100 a day for 10 days gives exempt 1000.
                        Dim mListaCapExentoEnTablaISR As Double = CDbl(IIf(.Item("45").Total <= mTopeLey, .Item("45").Total, mTopeLey))

                        ' EX49 mirrors the exempt amount for later lookup.
                        .Item("EX49").Total = mListaCapExentoEnTablaISR


                        .Item("49").Exento = mListaCapExentoEnTablaISR

                        ' The taxable part is the remainder, 500 in the example above, and it is
                        ' never negative because the exempt part never exceeds the total.
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is treated as a count of days paid at 40% of the daily salary, for example 300 × 0.4 ×
    ''' 3 = 360. Cap2 and Cap3 are taken as amounts. When all three are zero, Total keeps its prior
    ''' value.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' Adds into PGR1, which d_51_ISPT_ reads, so this must run before it and only once
                ' per calculation, because a second call adds the total again.
                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0 'para este concepto el exento va en cero
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture order as 46 but without a salary factor, and it also adds its total into PGR1
    ''' on every call.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0 'para este concepto el exento va en cero
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 is read, and only when captured, so an uncaptured 890Z keeps any Total set
    ''' elsewhere, such as by d_51D_AjusteAnualIspt.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirror of 890Z for 590Z, with the same Cap1-only rule.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds the tax on concept 31's taxable part by a marginal rate. The base is the daily salary
    ''' times the days in the month of FechaInicial. The taxable part (31 minus EX31) is spread as
    ''' (SDA/365)×30.4 and added to the base, and the tax difference divided by that share gives a
    ''' rate applied to the whole SDA. For example, SDA 36500 gives a share of 3040, and a tax
    ''' difference of 304 gives a rate of 0.1 and a result of 3650.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Two separate tax objects keep the base ISPT available while the second computes the tax
        ' with the added share.
        Dim mImpuestos_base As New CLS_IMPUESTOS
        Dim mImpuestos_Reglamento As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim mDiasPeriodo As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mPGR1_BASE As Double = mTRABAJADOR.SueldoDiario * mDiasPeriodo
                mImpuestos_base.CalculoReglamento113SinSubsEmp_(mPGR1_BASE)

                Dim mPGR30_SDA As Double
                Dim mPGR30_SDE As Double
                Dim mPGR30_ISR As Double
                Dim _ISR_PTU_ As Double
                If .Item("31").Reglamento = 86 Then
                    mPGR30_SDA = (.Item("31").Total - .Item("EX31").Total)
                    mPGR30_SDE = ((mPGR30_SDA / 365) * 30.4)

                    Dim mPGR1_Reglamento_30 As Double = (mPGR1_BASE + mPGR30_SDE)

                    mImpuestos_Reglamento.CalculoReglamento113SinSubsEmp_(mPGR1_Reglamento_30)

                    mPGR30_ISR = (mImpuestos_Reglamento.ISPT - mImpuestos_base.ISPT)

                    ' With no taxable share the rate cannot be formed, so the result is zero.
                    If mPGR30_SDE <> 0 Then
                        Dim mTasa_Reglamento = mPGR30_ISR / mPGR30_SDE
                        _ISR_PTU_ = mPGR30_SDA * mTasa_Reglamento
                    Else
                        _ISR_PTU_ = 0
                    End If
                Else
                    _ISR_PTU_ = 0
                End If

                ' Overwrites 51B with no capture check, so a later d_51B_AJUSTE_ISPT_ is what lets
                ' captured values win.
                .Item("51B").Total = _ISR_PTU_

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ALDEVIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts the period's income to a monthly equivalent, looks up tax and subsidy tables, and
    ''' converts both back to the days worked. Outside the month's first period it works on income
    ''' and days accumulated for the month and subtracts what earlier periods already charged. The
    ''' net amount then goes to 51 when positive or to 51A when not.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Days in the current period, from DVIG, DVAC and DPEND. This set differs from
                    ' the one used for vouchers in p_45.
                    Dim _CDD_ =
                        .Item("DVIG").Total +
                        .Item("DVAC").Total +
                        .Item("DPEND").Total

                    ' Days already paid earlier in the month, taken from the monthly accumulations
                    ' in mANUALES.
                    Dim _DPS_ =
                         mANUALES.Item("DVIG").AcumuladoMensual +
                         mANUALES.Item("DPEND").AcumuladoMensual +
                         mANUALES.Item("DVAC").AcumuladoMensual

                    Dim _PGR1_ As Double

                    ' In the first period only current income and days are used. Later, the totals
                    ' are cumulative, for example (5000 + 5000) / (15 + 15) × 30.4166 ≈ 10138.87.
                    ' Zero days give a zero monthly equivalent.
                    If mPERIODO.IsMesInicio Then
                        If _CDD_ > 0 Then
                            _PGR1_ = (.Item("PGR1").Total / _CDD_) * 30.4166
                        Else
                            _PGR1_ = 0
                        End If
                    Else
                        _PGR1_ = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                        If (_CDD_ + _DPS_) <> 0 Then
                            _PGR1_ = _PGR1_ / (_CDD_ + _DPS_)
                            _PGR1_ = _PGR1_ * 30.4166
                        Else
                            _PGR1_ = 0
                        End If
                    End If

                    ' A captured PGR1 replaces the income total and recomputes the monthly
                    ' equivalent over current days only, even outside the first period.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        _PGR1_ = (.Item("PGR1").Total / _CDD_) * 30.4166
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        _PGR1_ = (.Item("PGR1").Total / _CDD_) * 30.4166
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        _PGR1_ = (.Item("PGR1").Total / _CDD_) * 30.4166
                    End If

                    Dim tabla As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(_PGR1_)
                    Dim tablaSub_Em As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(_PGR1_)
                    Dim tablaSubs_Tr As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(_PGR1_)

                    Dim _Limite_Inferior_ As Double = tabla.LimiteInferior
                    Dim _CuotaFija_ As Double = tabla.CuotaFija
                    ' Excedente is a percentage, turned into a fraction. Tax is (income − lower
                    ' limit) × rate + fixed fee. For example, 10138.87 with a limit of 10000, 20%
                    ' and a fee of 1000 gives 1027.77.
                    Dim _Excedente_ As Double = tabla.Excedente / 100
                    'calcular el impuesto del periodo
                    Dim _ISPT_ = ((_PGR1_ - _Limite_Inferior_) * _Excedente_) + _CuotaFija_


                    ' The monthly tax is prorated to days. Later periods subtract the month's
                    ' accumulated IMP1 so only the difference is charged, for example
                    ' 1027.77/30.4166×30 ≈ 1013.70 minus 500 gives 513.70.
                    If mPERIODO.IsMesInicio Then
                        .Item("IMP1").Total = (_ISPT_ / 30.4166) * _CDD_
                    Else
                        .Item("IMP1").Total = (_ISPT_ / 30.4166) * (_CDD_ + _DPS_) - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    ' IMP1 is overridden only when captured, while CRED and 51A below are
                    ' overridden by any nonzero capture regardless of the flag.
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    'Calculo del Subsidio
                    ' SE ESTABLECEN SUBS Y SUBN en CERO
                    .Item("SUBS").Total = 0
                    ' SUBS and SUBN are reset on every run, so values left from a prior
                    ' calculation do not carry over.
                    .Item("SUBN").Total = 0

                    'calculo del credito al salario
                    Dim _SUBSIDIO_ As Double = tablaSubs_Tr.CuotaFija
                    ' The subsidy is the fixed fee of table 115, prorated and reduced by the
                    ' month's accumulation in the same way as the tax.
                    If mPERIODO.IsMesInicio Then
                        .Item("CRED").Total = (_SUBSIDIO_ / 30.4166) * _CDD_
                    Else
                        .Item("CRED").Total = (_SUBSIDIO_ / 30.4166) * (_CDD_ + _DPS_) - mANUALES.Item("CRED").AcumuladoMensual
                    End If

                    If .Item("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' The net tax decides the output. For example, IMP1 300 and CRED 400 give 51 =
                    ' 0 and 51A = −100, so 51A holds a negative amount.
                    Dim _ISPT_DEL_PERIODO_ As Double = .Item("IMP1").Total - .Item("CRED").Total

                    If _ISPT_DEL_PERIODO_ > 0 Then
                        .Item("51").Total = _ISPT_DEL_PERIODO_
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = _ISPT_DEL_PERIODO_
                    End If

                    ' A captured 51 replaces only its own total, and 51A is not reset here, so
                    ' both can end nonzero.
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the table named by the period directly on PGR1, with no conversion by days and no
    ''' monthly accumulation. Zero or negative income yields zero tax and subsidy.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim _PGR1_ As Double = .Item("PGR1").Total
                    Dim _IMP1_ As Double = 0
                    Dim _CRED_ As Double = 0

                    If _PGR1_ > 0 Then
                        _IMP1_ = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, _PGR1_)
                        _CRED_ = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, _PGR1_)
                    End If

                    .Item("IMP1").Total = _IMP1_
                    .Item("CRED").Total = _CRED_

                    ' When tax and subsidy are exactly equal, neither 51 nor 51A is assigned, so
                    ' both keep their earlier values.
                    Dim _ISPT_PERIODO_ As Double = .Item("IMP1").Total - .Item("CRED").Total

                    If _ISPT_PERIODO_ > 0 Then
                        .Item("51").Total = _ISPT_PERIODO_
                        .Item("51A").Total = 0
                    ElseIf _ISPT_PERIODO_ < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = _ISPT_PERIODO_
                    End If
                    ' A captured 51 clears 51A, and a captured 51A then clears 51. If both are
                    ' captured, 51A wins because it runs last.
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like d_51x_REGLAMENTO_86_PTU_ but with a fixed 30 days for both the base and the
    ''' spread, using concept 30 instead of 31. It also adds a second marginal tax for concept 21
    ''' when that concept carries rule 86.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mImpuestos_base As New CLS_IMPUESTOS
        Dim mImpuestos_Reglamento As New CLS_IMPUESTOS
        Dim mImpuestos_Reglamento_21 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim mDiasPeriodo As Integer = 30

                '' Calculo base ISR
                Dim mPGR1_BASE As Double = mTRABAJADOR.SueldoDiario * mDiasPeriodo
                mImpuestos_base.CalculoReglamento113SinSubsEmp_(mPGR1_BASE)

                Dim mPGR30_SDA As Double
                Dim mPGR30_SDE As Double
                Dim mPGR30_ISR As Double
                Dim _ISR_PTU_ As Double
                Dim _ISR_PTU_2 As Double
                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B takes Cap1 as the concept-30 part directly, with no rate
                    ' computation.
                    If .Item("51B").Capturado Then
                        _ISR_PTU_ = .Item("51B").Cap1
                    Else
                        'SDIA+AUSPSPDO
                        mPGR30_SDA = (.Item("30").Total - .Item("EX30").Total)
                        ' Spreads the taxable part over 365 days times 30. For example, 36500
                        ' gives 3000 added to the base.
                        mPGR30_SDE = ((mPGR30_SDA / 365) * mDiasPeriodo)

                        Dim mPGR1_Reglamento_30 As Double = (mPGR1_BASE + mPGR30_SDE)

                        mImpuestos_Reglamento.CalculoReglamento113SinSubsEmp_(mPGR1_Reglamento_30)

                        mPGR30_ISR = (mImpuestos_Reglamento.ISPT - mImpuestos_base.ISPT)

                        If mPGR30_SDE <> 0 Then
                            Dim mTasa_Reglamento = mPGR30_ISR / mPGR30_SDE
                            _ISR_PTU_ = mPGR30_SDA * mTasa_Reglamento
                        Else
                            _ISR_PTU_ = 0
                        End If
                        ' SE AGREGO PARA CUANDO LLEGUE AUSPSPDO A CERO Y HAYA 890Z o 590Z
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            ' The captured flags and the nonzero Cap1 values are tested across
                            ' 890Z and 590Z independently, so either flag together with either
                            ' nonzero Cap1 zeroes the concept-30 part.
                            _ISR_PTU_ = 0
                        End If

                    End If
                Else
                    _ISR_PTU_ = 0
                End If

                '--- PARA EL COMPOSITE DE TIPO2 REGLAMENTO 86 para el reparto de utilidades ---
                If .Item("21").Reglamento = 86 Then
                    ' Concept 21 uses its own tax object but shares the concept-30 base ISPT, and
                    ' its result is added rather than replacing the other.
                    Dim mPGR21_SDA As Double
                    Dim mPGR21_SDE As Double
                    Dim mPGR21_ISR As Double

                    mPGR21_SDA = (.Item("21").Total - .Item("EX21").Total)
                    mPGR21_SDE = ((mPGR21_SDA / 365) * mDiasPeriodo)

                    Dim mPGR1_Reglamento_31P_114 As Double = (mPGR1_BASE + mPGR21_SDE)

                    mImpuestos_Reglamento_21.CalculoReglamento113SinSubsEmp_(mPGR1_Reglamento_31P_114)

                    mPGR21_ISR = (mImpuestos_Reglamento_21.ISPT - mImpuestos_base.ISPT)

                    If mPGR21_SDE <> 0 Then
                        Dim mTasa_Reglamento = mPGR21_ISR / mPGR21_SDE
                        _ISR_PTU_2 = mPGR21_SDA * mTasa_Reglamento
                    Else
                        _ISR_PTU_2 = 0
                    End If
                Else
                    _ISR_PTU_2 = 0

                End If

                ' Writes the sum into 51B even when the concept-30 part came from a capture.
                .Item("51B").Total = _ISR_PTU_ + _ISR_PTU_2

                ' A period that is special but not second-special clears 51, 51A, IMP1 and CRED.
                ' This only takes effect if it runs after the methods that set them.
                If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then 'ESPECIAL 1 CALCULO SOLO FDO AHORRO
                    .Item("51A").Total = 0  '' PTU EN NEGATIVO
                    .Item("51").Total = 0 '' PTU
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ALDEVIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the effective rate of the base tax (ISPT/base), using the variant without the
    ''' SinSubsEmp suffix, and applies it to PGR3. For example, tax 900 on 9000 gives 10%, and 2000
    ''' gives 200. A base of zero or less leaves 51C untouched.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mImpuestos_IMSS_Base As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim mDiasPeriodo As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mPGR_1_Base As Double = mTRABAJADOR.SueldoDiario * mDiasPeriodo
                Dim mPorcentaje As Double = 0
                Dim mISPTProporcional As Double
                If mPGR_1_Base > 0 Then
                    mImpuestos_IMSS_Base.CalculoReglamento113_(mPGR_1_Base)
                    mPorcentaje = mImpuestos_IMSS_Base.ISPT / mPGR_1_Base
                    mISPTProporcional = .Item("PGR3").Total * mPorcentaje
                    .Item("51C").Total = mISPTProporcional
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("CLS_ALDEVIA.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits a captured annual adjustment by sign: a negative Cap1 becomes a positive 890Z total,
    ''' and a positive Cap1 becomes a 590Z total. Afterwards 51D is cleared and uncaptured, so a
    ''' second call does nothing.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    mCONCEPTOS.Item("51D").Cap1 = 0
                    mCONCEPTOS.Item("51D").Cap2 = 0
                    mCONCEPTOS.Item("51D").Cap3 = 0
                    mCONCEPTOS.Item("51D").Total = 0
                    mCONCEPTOS.Item("51D").Exento = 0
                    mCONCEPTOS.Item("51D").Capturado = False
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Any nonzero capture replaces 51B, whatever the Capturado flag says. With all captures at
    ''' zero, the value computed by the rule 86 methods stays, so this must run after them to
    ''' override them.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

End Class
