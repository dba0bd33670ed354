' Computes a group of payroll concepts, keyed 32B through 46, for one worker and period by reading
' and writing CLS_CONCEPTO entries in the shared concept collection by string key. Most methods
' follow one pattern. A captured concept takes its amount from the first nonzero of Cap1, Cap2 and
' Cap3; an uncaptured one is built from day counters such as DVIG, DVAC or DPEND and from
' gPARAMS02 rates, and then Exento and Gravado are split. Several methods add into running totals
' (PGR1, PGR2, PSGR) with +=, so each must run once per calculation and after the concepts it
' reads. No method returns a value: results stay on the concept objects, and an exception is shown
' in a message box and swallowed, leaving the concepts partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MINETRA.CLASES.NEGOCIOS
Imports LORVAVEX.ZALBENO.MINETRA.CLASES.NEGOCIOS.FORMULARIO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Concept 32B: a captured amount comes from Cap1, else Cap2, else zero, and an uncaptured
    ''' concept keeps whatever Total it already had. The whole Total is then added into PGR2 and
    ''' treated as fully taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                ' Adds with +=, so calling this twice in one calculation counts 32B twice in PGR2.
                .Item("PGR2").Total += .Item("32B").Total


                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 40: the counted days are multiplied by the worker's daily salary and by a rate, and
    ''' any day recorded in DIASF or DIASS cancels the amount.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim xMontoUma As Double = CDbl(IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            With mCONCEPTOS("40")
                Dim xPrimaPuntualidad As Double
                Dim xDiasComputables, xDiasPP As Double
                Dim xDiasTotales As Double = mPERIODO.Dias
                Dim xDiasPeriodo As Double
                Dim xDiasTot_ As Integer
                Dim xAsistencias, xAusentismos As Integer
                ' In a period whose Categoria starts with Q and that closes the month, the day
                ' count is extended with the month's accumulated days from mANUALES (DVIG + DVAC +
                ' DPEND − DINCAP), less the month's DAUS. And evaluates both sides, so IsMesFin is
                ' read even when the first test fails.
                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin Then
                    xPrimaPuntualidad = 0
                    xDiasTot_ = 0
                    xAsistencias = 0
                    xAusentismos = 0

                    xDiasTot_ = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                    xDiasTot_ = xDiasTot_ - mANUALES("DINCAP").AcumuladoMensual
                    xAusentismos = mANUALES("DAUS").AcumuladoMensual
                Else
                    xDiasTot_ = 0
                    xAsistencias = 0
                    xAusentismos = 0
                    ' A CategoriaFactor of C takes PremioPuntualidadCp; every other value,
                    ' including blank, takes PremioPuntualidadSp.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        xPrimaPuntualidad = gPARAMS02.PremioPuntualidadCp
                    Else
                        xPrimaPuntualidad = gPARAMS02.PremioPuntualidadSp
                    End If
                End If

                ' A captured concept takes its amount from the first nonzero of Cap1, Cap2 and
                ' Cap3, and is zero when all three are zero.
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

                    xDiasComputables = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total

                    ' Days are capped at the period length before DPEND is added, so pending days
                    ' can lift the count above mPERIODO.Dias: 16 counted days in a 15-day period
                    ' with 1 pending day gives 15 + 1 = 16.
                    xDiasComputables = IIf(xDiasComputables > xDiasTotales, xDiasTotales, xDiasComputables)
                    xDiasComputables += mCONCEPTOS("DPEND").Total
                    ' The floor at zero applies before the month-end adjustment on the next line,
                    ' so that added difference is not floored.
                    xDiasPP = IIf(xDiasComputables < 0, 0, xDiasComputables)

                    xDiasPP += (xDiasTot_ - xAusentismos)

                    ' Cap3 keeps the computed day count next to the amount.
                    .Cap3 = xDiasPP
                    xDiasPeriodo = mTRABAJADOR.SueldoDiario * xDiasPP
                    ' Example: a daily salary of 500, 15 days and a rate of 0.1 give 500 × 15 ×
                    ' 0.1 = 750.
                    .Total = xDiasPeriodo * xPrimaPuntualidad
                    ' Checked after the amount is computed, so Cap3 still holds the days even when
                    ' the Total is cancelled.
                    If (mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total) > 0 Then
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 40A: only Cap1 is used when captured. The Total, captured or not, is added into PGR1
    ''' and treated as fully taxable.
    ''' </summary>
    Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("40A").Capturado Then
                    .Item("40A").Total = .Item("40A").Cap1
                End If
                .Item("PGR1").Total += .Item("40A").Total

                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 41: counted days times the UMA or minimum-wage base, times a rate chosen by
    ''' CategoriaFactor; a captured value takes the first nonzero Cap field.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCpto As CLS_CONCEPTO
            Dim xPrimaAsistencia As Double

            Dim xDiasPeriodo, xBasePrimaAsist As Double


            ' AplicaUma must be exactly SI to use UMA_Diario; any other text, including lower
            ' case, falls back to SalarioMinimoDf.
            Dim xMontoUma As Double = CDbl(IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            Dim xDiasComputables As Double = 0
            Dim xDiasTotales As Double = mPERIODO.Dias


            oCpto = mCONCEPTOS("41")
            If oCpto.Capturado Then
                If oCpto.Cap1 <> 0 Then
                    oCpto.Total = oCpto.Cap1
                ElseIf oCpto.Cap2 <> 0 Then
                    oCpto.Total = oCpto.Cap2
                ElseIf oCpto.Cap3 <> 0 Then
                    oCpto.Total = oCpto.Cap3
                Else
                    oCpto.Total = 0
                End If
            Else

                ' Same day count as concept 40: DVIG, DVAC, DIASC, DIASZ and SEPD capped at the
                ' period length, plus DPEND, then floored at zero.
                xDiasComputables = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total
                xDiasComputables = IIf(xDiasComputables > xDiasTotales, xDiasTotales, xDiasComputables)
                xDiasComputables += mCONCEPTOS("DPEND").Total
                xDiasComputables = IIf(xDiasComputables < 0, 0, xDiasComputables)

                ' Example: a base value of 100 and 15 days give 1,500, which at a rate of 0.1
                ' yields a Total of 150.
                xBasePrimaAsist = xMontoUma * xDiasComputables
                oCpto.Cap3 = xDiasComputables
                ' A CategoriaFactor of C selects PremioAsistenciaCp; anything else selects
                ' PremioAsistenciaSp.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    oCpto.Total = xBasePrimaAsist * gPARAMS02.PremioAsistenciaCp
                Else
                    oCpto.Total = xBasePrimaAsist * gPARAMS02.PremioAsistenciaSp
                End If
            End If
            oCpto.Exento = 0
            oCpto.Gravado = oCpto.Total - oCpto.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 42: an amount from counted days and daily salary, capped by a per-payment ceiling.
    ''' Its exempt part is limited by what is left of a monthly exempt ceiling after the EX42 amount
    ''' already accumulated.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            With mPERIODO
                Dim xSueldoDiario As CLS_TRABAJADORc
                Dim xFondoAhorro As Double
                Dim pCapacitacion, pFondoAhorro, pValesDefault As Double
                Dim pMonto As Double
                Dim xTopeFondoAhorro, xTopeExentoFA, xTopeAnual As Double


                Dim xDiasPeriodo, xDiasTopeAnual As Double
                Dim xDiasCapturadosFA, xDiasCapturadosVD As Double


                ' xSueldoDiario is the worker object itself and is read only for SueldoDiario.
                xSueldoDiario = mTRABAJADOR


                Dim NVs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim NVaj As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim xMontoUma As Double = CDbl(IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Exento_UMA is tested as a Boolean, unlike AplicaUma, which is compared with the
                ' text SI.
                Dim xMontoExento As Double = CDbl(IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                ' Example with a base of 100: 100 × 30.4166 × 10 × 0.13 = 3,954.158, halved to
                ' 1,977.079. This caps a computed amount but not a captured one.
                xDiasTopeAnual = xMontoUma * 30.4166 * 10 * 0.13
                xDiasTopeAnual = xDiasTopeAnual / 2 'Para calcular el tope del fondo de ahorro mensualmente

                ' Example with an exempt base of 100: 100 × 30 × 10 × 0.13 = 3,900. Less the EX42
                ' accumulated this month and floored at zero, this is the exempt room left; after
                ' 3,000 accumulated only 900 remains.
                xDiasPeriodo = xMontoExento * 30 * 10 * 0.13
                xTopeExentoFA = xDiasPeriodo - NVaj("EX42").AcumuladoMensual
                xTopeExentoFA = IIf(xTopeExentoFA <= 0, 0, xTopeExentoFA)
                Dim xDiaspe As Double = .Dias
                Dim xSueldoDiarioIntegrado As Double
                Dim xDiasDevengados_Vacaciones As Double
                Dim xDiasCapturadosXFaltas_DSC As Double
                Dim xDiasCapturadosXAusentismos As Double


                ' A captured amount uses Cap1, or zero when Cap1 is zero, and is not limited by
                ' the per-payment ceiling; only its exempt part is capped.
                If mCONCEPTOS("42").Capturado Then

                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        pFondoAhorro = mCONCEPTOS("42").Cap1
                        mCONCEPTOS("42").Total = pFondoAhorro
                    Else
                        pFondoAhorro = 0
                        mCONCEPTOS("42").Total = pFondoAhorro
                    End If
                    ' In a MOD_CALCULO F run, a concept whose IsFiniquito is 0 is cleared and
                    ' uncaptured, so it contributes nothing to the exempt or taxable totals.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                        pFondoAhorro = 0
                        mCONCEPTOS("42").Cap1 = pFondoAhorro
                        mCONCEPTOS("42").Cap2 = pFondoAhorro
                        mCONCEPTOS("42").Cap3 = pFondoAhorro
                        mCONCEPTOS("42").Total = pFondoAhorro
                        mCONCEPTOS("42").Capturado = False
                    End If
                    If pFondoAhorro > xTopeExentoFA Then
                        NVs("42").Exento = xTopeExentoFA
                    Else
                        NVs("42").Exento = pFondoAhorro
                    End If
                Else
                    xDiasDevengados_Vacaciones = (NVs("DVIG").Total + NVs("DVAC").Total + NVs("SEPD").Total + NVs("DFXV").Total)
                    xDiasCapturadosXFaltas_DSC = (NVs("DVAC").Total + NVs("DIASC").Total + NVs("DPEND").Total + NVs("DDESC").Total + NVs("SEPD").Total)
                    xDiasCapturadosXAusentismos = NVs("DAUS").Total


                    ' Days = DNOM + DVAC + DIASC + DPEND + DDESC + SEPD − DAUS, floored at zero.
                    ' Example: 15 + 1 pending − 2 absent = 14.
                    xDiasDevengados_Vacaciones = (NVs("DNOM").Total + xDiasCapturadosXFaltas_DSC) - xDiasCapturadosXAusentismos

                    xDiasDevengados_Vacaciones = IIf(xDiasDevengados_Vacaciones <= 0, 0, xDiasDevengados_Vacaciones)
                    Dim pFondoAhorrosuperior As Double
                    ' A TipoTrabajador starting with S selects FondoAhorroSp; any other start,
                    ' including blank, selects FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        pFondoAhorrosuperior = gPARAMS02.FondoAhorroSp
                    Else
                        pFondoAhorrosuperior = gPARAMS02.FondoAhorroCp
                    End If


                    ' Concept 14's Total joins the salary base, so concept 14 must be computed
                    ' before this one. Example: 500 × 14 days = 7,000, plus 0 from concept 14, at
                    ' a rate of 0.1 gives 700.
                    pFondoAhorro = (xSueldoDiario.SueldoDiario * xDiasDevengados_Vacaciones + NVs("14").Total) * pFondoAhorrosuperior
                    NVs("42").Cap1 = xDiasDevengados_Vacaciones
                    ' This uncapped Total is overwritten at the end of the method, after the
                    ' ceiling is applied.
                    NVs("42").Total = pFondoAhorro
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                        pFondoAhorro = 0
                        mCONCEPTOS("42").Cap1 = pFondoAhorro
                        mCONCEPTOS("42").Cap2 = pFondoAhorro
                        mCONCEPTOS("42").Cap3 = pFondoAhorro
                        mCONCEPTOS("42").Total = pFondoAhorro
                        mCONCEPTOS("42").Capturado = False
                    End If

                    ' The ceiling comes after the F-mode reset, so a cleared amount stays zero.
                    If pFondoAhorro > xDiasTopeAnual Then
                        pFondoAhorro = xDiasTopeAnual
                    End If
                    ' Exento is the smaller of the amount and the remaining exempt room: 700
                    ' against 900 of room exempts 700, and against 500 of room exempts 500.
                    If pFondoAhorro > xTopeExentoFA Then
                        NVs("42").Exento = xTopeExentoFA
                    Else
                        NVs("42").Exento = pFondoAhorro
                    End If
                End If

                ' Both branches end here. Total takes the possibly capped amount, EX42 receives
                ' the exempt part (the same concept whose monthly accumulation limits the room
                ' above), and the taxable remainder is added to PSGR.
                NVs("42").Total = pFondoAhorro
                NVs("EX42").Total = NVs("42").Exento
                NVs("PSGR").Total += (NVs("42").Total - NVs("EX42").Total)
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept 42A: only a captured amount is set. Exento and Gravado are both zero, so the amount
    ''' enters neither side of the split.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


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
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 43: Capturado is not checked, so any nonzero Cap1, Cap2 or Cap3 sets the Total, and
    ''' with all three zero the previous Total stays. The Total is then added to PGR1 and treated as
    ''' fully taxable.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                .Item("PGR1").Total += .Item("43").Total


                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 44: a captured amount wins. Otherwise the Total is the Saldo of balance 54 when
    ''' mSALDOS returns an entry for it, and stays unchanged when it returns Nothing.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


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
                ElseIf Not mSALDOS("54") Is Nothing Then
                    .Total = mSALDOS("54").Saldo

                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same logic as concept 44, applied to 44A with balance 54A.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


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
                ElseIf Not mSALDOS("54A") Is Nothing Then
                    .Total = mSALDOS("54A").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Writes concept 43, the same entry that p_43_ValesGasolina_ sets, so whichever runs last
    ''' decides its Total. Uncaptured, the Total is concept 54's annual accumulation less half of
    ''' concept 71's Total: 10,000 − 2,000 / 2 = 9,000. Exento and Gravado are left as they were.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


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
    ''' Same as the method above for 43A, using concept 54A's annual accumulation and the same half
    ''' of concept 71.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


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
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 44Z: uncaptured, it sums the Totals of 44, 44A and 28, so it must run after those
    ''' are computed: 3,000 + 3,000 + 500 = 6,500. A captured 44Z with all Cap fields zero keeps its
    ''' previous Total.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The three source concepts are zeroed in both branches, so their amounts appear
                ' only once, inside 44Z.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 45: an amount from paid days, capped by a monthly ceiling prorated to those days,
    ''' with the exempt part limited by the monthly room left after EX49's accumulation.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mPERIODO
                ' Month length comes from FechaInicial's month, so a period that crosses months
                ' uses the first month's day count.
                Dim xDiasDelMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim xSbcBase, xFactor, pValesDespensa, xValesDespensa As Double
                Dim xTopeValeDespensa, xTotalDiasPagados, xTopeExenro45, xTopeAnual As Double
                Dim xDiasTotales, xDiasPeriodo As Double
                Dim xDiasCapturados, xDiasTopeAnual As Double
                Dim xTipoTrabajador As String
                Dim xImportethecard As Double
                With mTRABAJADOR
                    Dim NVs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim NVaj As CLS_COLLECTION_CONCEPTOS = mANUALES

                    ' Paid days are DNOM, DVAC, DFXV, DPEND, DIASC, DIASZ and SEPD, less the
                    ' counters subtracted below.
                    xTotalDiasPagados = NVs("DNOM").Total + NVs("DVAC").Total + NVs("DFXV").Total + NVs("DPEND").Total + NVs("DIASC").Total + NVs("DIASZ").Total + NVs("SEPD").Total
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" Then
                        ' DINCAP, DIASM and DIAST are also subtracted only for workers whose
                        ' TipoTrabajador does not start with S. The doubled plus sign is a unary
                        ' plus and does not change the sum.
                        xTotalDiasPagados -= NVs("DINCAP").Total + NVs("DIASM").Total + + NVs("DIAST").Total
                    End If
                    xTotalDiasPagados -= NVs("DIASF").Total
                    xTotalDiasPagados -= NVs("DIASJ").Total
                    xTotalDiasPagados -= NVs("DIASP").Total
                    xTotalDiasPagados -= NVs("DIASR").Total
                    xTotalDiasPagados -= NVs("DIASS").Total
                    xTotalDiasPagados -= NVs("DIASX").Total
                    Dim xMontoUma As Double = CDbl(IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim xMontoExento As Double = CDbl(IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    'Calculo de valores de despensa sueldos superior
                    xTopeAnual = xMontoUma * 30.4
                    ' Example: a base of 100, a 30-day month and 15 paid days give 100 × 30.4 / 30
                    ' × 15 = 1,520.
                    xTopeAnual = xTopeAnual / xDiasDelMes * xTotalDiasPagados


                    ' Example: an exempt base of 100 gives 3,040, less EX49 already accumulated
                    ' this month, floored at zero.
                    xTopeExenro45 = xMontoExento * 30.4
                    xTopeExenro45 = xTopeExenro45 - NVaj("EX49").AcumuladoMensual
                    xTopeExenro45 = IIf(xTopeExenro45 <= 0, 0, xTopeExenro45)
                    Dim xDetdespensa, xVD_progra As Double
                    ' A captured amount comes from Cap1 only and is not limited by the prorated
                    ' ceiling; only its exempt part is capped.
                    If mCONCEPTOS("45").Capturado Then
                        xDetdespensa = mCONCEPTOS("45").Cap1
                        If xDetdespensa > xTopeExenro45 Then
                            xValesDespensa = xTopeExenro45
                        Else
                            xValesDespensa = xDetdespensa
                        End If
                    Else
                        xDetdespensa = 0
                        mCONCEPTOS("45").Total = 0
                        mCONCEPTOS("45").Cap3 = xTotalDiasPagados
                        xVD_progra = 0
                        ' S workers get ValesDespensaSc prorated by paid days over month days
                        ' (3,000 / 30 × 15 = 1,500). Others get daily salary × paid days ×
                        ' ValesDespensaCp (500 × 15 × 0.1 = 750).
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            xVD_progra = gPARAMS02.ValesDespensaSc
                            xDetdespensa = xVD_progra / xDiasDelMes * xTotalDiasPagados
                        Else
                            xVD_progra = gPARAMS02.ValesDespensaCp
                            xDetdespensa = .SueldoDiario * xTotalDiasPagados * xVD_progra
                        End If

                        If xDetdespensa > xTopeAnual Then
                            xDetdespensa = xTopeAnual
                        End If
                        If xDetdespensa > xTopeExenro45 Then
                            xValesDespensa = xTopeExenro45
                        Else
                            xValesDespensa = xDetdespensa
                        End If
                    End If
                    ' Nothing is written when the amount is zero or negative, so a captured Cap1
                    ' of zero leaves the previous Total and Exento in place. In the uncaptured
                    ' branch, Total was already reset to zero.
                    If xDetdespensa > 0 Then
                        mCONCEPTOS("45").Total = xDetdespensa
                        ' The exempt part goes to EX49, the concept whose monthly accumulation
                        ' shrinks the exempt room above.
                        mCONCEPTOS("EX49").Total = xValesDespensa
                        mCONCEPTOS("45").Exento = xValesDespensa
                        mCONCEPTOS("PSGR").Total += (mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento)

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 46 runs only when Subsidio_Incap is nonzero, and Capturado is not checked. Cap1
    ''' counts days at 40% of the daily salary (500 × 0.4 × 3 = 600), Cap2 counts days at the full
    ''' daily salary, and Cap3 is a direct amount; with all three zero the Total is unchanged.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap Then

                        If mCONCEPTOS("46").Cap1 <> 0 Then
                            mCONCEPTOS("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS("46").Cap1
                        ElseIf mCONCEPTOS("46").Cap2 <> 0 Then
                            mCONCEPTOS("46").Total = .SueldoDiario * mCONCEPTOS("46").Cap2
                        ElseIf mCONCEPTOS("46").Cap3 <> 0 Then
                            mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap3
                        End If
                        ' Subsidio_Incap 1 makes the whole amount taxable and 2 makes it all
                        ' exempt. Any other nonzero value computes the Total but leaves Exento and
                        ' Gravado as they were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS("46").Exento = 0
                            mCONCEPTOS("46").Gravado = mCONCEPTOS("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS("46").Exento = mCONCEPTOS("46").Total
                            mCONCEPTOS("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
