' Computes a series of per-worker pay concepts (codes 30 through 44A) and writes each result back
' into the shared mCONCEPTOS collection. Each method takes the amount from the concept's Cap1–Cap3
' fields when it is marked Capturado, or derives it from the worker's daily salary, period days,
' other concepts' totals or saved balances. It then splits the amount into Exento and Gravado. It
' also adds the taxable part onto accumulator concepts (PGR1, PGR2, PGR3, PSGR) with += and
' records exempt parts in EX-prefixed concepts. Limits come from the global gPARAMS02 daily UMA or
' daily minimum wage, minus what mANUALES has already accumulated. Because methods read other
' concepts' current totals and accumulate with +=, the caller's order and single invocation per
' pass determine the results.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured Cap1 is a day count multiplied by SueldoDiario, and Cap2 is a fixed amount used
    ''' only when Cap1 is zero. When not captured, Cap1 times SueldoDiario is used directly. The
    ''' exempt limit is then whatever is left of 30 days of the chosen base after this year's EX30
    ''' accumulation.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                End If

                '/*EXENTO DE ISR*/
                Dim mExento_Ant As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The comparison is made on the string forms of the two doubles. If the cap and
                ' the amount already accumulated print the same, the remaining exemption is
                ' exactly zero, even when the binary values differ by a tiny fraction.
                If CStr(mExento_Ant) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mExento_Ant = 0
                Else
                    mExento_Ant = mExento_Ant - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' If the accumulated amount already exceeds the cap, the subtraction goes
                ' negative, and this clamps the remaining exemption to zero.
                mExento_Ant = IIf(mExento_Ant <= 0, 0, mExento_Ant)

                With mCONCEPTOS
                    ' Example: a daily UMA of 100 gives a cap of 3000, and with 1000 already
                    ' accumulated, 2000 remains. A Total of 6000 (15 days × 400) then gives EX30 =
                    ' 2000, Gravado = 4000, and PGR2 grows by 4000. A Total of 1500 would be fully
                    ' exempt.
                    If .Item("30").Total > mExento_Ant Then
                        .Item("EX30").Total = mExento_Ant
                        ' PGR2 is accumulated, not assigned, so running this method twice in one
                        ' calculation adds the taxable part twice.
                        .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                        .Item("30").Exento = mExento_Ant
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        .Item("EX30").Total = .Item("30").Total
                        .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                End With
            End With

        Catch ex As Exception
            ' Errors are only displayed. Any concept fields already changed before the failure
            ' keep their new values, and the caller continues.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured concept gets a new Total (Cap1). Otherwise the Total already stored in
    ''' concept 31 is used as is for the exempt/taxable split.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("31").Capturado Then
                    .Item("31").Total = .Item("31").Cap1
                End If

                '/********CALCULO DE PTU EXENTO MENOS LO QUE YA SE HAN ACUMULADO**********/
                Dim mExento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                mExento = mExento - mANUALES.Item("EX31").AcumuladoAnual
                mExento = IIf(mExento < 0, 0, mExento)

                With mCONCEPTOS
                    ' Continuing the example, a Total of 2000 gives EX31 = 900, Gravado = 1100,
                    ' and adds 1100 to PGR3. A Total of 500 would be entirely exempt and add
                    ' nothing to PGR3.
                    If .Item("31").Total > mExento Then
                        .Item("EX31").Total = mExento
                        .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                        .Item("31").Exento = mExento
                        .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                    Else
                        .Item("EX31").Total = .Item("31").Total
                        .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                        .Item("31").Exento = .Item("31").Total
                        .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For a captured concept, a nonzero Cap3 is taken as the final amount. Otherwise Cap1 × Cap2
    ''' is used, for example 10 × 250 = 2500. An uncaptured concept keeps its current Total.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If

                ' The whole amount is taxable and is added onto PGR2. Exento is forced to 0, so
                ' Gravado always equals Total.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This works on the same concept key "31A" as p_31A_COMPENSACION_PTU_, but takes Cap1 as the
    ''' amount and accumulates into PGR1 instead of PGR2. Whichever of the two the caller runs last
    ''' decides the stored 31A fields.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                ' The amount is fully taxable and is added to PGR1. A zero or uncaptured Total
                ' adds nothing beyond the value already stored.
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1 and Cap2, falling back to 0. An
    ''' uncaptured one keeps its existing Total before it is counted.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If

                End If

                ' The full amount is added to PGR2 as taxable, and the exempt part is always zero.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The allowance is computed per worked day, and only for workers whose CategoriaFactor starts
    ''' with "C" and who earn at least 2.4 times the chosen daily base. Everyone else gets zero
    ''' unless the concept was captured.
    ''' </summary>
    Public Function p_39_COMPENSACION_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' Only the exact text "SI" in AplicaUma selects the daily UMA; any other
                    ' value, including lowercase or padded text, selects the daily minimum wage.
                    Dim mUMA_SUELDO As Double = IIf(.Item("39").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Total is reset first, so a worker who is neither captured nor qualifying
                    ' ends with 0 rather than a leftover value.
                    .Item("39").Total = 0

                    If .Item("39").Capturado Then
                        .Item("39").Total = .Item("39").Cap1

                    ElseIf Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "C" And mTRABAJADOR.SueldoDiario >= mUMA_SUELDO * 2.4 Then

                        ' Both parts of the qualifying condition are evaluated with And, which
                        ' does not short-circuit. Example: with a base of 100, a worker needs
                        ' SueldoDiario ≥ 240.
                        Dim dias As Double
                        ' Paid days are DVIG minus the sum of DAUS and DDESC, floored at zero. For
                        ' example, 15 − (2 + 1) = 12 days gives 100 × 0.2 × 12 = 240.
                        dias = .Item("DVIG").Total - (.Item("DAUS").Total + .Item("DDESC").Total)
                        dias = IIf(dias < 0, 0, dias)
                        .Item("39").Total = mUMA_SUELDO * 0.2 * dias
                    End If
                    ' The allowance is treated as fully taxable, although it is not added to any
                    ' PGR accumulator here.
                    .Item("39").Exento = 0
                    .Item("39").Gravado = .Item("39").Total - .Item("39").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_39_COMPENSACION_ALIMENTOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1, Cap2, Cap3, or 0 if all are zero. The
    ''' result is fully taxable and no accumulator is touched.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mUMA_SUELDO As Double = 0
            mUMA_SUELDO = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("40")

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

                    ' When not captured, only workers whose trimmed branch key is "003" and
                    ' trimmed position key is "005" receive Cap1 as the Total. All other workers
                    ' keep whatever Total concept 40 already held.
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1

                    End If
                End If

                ' Exento is always zero, so Gravado equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only a captured concept replaces Total with Cap1. The amount, captured or not, is added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' This follows the same rules as p_40_PremioPuntualidad on concept "41": first nonzero capture
    ''' wins, and otherwise Cap1 is applied only for branch "003" and position "005". The full
    ''' amount is taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mUMA_SUELDO As Double = 0
            mUMA_SUELDO = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("41")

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
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The contribution is either captured in Cap1 or derived from paid days and salary. It is
    ''' limited by a per-call ceiling and by the monthly exempt allowance left after EX42's monthly
    ''' accumulation. When MOD_CALCULO is "F" and the concept is not flagged IsFiniquito, everything
    ''' is zeroed. The final Total, Exento, EX42 and PSGR are all set in the common tail.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                       ByVal MOD_CALCULO As String)

        Try


            Dim dias As Double
            Dim gravado As Double
            Dim Porc_Ap_Trab As Double
            Dim dAusentismo As Double = 0
            Dim dDesc As Double = 0

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        'PROYECTADAS A CALCULO DEL 13 % DE FONDO DE AHORRO
                        Dim mUMA_SUELDO As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mUMA_EXENTO As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim mTopeExento As Double = 0
                        Dim mTopeExento_Ant As Double = 0
                        Dim mExento As Double = 0

                        ' The ceiling is the base × 30.4166 × 10 × 0.13, halved. For example, a
                        ' base of 100 gives 3954.158 / 2 ≈ 1977.08.
                        mTopeExento = mUMA_SUELDO * 30.4166 * 10 * 0.13
                        mTopeExento = mTopeExento / 2
                        ' The monthly exemption is the exempt base × 30 × 10 × 0.13, for example
                        ' 3900 with a base of 100. It then has the amount already accumulated this
                        ' month in EX42 subtracted and is floored at zero.
                        mExento = mUMA_EXENTO * 30 * 10 * 0.13

                        With mANUALES
                            mExento = mExento - .Item("EX42").AcumuladoMensual
                        End With
                        mExento = IIf(mExento <= 0, 0, mExento)

                        Dim DiasXPagar = mPERIODO.Dias

                        If mCONCEPTOS.Item("42").Capturado Then

                            gravado = mCONCEPTOS.Item("42").Cap1

                            ' The exempt part of a captured amount is the smaller of Cap1 and the
                            ' remaining monthly exemption. No ceiling is applied on this path.
                            If gravado > mExento Then
                                .Item("42").Exento = mExento
                            Else
                                .Item("42").Exento = gravado
                            End If

                            ' In mode "F" a concept not marked IsFiniquito is wiped: all captures,
                            ' Total and Exento become 0 and Capturado is cleared. The tail then
                            ' records a zero contribution.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                'CAPTURADO
                                gravado = 0
                                mCONCEPTOS.Item("42").Exento = gravado
                                mCONCEPTOS.Item("42").Cap1 = gravado
                                mCONCEPTOS.Item("42").Cap2 = gravado
                                mCONCEPTOS.Item("42").Cap3 = gravado
                                mCONCEPTOS.Item("42").Total = gravado
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                        Else

                            dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DFXV").Total
                            ' These inclusion days (vacation, DIASC, DPEND, rest days, SEPD) are
                            ' added on top of DNOM, and DAUS absences are subtracted below.
                            Dim AH_Proy_inc As Double = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total

                            Dim IncDomAhorro As Double = .Item("DAUS").Total


                            ' Example: DNOM 15, inclusions 2 and DAUS 1 give 16 days. The count is
                            ' floored at zero if absences exceed the rest.
                            dias = .Item("DNOM").Total + AH_Proy_inc - IncDomAhorro

                            If dias <= 0 Then
                                dias = 0
                            End If


                            ' A TipoTrabajador whose trimmed first letter is "S" uses the
                            ' FondoAhorroSp rate; any other value uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                Porc_Ap_Trab = gPARAMS02.FondoAhorroSp
                            Else
                                Porc_Ap_Trab = gPARAMS02.FondoAhorroCp
                            End If

                            ' Concept 14's current Total is added to salary × days before the rate
                            ' is applied, so it must already be computed. For example, (500 × 15 +
                            ' 0) × 0.13 = 975.
                            gravado = (mTRABAJADOR.SueldoDiario * dias + .Item("14").Total) * Porc_Ap_Trab

                            ' Cap1 is overwritten with the day count used, so an uncaptured
                            ' concept carries its days in Cap1 after the call.
                            .Item("42").Cap1 = dias
                            .Item("42").Total = gravado
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then

                                gravado = 0
                                mCONCEPTOS.Item("42").Cap1 = gravado
                                mCONCEPTOS.Item("42").Cap2 = gravado
                                mCONCEPTOS.Item("42").Cap3 = gravado
                                mCONCEPTOS.Item("42").Total = gravado
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The ceiling is applied to the amount that becomes Total in the tail,
                            ' so the recorded contribution itself is limited, not just its exempt
                            ' part. In the example, 975 stays under ≈1977.
                            If gravado > mTopeExento Then
                                gravado = mTopeExento
                            End If

                            ' The exempt part is the smaller of the capped amount and the
                            ' remaining monthly exemption. In the example, 975 against 2900 makes
                            ' the whole 975 exempt and Gravado 0.
                            If gravado > mExento Then
                                .Item("42").Exento = mExento
                            Else
                                .Item("42").Exento = gravado
                            End If

                        End If

                        ' Both branches end here. Total takes the final amount, EX42 mirrors
                        ' Exento, and only the taxable difference is accumulated into PSGR.
                        .Item("42").Total = gravado
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        .Item("EX42").Total = .Item("42").Exento
                        .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                    End With
                End With
            End With

        Catch EX As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1–Cap3, or 0. An uncaptured one keeps its
    ''' Total. Exento and Gravado are both set to zero and no accumulator is updated.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS.Item("42A")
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
    ''' There is no Capturado check: the first nonzero of Cap1–Cap3 becomes Total. If all three are
    ''' zero, the previous Total of concept "43" is kept. p_43_LiquidacionFondoAhorroTrabajador also
    ''' writes this same key.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                ' The amount is added to PGR1 as fully taxable.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1–Cap3. Otherwise the balance stored under
    ''' key "54" in mSALDOS is used when that entry exists. With neither, the existing Total
    ''' remains.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("44")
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

                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = mSALDOS.Item("54").Saldo
                End If

                ' The full amount is exempt, so Gravado is always zero.
                .Exento = .Total
                .Gravado = .Total - .Exento

                ' EX44 is assigned here rather than accumulated.
                ' p_44A_DevolucionFondoAhorroEmpresa adds onto it afterwards, so this method must
                ' run first for EX44 to hold both exempt amounts.
                mCONCEPTOS.Item("EX44").Total = .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This mirrors p_44_DevolucionFondoAhorroTrabajador on concept "44A". It takes the first
    ''' nonzero capture, or else the "54A" balance from mSALDOS when present.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("44A")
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

                ElseIf mSALDOS.Item("54A") IsNot Nothing Then
                    .Total = mSALDOS.Item("54A").Saldo

                End If

                .Exento = .Total
                .Gravado = .Total - .Exento

                ' This adds onto EX44 instead of replacing it. If it runs before
                ' p_44_DevolucionFondoAhorroTrabajador, that method's assignment discards this
                ' contribution.
                mCONCEPTOS.Item("EX44").Total += .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1–Cap3. Otherwise the amount is derived
    ''' from concept 54's annual accumulation and concept 71's current Total. Exento, Gravado and
    ''' the accumulators are left untouched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43")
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
                    ' Division binds tighter than subtraction, so only concept 71's Total is
                    ' halved. For example, 10000 − 2000 / 2 = 9000.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' This applies the same rules as p_43_LiquidacionFondoAhorroTrabajador to concept "43A",
    ''' reading the same concepts 54 and 71. When uncaptured, both concepts therefore receive the
    ''' same amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("43A")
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
                    ' As above, only concept 71's Total is halved before being subtracted from
                    ' concept 54's annual accumulation.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function

End Class
