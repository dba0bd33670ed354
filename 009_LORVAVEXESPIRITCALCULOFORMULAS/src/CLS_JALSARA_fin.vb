' Computes the settlement (finiquito) run for one worker. It fills the concept entries of
' mCONCEPTOS, keyed by code, with totals and with their exempt and taxed parts.
' ProcesarCalculoFiniquito is the single driver, and it calls the day counters, the income
' concepts, the summaries and the deductions in a fixed order. The methods share state only
' through that collection. Several of them add to the running "PGR1" total instead of setting it,
' so each one's result depends on what earlier steps left there. The functions have no return type
' and never set a result, so callers get Nothing and rely only on the changes made to the
' collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
''' <summary>
''' Calls that are not defined in this class resolve through the base class or through the imported
''' modules, together with the shared parameters held in gPARAMS02.
''' </summary>
Public Class CLS_JALSARA_fin
    Inherits CLS_JALSARA

    ''' <summary>
    ''' Sunday premium. Total is days × SueldoDiario × gPARAMS02.PrimaDominical. The exempt part is
    ''' capped at one limit per day: the daily UMA value if Exento_UMA is set, otherwise the minimum
    ''' wage. Example: Cap1=2, SueldoDiario=400, PrimaDominical=0.25 gives Total=200, and with a
    ''' limit of 80 the exemption is 160, Gravado is 40 and PGR1 grows by 40.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The block runs when any of these three is set. If only Capturado is set and
                    ' both Cap1 and Cap2 are zero, no branch below assigns anything, so the
                    ' existing totals stand.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        'cap2
                        Dim LimiteExento As Double
                        ' Cap2 wins over Cap1 when both are filled. This path skips the
                        ' worker-type, department, job and Sunday rest-day exclusions that the
                        ' Cap1 path applies.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                            LimiteExento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (LimiteExento * .Item("19").Cap2) Then
                                .Item("EX19").Total = (LimiteExento * .Item("19").Cap2)
                                ' Only the part over the cap is added to PGR1, and it is added on
                                ' top of what earlier concepts left there. EX19 is overwritten,
                                ' not accumulated.
                                .Item("PGR1").Total += (.Item("19").Total - (LimiteExento * .Item("19").Cap2))
                                .Item("19").Exento = (LimiteExento * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' Any trimmed, non-blank code found as a whole entry of the parameter
                            ' list, spaces ignored, clears Capturado and jumps to L000. In that case
                            ' Total, Exento and Gravado are left as they were.
                            If mTRABAJADOR.TipoTrabajador.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then .Item("19").Capturado = False : GoTo L000
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then .Item("19").Capturado = False : GoTo L000
                            If mTRABAJADOR.ClavePuesto.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then .Item("19").Capturado = False : GoTo L000
                            ' The comparison is exact after trimming, so any other spelling or
                            ' case of the rest-day text is not excluded.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : GoTo L000

                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                            LimiteExento = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (LimiteExento * .Item("19").Cap1) Then
                                .Item("EX19").Total = (LimiteExento * .Item("19").Cap1)
                                .Item("PGR1").Total += (.Item("19").Total - (LimiteExento * .Item("19").Cap1))
                                .Item("19").Exento = (LimiteExento * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
' The label sits after the inner With has closed, so a jump here leaves the concepts block and the
' method ends with no further changes.
L000:
            End With
        Catch ex As Exception
            ' Any exception is reported in a message box and swallowed, so the settlement driver
            ' goes on to the next concept.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overtime for concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 share one exemption ceiling
    ''' and use it up in that order, while 11 is always fully taxed. The ceiling is 5 daily limits,
    ''' doubled when concept 10 has 9 or more hours.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADOR
            With mCONCEPTOS
                mTRABAJADOR_ = mTRABAJADOR

                ' Only 10, 11 and EX10 are reset here. Totals for 17 and 18 keep their prior
                ' values whenever neither of their capture formulas below applies.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' factor comes from concept 10's Cap1 and also sizes the ceilings for 17 and 18.
                ' Example: Cap1=6 gives factor 1, and Cap1=12 gives factor 2.
                Dim factor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado = True Then
                    ' Hours are priced at the daily wage divided by 8 and doubled. Example:
                    ' SueldoDiario=400, Cap1=6 gives 50 × 2 × 6 = 600. When Cap1 and Cap2 are both
                    ' nonzero, neither line applies and Total stays 0 from the reset.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then .Item("10").Total = ((mTRABAJADOR_.SueldoDiario / 8 * 2) * .Item("10").Cap1)
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then .Item("10").Total = (.Item("10").Cap2)
                    Dim LimiteExento As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Example: a limit of 100 with factor 1 gives a ceiling of 500, and factor 2
                    ' gives 1000.
                    Dim gtotal As Double = (LimiteExento * 5) * factor
                    ' A worker earning no more than the daily limit has the whole overtime exempt,
                    ' and nothing is added to PGR1.
                    If mTRABAJADOR_.SueldoDiario <= LimiteExento Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                    Else
                        ' Otherwise half the total is exempt as long as that half fits under the
                        ' ceiling. Example: Total=600 and ceiling 500 give exempt 300 and taxed
                        ' 300. With Total=1200 the half (600) exceeds 500, so the else branch
                        ' exempts 500 and taxes 700.
                        If (.Item("10").Total / 2) <= gtotal Then
                            .Item("EX10").Total = (.Item("10").Total / 2) ' 9 primeras al 200%
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = gtotal
                            .Item("PGR1").Total += (.Item("10").Total - gtotal)
                            .Item("10").Exento = (gtotal)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ' Concept 11 is priced at the daily wage / 8 × 3 per hour. All of it is taxed and
                ' added to PGR1.
                If .Item("11").Capturado = True Then
                    .Item("11").Total = ((mTRABAJADOR_.SueldoDiario / 8 * 3) * .Item("11").Cap1)
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 is priced at twice the daily wage per unit of Cap1, or Cap2 is taken
                ' as a fixed amount.
                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then .Item("17").Total = ((mTRABAJADOR_.SueldoDiario * 2) * .Item("17").Cap1)
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then .Item("17").Total = (.Item("17").Cap2)
                    Dim LimiteExento As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    Dim gtotal As Double = (LimiteExento * 5) * factor

                    If mTRABAJADOR_.SueldoDiario <= LimiteExento Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                    Else
                        ' The ceiling is shared, so the exemption already given to EX10 is counted
                        ' first. Only what remains of this concept's ceiling can exempt half of
                        ' 17.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= gtotal Then
                            .Item("EX17").Total = (.Item("17").Total / 2) ' 9 primeras al 200%
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' When the ceiling is exceeded, 17 gets the remainder of the ceiling
                            ' after EX10. Everything else in 17 is taxed and added to PGR1.
                            .Item("EX17").Total = gtotal - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = gtotal - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then .Item("18").Total = ((mTRABAJADOR_.SueldoDiario * 2) * .Item("18").Cap1)
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then .Item("18").Total = (.Item("18").Cap2)
                    Dim LimiteExento As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    Dim gtotal As Double = (LimiteExento * 5) * factor

                    If mTRABAJADOR_.SueldoDiario <= LimiteExento Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 counts both EX10 and EX17 against its ceiling before taking
                        ' its own half.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= gtotal Then
                            .Item("EX18").Total = (.Item("18").Total / 2) ' 9 primeras al 200%
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = gtotal - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = gtotal - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' Only the EX18 total is floored at 0.01. The Exento and Gravado of 18
                        ' keep the computed values, even if they are zero or negative.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement gratuity (concept 32). When it was captured, Cap1 counts days at SueldoDiario,
    ''' Cap2 is an amount, and Cap3 is an amount used if the first two are zero.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else 'SI NO ESTA CAPTURADO, RECOGE LOS DATOS DEL FINIQUITO
                    ' When it was not captured, the settlement data is used in priority order: a
                    ' fixed amount (with Cap1 worked back as amount / SueldoDiario), then months
                    ' at 30 days each, then days. Example: 3 months at SueldoDiario=400 gives
                    ' Cap1=90 and Total=36000. If all three are zero, Cap1 and Total are left
                    ' untouched.
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario)
                        .Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                        .Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = (mFINIQUITO.IndeminizacionDias)
                        .Total = (mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 32, but it fills concept 32A from the settlement's seniority amount,
    ''' months or days.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else 'SI NO ESTA CAPTURADO, RECOGE LOS DATOS DEL FINIQUITO
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario)
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadMeses * 30)
                        .Total = ((mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario)
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = (mFINIQUITO.AntiguedadDias)
                        .Total = (mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority premium. The daily base is capped at twice the minimum wage returned by
    ''' GetSalarioMinimo_ for this worker and period.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("33")
                Dim SueldoMinimo_ As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                'SALARIO MINIMO

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' For captured days, the capped base applies only when the wage exceeds
                        ' the cap. Example: minimum 200, SueldoDiario 500 gives a base of 400,
                        ' while SueldoDiario 350 stays at 350.
                        If mTRABAJADOR.SueldoDiario > (SueldoMinimo_ * 2) Then
                            .Total = .Cap1 * (SueldoMinimo_ * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When it was not captured, Total = base × mFINIQUITO.PrimaAntiguedad ×
                    ' mTRABAJADOR.Antiguedad, and Cap1 records PrimaAntiguedad. Example: base 400,
                    ' PrimaAntiguedad 12, Antiguedad 5 gives 24000.
                    If mTRABAJADOR.SueldoDiario > (SueldoMinimo_ * 2) Then
                        .Cap1 = (mFINIQUITO.PrimaAntiguedad)
                        .Total = (((SueldoMinimo_ * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad)

                    Else
                        .Cap1 = (mFINIQUITO.PrimaAntiguedad)
                        .Total = ((mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Savings-fund payout (49Y). Unlike the day-based concepts, a captured Cap1 here is taken
    ''' directly as an amount.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado = True Then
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
                    ' When it was not captured, the balance of entry "64" in mSALDOS becomes the
                    ' total. If that entry is absent, Total keeps its prior value.
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest payout (49Z) is set only from captured values. Without a capture, its Total is left
    ''' as it was.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado = True Then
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
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_ and turns any exception from it into a message box, so
    ''' the driver continues.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs every step of a settlement in order against the same mCONCEPTOS. Each shown step
    ''' catches its own exceptions, so one failing concept does not stop the rest. Only an exception
    ''' that escapes a called method lands in this catch and skips the remaining steps.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' Day counters run first, so the wage and premium steps that follow run after the day
            ' values are filled in.
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The seventh-day concept runs only for periods whose category, trimmed, is exactly
            ' "SEMANAL".
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Overtime runs before the Sunday premium and the settlement concepts. Each of these
            ' adds its taxed excess to PGR1, so their totals pile up in this order.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'PERCEPCIONES PARA FINIQUITO
            p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'OBTENER RESUMENES
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The "F" flag and LiqPrestamos are passed through unchanged to the shared
            ' balance-and-deduction routine.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The savings payouts are set after balances are applied, and before the deductions
            ' that follow.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'OBTENER RESUMENES
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' This is the last step: it runs after rounding and the cash and electronic payout
            ' totals have been produced.
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CLS_JALSARA_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub


End Class
