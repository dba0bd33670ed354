' Computes individual payroll concepts and income-tax withholding for one worker in one period,
' writing results into string-keyed concept collections. Each method reads captured values
' (Capturado with Cap1, Cap2, Cap3), balances or monthly accumulations in mANUALES, then sets
' Total, Exento and Gravado on its concept. Several methods also feed shared keys that later
' methods read: EX44, EX49 and PSGR from the benefit methods, PGR1 from p_50, and 51, 51A, IMP1,
' CRED and 890Z from the d_51 tax methods. Because these keys are accumulated with +=, or
' overwritten, the calling order decides the result. Every method catches its own exceptions and
' shows them in a message box instead of propagating them.
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_ROYAL : Implements I_FORMULARIO

    ''' <summary>
    ''' When 42A is captured, Cap1 becomes the Total; otherwise the Total already in the collection
    ''' is kept. The whole amount is treated as exempt and copied into EX42A for later readers. Only
    ''' mCONCEPTOS is used.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception, including a missing key, is shown in a message box and swallowed. Fields
        ' assigned before the failure keep their new values.
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    .Total = .Cap1
                End If
                .Exento = .Total
                .Gravado = 0.0
                mCONCEPTOS("EX42A").Total = .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 44 takes the first nonzero of Cap1, Cap2 and Cap3. For example, Cap1 0, Cap2 250
    ''' and Cap3 100 give 250, and all three zero give 0. An uncaptured 44 takes the Saldo of
    ''' balance 54 when the balances collection returns an item for it; otherwise the existing Total
    ''' stays.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then : .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then : .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then : .Total = .Cap3
                    Else : .Total = 0.0
                    End If
                ElseIf Not IsNothing(mSALDOS.Item("54")) Then
                    ' Leaving the Total untouched when no balance exists means a value set earlier
                    ' in the run survives.
                    .Total = mSALDOS.Item("54").Saldo
                End If
                .Exento = .Total
                ' Exento equals Total, so Gravado always ends at 0.
                .Gravado = .Total - .Exento
                ' EX44 is overwritten here but added to by p_44A. This method must therefore run
                ' first, or the 44A part is lost.
                mCONCEPTOS("EX44").Total = .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_44 for concept 44A and balance 54A. Its exempt amount is added onto EX44, so EX44
    ''' ends as the sum of both: 1000 plus 1000 gives 2000.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then : .Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then : .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then : .Total = .Cap3
                    Else : .Total = 0.0
                    End If
                ElseIf Not IsNothing(mSALDOS.Item("54A")) Then
                    .Total = mSALDOS.Item("54A").Saldo
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                mCONCEPTOS("EX44").Total += .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the value and exempt part of concept 45 and mirrors the exempt part into 49 and
    ''' EX49. The taxable remainder goes into PSGR, which d_51_ISPT_ reads as taxable income.
    ''' Nothing is written unless the computed value is positive.
    ''' </summary>
    Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Dim UMAPeriodo As Double, LimiteUMA As Double, LimiteUmaPeriodo As Double, _
        DiasMes As Double, Dias As Double
        Dim ValorBim As Double, ValorExento As Double
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mAnuales
                            ' The daily base and the exempt-limit base are each chosen by a flag
                            ' on concept 45: UMA_Diario when the flag holds, SalarioMinimoDf
                            ' otherwise.
                            UMAPeriodo = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            LimiteUMA = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            UMAPeriodo = UMAPeriodo * 30
                            UMAPeriodo = Redondea(UMAPeriodo)

                            ' Inside With mAnuales, .Item reads the annual collection, so the
                            ' monthly exempt cap is LimiteUMA×30 less the EX49 already accumulated
                            ' this month. It is then floored at zero and rounded. For example, a
                            ' base of 100 gives 3000, and 1200 accumulated leaves 1800. 3500
                            ' accumulated gives −500, which becomes 0.
                            LimiteUmaPeriodo = LimiteUMA * 30
                            LimiteUmaPeriodo -= .Item("EX49").AcumuladoMensual
                            LimiteUmaPeriodo = IIf(LimiteUmaPeriodo <= 0, 0, LimiteUmaPeriodo)
                            LimiteUmaPeriodo = Redondea(LimiteUmaPeriodo)
                        End With

                        ' After the inner With closes, .Item reads mCONCEPTOS again. A captured
                        ' Cap1 is rounded and taken as fully exempt, without checking it against
                        ' LimiteUmaPeriodo.
                        If .Item("45").Capturado Then
                            ValorBim = .Item("45").Cap1
                            ValorBim = Redondea(ValorBim)
                            ValorExento = ValorBim
                        ElseIf mPERIODO.IsMesFin Then
                            ' A hire or rehire (A or R) dated inside the period counts days from
                            ' that date to FechaFinal inclusive. A movement on the 10th with a
                            ' period ending on the 31st gives 21 + 1 = 22.
                            If ((mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                                Dias = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                            Else
                                ' Otherwise days are this period's DVIG, DVAC, DPEND and DPXP
                                ' totals, plus the month's accumulated DVIG and DVAC.
                                Dias = .Item("DVIG").Total + .Item("DVAC").Total + mAnuales.Item("DVIG").AcumuladoMensual + mAnuales.Item("DVAC").AcumuladoMensual + .Item("DPEND").Total + .Item("DPXP").Total
                            End If
                            ' Incapacity days, current plus accumulated, are subtracted only from
                            ' a positive count, and the result is clamped at zero. For example, 20
                            ' days less 25 gives −5, which becomes 0.
                            Dias -= IIf(Dias > 0, .Item("DINCAP").Total + mAnuales.Item("DINCAP").AcumuladoMensual, 0)
                            Dias = IIf(Dias < 0, 0, Dias)

                            ' The first letter of the trimmed TipoTrabajador selects the rule. Any
                            ' other letter leaves ValorBim at 0, so nothing is recorded.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                LimiteUMA = 500
                                ' ValesDespensaSc is prorated over the calendar days of
                                ' FechaInicial's month. For example, 600 / 30 × 22 = 440.
                                DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                ValorBim = (gPARAMS02.ValesDespensaSc / DiasMes) * Dias
                                ValorBim = Redondea(ValorBim)
                                ' Any amount above 500 becomes 501. An exempt part above the
                                ' remaining limit becomes that limit.
                                ValorBim = IIf(ValorBim > LimiteUMA _
                               , LimiteUMA + 1 _
                               , ValorBim)
                                ValorExento = IIf(ValorBim > LimiteUmaPeriodo _
                                          , LimiteUmaPeriodo _
                                          , ValorBim)
                            ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                                ' For type C the cap is 751 and the amount scales with
                                ' SueldoDiario, the day count and ValesDespensaCp, plus 1.
                                LimiteUMA = 751
                                DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                If mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R" Then
                                    ValorBim = mTRABAJADOR.SueldoDiario * Dias * gPARAMS02.ValesDespensaCp + 1
                                Else
                                    ValorBim = mTRABAJADOR.SueldoDiario * Dias * gPARAMS02.ValesDespensaCp + 1
                                End If

                                ' For example, 200 × 22 × 0.1 + 1 = 441, which is under 751. The
                                ' exempt part is then limited to the remaining monthly cap.
                                ValorBim = Redondea(ValorBim)
                                ValorBim = IIf(ValorBim > LimiteUMA, LimiteUMA, ValorBim)
                                ValorExento = IIf(ValorBim > LimiteUmaPeriodo _
                                          , LimiteUmaPeriodo _
                                          , ValorBim)
                            End If
                        End If

                        ' With ValorBim 501 and an exempt part of 300, 45 records 501 and 300, and
                        ' 49 and EX49 get 300. PSGR grows by 201.
                        If ValorBim > 0 Then
                            mCONCEPTOS.Item("45").Total = ValorBim
                            mCONCEPTOS.Item("45").Exento = ValorExento
                            mCONCEPTOS.Item("49").Total = ValorExento
                            mCONCEPTOS.Item("49").Exento = ValorExento
                            mCONCEPTOS("EX49").Total = ValorExento
                            .Item("PSGR").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The worker's Clave is included so the failing record can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing while Subsidio_Incap is 0, and ignores the Capturado flag. The first nonzero
    ''' Cap wins. Cap1 multiplies 40% of SueldoDiario, so 300 × 0.4 × 3 = 360. Cap2 multiplies the
    ''' full SueldoDiario, and Cap3 is taken as the amount.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If .Item("46").Cap1 <> 0.0 Then : .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0.0 Then : .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0.0 Then : .Item("46").Total = .Item("46").Cap3
                        End If
                        ' Mode 1 makes everything taxable and mode 2 everything exempt. Any other
                        ' nonzero mode sets Total but leaves Exento and Gravado as they were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            .Item("46").Exento = 0.0
                            .Item("46").Gravado = .Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0.0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    Public Function p_48_VIATICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The concept written is 48Z, from Cap1, and only when captured.
                If .Item("48Z").Capturado Then .Item("48Z").Total = .Item("48Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_48Z_VIATICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero Cap becomes the Total regardless of Capturado; with all zero, the existing
    ''' Total stays. The Total is added to PGR1, so this must run before the d_51 methods read PGR1.
    ''' Exento is 0, so the whole amount is taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0.0 Then : .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0.0 Then : .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0.0 Then : .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0.0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' 890Z is also assigned by d_51_ISPT_. Whichever method runs later decides its
                ' Total.
                If .Item("890Z").Capturado Then .Item("890Z").Total = .Item("890Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When 590Z is captured, Cap1 becomes its Total; otherwise the existing Total is
                ' left as it is.
                If .Item("590Z").Capturado Then .Item("590Z").Total = .Item("590Z").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds 51B from up to four concepts whose Reglamento is 86. Each eligible amount is spread
    ''' with /365×30.4 and added to a base. The tax increase it causes is turned into a rate, which
    ''' is then applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim IDProporcional As Double, IDSDO As Double
        Dim ValorAguinaldo As Double, VAProporcional As Double, VASDO As Double
        Dim ValorPTU As Double, ValorPTUProporcional As Double
        Dim ValorPrimaDom As Double, VPDProporcional As Double, VPDSDO As Double
        Dim Dias As Integer
        Dim DifISR As Double, DifSDOISR As Double, Porcentaje As Double
        Dim ISRActual As New CLS_IMPUESTOS, ISRPropuesto As New CLS_IMPUESTOS, MenorImpuesto As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                ' The base is SueldoDiario times the calendar days of FechaInicial's month. Its
                ' tax in ISRActual is the reference that each block subtracts.
                Dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                DifISR = mTRABAJADOR.SueldoDiario * Dias

                ISRActual.CalculoReglamento113SinSubsEmp_(DifISR)
                'INDEMNIZACION
                If .Item("31").Reglamento = 86 Then
                    ' For 31 only the taxable part (31 less EX31) is used. For example, 3650 / 365
                    ' × 30.4 = 304.
                    IDProporcional = .Item("31").Total - .Item("EX31").Total
                    IDSDO = IDProporcional / 365 * 30.4

                    Dim gravadoPTU = (DifISR + IDSDO)

                    ISRPropuesto.CalculoReglamento113SinSubsEmp_(gravadoPTU)

                    ' If the tax grows by 60 when 304 is added, the rate is 60 / 304 ≈ 0.197, and
                    ' 3650 × 0.197 ≈ 720.
                    DifSDOISR = ISRPropuesto.ISPT - ISRActual.ISPT

                    ' The zero guard keeps the division from producing a non-finite rate when the
                    ' spread amount is zero.
                    If IDSDO <> 0 Then

                        Porcentaje = DifSDOISR / IDSDO
                        ValorPTU = IDProporcional * Porcentaje
                    Else
                        ValorPTU = 0.0

                    End If
                Else
                    ValorPTU = 0.0

                End If
                'AGUINALDO
                If .Item("31C").Reglamento = 86 Then

                    ' Unlike 31, concept 31C uses its whole Total, with no exempt part removed.
                    VAProporcional = .Item("31C").Total
                    VASDO = VAProporcional / 365 * 30.4

                    Dim gravadoAGUI = (DifISR + VASDO)

                    ' ISRPropuesto is reused across blocks. Each block reads ISPT right after its
                    ' own recalculation, so earlier results do not leak in.
                    ISRPropuesto.CalculoReglamento113SinSubsEmp_(gravadoAGUI)


                    DifSDOISR = ISRPropuesto.ISPT - ISRActual.ISPT

                    If VASDO <> 0 Then

                        Porcentaje = DifSDOISR / VASDO
                        ValorAguinaldo = VAProporcional * Porcentaje
                    Else
                        ValorAguinaldo = 0.0

                    End If
                Else
                    ValorAguinaldo = 0.0


                End If
                'PTU
                If .Item("04A").Reglamento = 86 Then
                    ' The 04A block stores its result in ValorPTUProporcional.
                    VPDProporcional = .Item("04A").Total
                    VPDSDO = VPDProporcional / 365 * 30.4

                    Dim gravadoPrimaDominical = (DifISR + VPDSDO)

                    ISRPropuesto.CalculoReglamento113SinSubsEmp_(gravadoPrimaDominical)

                    DifSDOISR = ISRPropuesto.ISPT - ISRActual.ISPT
                    If VPDSDO <> 0 Then


                        Porcentaje = DifSDOISR / VPDSDO
                        ValorPTUProporcional = VPDProporcional * Porcentaje
                    Else
                        ValorPTUProporcional = 0.0
                    End If
                Else
                    ValorPTUProporcional = 0.0

                End If
                ' The 28 block stores its result in VPDProporcional, after that variable's earlier
                ' use.
                If .Item("28").Reglamento = 86 Then
                    ValorPrimaDom = .Item("28").Total
                    VPDSDO = ValorPrimaDom / 365 * 30.4

                    Dim gravadoPrimaDominical = (DifISR + VPDSDO)

                    ISRPropuesto.CalculoReglamento113SinSubsEmp_(gravadoPrimaDominical)

                    DifSDOISR = ISRPropuesto.ISPT - ISRActual.ISPT
                    If VPDSDO <> 0 Then

                        Porcentaje = DifSDOISR / VPDSDO
                        VPDProporcional = ValorPrimaDom * Porcentaje
                    Else
                        VPDProporcional = 0.0

                    End If
                Else
                    VPDProporcional = 0.0

                End If
                ' A concept whose Reglamento is not 86 contributes 0, so 51B is 0 when none
                ' qualify.
                .Item("51B").Total = ValorPTU + ValorPTUProporcional + ValorAguinaldo + VPDProporcional

            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All work is done by CalculaISRNominaSegunTabla on the same three objects; only its
            ' exceptions are handled here.
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes monthly tax and credit from table lookups and splits their difference into 51
    ''' (positive) or 51A (negative). A month-end branch instead fills 890Z.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim PTU As Double, Aguinaldo As Double, Limite As Double, _
        Cuota As Double, Excedente As Double, Impuesto As Double, Subsidio As Double

        Dim TotalGrav As Double, DasLab As Double
        Dim Credito As Double, DifImp As Double, DifISR As Double


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' DasLab is the current period's worked days: DVIG, DVAC, DPEND and DPXP.
                    DasLab = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total
                    PTU = mANUALES.Item("DVIG").AcumuladoMensual
                    Aguinaldo = mANUALES.Item("DPEND").AcumuladoMensual
                    PTU = mANUALES.Item("DVAC").AcumuladoMensual
                    Aguinaldo = mANUALES.Item("DPXP").AcumuladoMensual

                    ' At month start, taxable income is scaled from DasLab to 30.4166. For
                    ' example, 6000 over 15 days gives 400 × 30.4166 ≈ 12166.64. Later periods add
                    ' this period's PGR1 and PSGR to their monthly accumulations.
                    If mPERIODO.IsMesInicio Then
                        If DasLab > 0 Then
                            TotalGrav = (.Item("PGR1").Total + .Item("PSGR").Total) / DasLab * 30.4166
                        Else
                            TotalGrav = 0.0
                        End If
                    Else
                        TotalGrav = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + .Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual
                    End If

                    ' A nonzero PGR1 Cap replaces PGR1's Total and rescales TotalGrav from it
                    ' alone, dropping PSGR, in any period. With zero days, TotalGrav is 0.
                    If .Item("PGR1").Cap1 <> 0.0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        TotalGrav = IIf(DasLab > 0, .Item("PGR1").Total / DasLab * 30.4166, 0.0)
                    ElseIf .Item("PGR1").Cap2 <> 0.0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        TotalGrav = IIf(DasLab > 0, .Item("PGR1").Total / DasLab * 30.4166, 0.0)
                    ElseIf .Item("PGR1").Cap3 <> 0.0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        TotalGrav = IIf(DasLab > 0, .Item("PGR1").Total / DasLab * 30.4166, 0.0)
                    End If
                    Dim TablaISRQuincenal As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalGrav)
                    Dim TablaSubsQuincenal As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalGrav)
                    Dim TablaCreditoQuincenal As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalGrav)

                    Limite = TablaISRQuincenal.LimiteInferior
                    Cuota = TablaISRQuincenal.CuotaFija
                    Excedente = TablaISRQuincenal.Excedente / 100
                    ' Tax is (TotalGrav − LimiteInferior) × Excedente% + CuotaFija. For example,
                    ' with a limit of 10000, 20% and a cuota of 1000, 12166.64 gives 1433.33.
                    Impuesto = ((TotalGrav - Limite) * Excedente) + Cuota

                    DifImp = Impuesto

                    ' At month start the tax is scaled back to DasLab: 1433.33 / 30.4166 × 15 ≈
                    ' 706.8. Later periods charge the monthly tax less the IMP1 already
                    ' accumulated.
                    If mPERIODO.IsMesInicio Then
                        .Item("IMP1").Total = Impuesto / 30.4166 * DasLab

                    Else
                        .Item("IMP1").Total = Impuesto - mANUALES.Item("IMP1").AcumuladoMensual

                    End If

                    ' The credit is table 115's CuotaFija, prorated or net of accumulation like
                    ' IMP1. A nonzero CRED Cap then overrides it.
                    Credito = TablaCreditoQuincenal.CuotaFija
                    DifISR = Credito

                    If mPERIODO.IsMesInicio Then
                        .Item("CRED").Total = Credito / 30.4166 * DasLab
                    Else
                        .Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual
                    End If
                    If .Item("CRED").Cap1 <> 0.0 Then : .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf .Item("CRED").Cap2 <> 0.0 Then : .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf .Item("CRED").Cap3 <> 0.0 Then : .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' A positive difference becomes 51, and a negative one is kept as a negative
                    ' 51A.
                    Subsidio = .Item("IMP1").Total - .Item("CRED").Total

                    Dim DifISR_ As Double = 0.0

                    ' At month end, with 51 already withheld and a negative difference, 51 and 51A
                    ' are left untouched and only 890Z is set. If tax 900 exceeds credit 400, the
                    ' 500 less accumulated 700 gives −200, so 890Z is 200. Without the excess,
                    ' 890Z is the whole accumulated 51. Both become 0 unless Aplica_Dev_ISR.
                    If mPERIODO.IsMesFin And mANUALES.Item("51").AcumuladoMensual > 0 And Subsidio < 0 Then

                        DifISR_ = DifImp - DifISR

                        If DifISR_ > 0 Then

                            DifISR_ -= mANUALES.Item("51").AcumuladoMensual
                            .Item("890Z").Total = IIf(DifISR_ < 0, DifISR_ * -1, DifISR_)
                            .Item("890Z").Total = IIf(mTRABAJADOR.Aplica_Dev_ISR, .Item("890Z").Total, 0)
                        Else
                            .Item("890Z").Total = IIf(mTRABAJADOR.Aplica_Dev_ISR, mANUALES.Item("51").AcumuladoMensual, 0)
                        End If

                    ElseIf Subsidio > 0 Then
                        .Item("51").Total = Subsidio
                        .Item("51A").Total = 0.0
                    Else
                        .Item("51").Total = 0.0
                        .Item("51A").Total = Subsidio
                    End If

                    ' A captured 51 takes the first nonzero Cap; with all three zero it falls to
                    ' Cap1, giving 0. The same applies to 51A.
                    If .Item("51").Capturado Then

                        If .Item("51").Cap1 <> 0.0 Then : .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0.0 Then : .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0.0 Then : .Item("51").Total = .Item("51").Cap3
                        ElseIf .Item("51").Cap1 = 0.0 Then : .Item("51").Total = .Item("51").Cap1
                        End If

                    End If
                    If .Item("51A").Capturado Then

                        If .Item("51A").Cap1 <> 0.0 Then : .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0.0 Then : .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0.0 Then : .Item("51A").Total = .Item("51A").Cap3
                        ElseIf .Item("51A").Cap1 = 0.0 Then : .Item("51A").Total = .Item("51A").Cap1
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the taxable income for the rest of the month, takes tax and credit on that
    ''' projection less what is already accumulated, and spreads both evenly over the remaining
    ''' periods.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Limite As Double, _
        Cuota As Double, Excedente As Double, Impuesto As Double, Subsidio As Double
        Dim TotalGrav As Double
        Dim Credito As Double
        Dim nCuantosFaltan As Integer

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' The remaining periods include the current one: 4 per month at sequence 3
                    ' gives 2. The count is floored at 1, so the later division never uses zero.
                    nCuantosFaltan = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If nCuantosFaltan <= 0 Then
                        nCuantosFaltan = 1
                    End If

                    ' A captured Cap1 is taken as the full TotalGrav, without projection or
                    ' accumulation. Otherwise, for example, 5000 × 2 + 10000 accumulated = 20000.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        TotalGrav = .Item("PGR1").Total

                    Else
                        TotalGrav = .Item("PGR1").Total * nCuantosFaltan + mANUALES.Item("PGR1").AcumuladoMensual
                    End If
                    ' With no positive PGR1 Total, IMP1, CRED and SUBS are zeroed and the tables
                    ' are not read.
                    If .Item("PGR1").Total > 0 Then
                        Dim TablaISRQuincenal As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalGrav)
                        Dim TablaSubsQuincenal As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalGrav)
                        Dim TablaCreditoQuincenal As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalGrav)

                        ' A captured IMP1 Cap1 is used as is; otherwise the monthly tax less
                        ' accumulated IMP1 is used.
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            Limite = TablaISRQuincenal.LimiteInferior
                            Cuota = TablaISRQuincenal.CuotaFija
                            Excedente = TablaISRQuincenal.Excedente / 100
                            Impuesto = ((TotalGrav - Limite) * Excedente) + Cuota


                            .Item("IMP1").Total = Impuesto - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1

                        Else


                            Credito = TablaCreditoQuincenal.CuotaFija
                            .Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual

                        End If

                        ' Captured values are divided too, so a 3000 IMP1 over 2 remaining periods
                        ' becomes 1500.
                        .Item("IMP1").Total = .Item("IMP1").Total / nCuantosFaltan
                        .Item("CRED").Total = .Item("CRED").Total / nCuantosFaltan

                    Else
                        .Item("IMP1").Total = 0.0
                        .Item("CRED").Total = 0.0
                        .Item("SUBS").Total = 0.0
                    End If
                    ' A difference of exactly 0 leaves 51 and 51A with their prior Totals.
                    Subsidio = .Item("IMP1").Total - .Item("CRED").Total

                    If Subsidio > 0 Then
                        .Item("51").Total = Subsidio
                        .Item("51A").Total = 0.0
                    ElseIf Subsidio < 0 Then
                        .Item("51").Total = 0.0
                        .Item("51A").Total = Subsidio
                    End If
                    ' A captured 51 forces 51A to 0. Because 51A is checked last, if both are
                    ' captured 51A keeps Cap1 and 51 becomes 0.
                    If .Item("51").Capturado Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0.0
                    End If
                    If .Item("51A").Capturado Then
                        .Item("51A").Total = .Item("51A").Cap1
                        .Item("51").Total = 0.0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            ' Only the exceptions of CalculaISRNominaIncisoCMixto are handled here. Operacion is
            ' passed through unchanged.
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes concept 48's Total directly with table 113, with no proration, accumulation or credit.
    ''' For example, 5000 with limit 4000, 10% and cuota 200 gives 51 = 300 and 51A = 0.
    ''' </summary>
    Overridable Function d_51_ISPTSINSUBS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Limite As Double, _
        Cuota As Double, Excedente As Double, Impuesto As Double
        Dim TotalGrav As Double
        Dim ISRQuin As Double


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    TotalGrav = .Item("48").Total

                    ' IMP1 and CRED are cleared first, so CRED stays 0 and IMP1 holds only this
                    ' result.
                    .Item("IMP1").Total = 0.0
                    .Item("CRED").Total = 0.0
                    Dim TablaISRQuincenal As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalGrav)
                    Limite = TablaISRQuincenal.LimiteInferior
                    Cuota = TablaISRQuincenal.CuotaFija
                    Excedente = TablaISRQuincenal.Excedente / 100
                    Impuesto = ((TotalGrav - Limite) * Excedente) + Cuota
                    .Item("IMP1").Total = Impuesto
                    ISRQuin = .Item("IMP1").Total
                    .Item("51").Total = ISRQuin
                    .Item("51A").Total = 0.0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPTSINSUBS_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
