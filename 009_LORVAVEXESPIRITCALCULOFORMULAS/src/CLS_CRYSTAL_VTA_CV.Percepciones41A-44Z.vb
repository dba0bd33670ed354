' Computes a series of payroll concept entries for one worker, each stored in the concept
' collection under a string key with Total, Exento and Gravado fields. In every function, values
' captured on the entry take priority over computed ones: the Capturado flag is checked, and Cap1,
' Cap2 and Cap3 are the captured values. Several functions add their result into shared entries
' such as PGR1, PSGR and EX44, so each should run once per calculation or those entries count the
' amount twice. Some functions depend on call order, because they read totals that others set or
' clear. Any exception is shown in a message box and then ignored, which can leave entries partly
' updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' When captured, the total is Cap2 if it is nonzero, and Cap1 otherwise. When not captured,
    ''' Total keeps whatever value it already had. At month end for company "012", a fixed amount is
    ''' then added, chosen by characters 5 to 7 of the trimmed ClavePuesto. Example: Cap1 = 200,
    ''' Cap2 = 0, puesto "ABCD610X" gives "610", so the total is 200 + 150 = 350. That total is
    ''' fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO

                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                If mTRABAJADOR_.ClaveCompania.Trim = "012" And mPERIODO_.IsMesFin Then
                    ' Mid is 1-based, so it takes characters 5, 6 and 7. A puesto shorter than
                    ' five characters yields an empty string and matches no group. The three code
                    ' groups do not overlap, so at most one amount is added.
                    If Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If

                    If Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If

                    If Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "612" Or
                       Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "613" Or
                       Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "616" Or
                       Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "601" Or
                       Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "607" Or
                       Mid(mTRABAJADOR_.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten, not accumulated, so after each call it equals the final 41A
                ' total, including any month-end amount.
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 accumulates across concepts. A second call in the same calculation would
                ' add 41A again.
                .Item("PGR1").Total += .Item("41A").Total

                ' Exento is forced to zero, so Gravado always equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 wins. Otherwise, company "005" with branch "005" copies 40B's captured Cap1,
    ''' not 40B's Total, so the value p_41C writes into 40B.Total does not feed this. In any other
    ''' case Total is left as it was before it is added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1

                ElseIf mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1

                End If

                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is multiplied by the daily salary. Example: Cap1 = 2 and SueldoDiario =
    ''' 300 give 600. When not captured, workers matching company "002", factor category "S", type
    ''' SNA or SPA and department 304 or 1022 get one daily salary. In both cases 40B.Total is
    ''' overwritten with the same amount and made fully taxable, but only 41C is added to PGR1.
    ''' Workers matching neither case keep their previous 41C total.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR_.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total

                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                ElseIf mTRABAJADOR_.ClaveCompania.Trim = "002" And mTRABAJADOR_.CategoriaFactor = "S" And (mTRABAJADOR_.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR_.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR_.ClaveDepartamento.Trim = "304" Or mTRABAJADOR_.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR_.SueldoDiario

                    ' Comparison binds tighter than Or, so this reads (DAUS - DIASO) <> 0 Or DIASR
                    ' <> 0. Example: DAUS = 1, DIASO = 1, DIASR = 0 keeps the daily salary. DAUS =
                    ' 2, DIASO = 1 clears it to zero.
                    If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If

                    ' Assigned after the possible reset above, so 40B also becomes zero when 41C
                    ' is cancelled.
                    .Item("40B").Total = .Item("41C").Total

                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 becomes the total; otherwise the existing Total is used. Either way it is
    ''' added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 41D: captured Cap1 or the existing Total is added to PGR1, with no exempt
    ''' part.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 42 and its exempt mirror EX42, and adds the taxable part to PSGR.
    ''' MOD_CALCULO "F" ignores vacation days and clears the concept, including its captured values,
    ''' unless the entry is marked IsFiniquito. Two limits are derived first: FA_Dias_Variable,
    ''' which depends on days, and FA_Exento_Variable, the monthly exempt room left. Only the
    ''' computed branch applies these limits. A captured amount is exempt in full.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal MOD_CALCULO As String)

        Dim FA_Dias_Variable As Double
        Dim FA_Sueldo As Double
        Dim FA_Exento_Variable As Double
        Dim FA_Dias As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim ValorFondoAhorro As Double
                            ' AplicaUma is compared to the text "SI", while Exento_UMA on the next
                            ' line is used as a boolean. Each picks between the daily UMA and the
                            ' minimum wage on its own, so the two bases can differ.
                            Dim Salario As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim Salario_Exento As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim Dias_Vac As Double = mCONCEPTOS.Item("DVAC").Total
                            If MOD_CALCULO = "F" Then
                                Dias_Vac = 0
                            End If

                            ' Salario * 30 * 10 * 0.13 equals Salario * 39. Dividing by 30 and
                            ' multiplying by the days gives Salario * 1.3 per day. Example:
                            ' Salario 100 and 15 days give 3900 / 30 * 15 = 1950.
                            FA_Dias_Variable = Salario * 30 * 10 * 0.13
                            FA_Dias_Variable = (FA_Dias_Variable / 30) * (mCONCEPTOS.Item("DNOM").Total + Dias_Vac + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)

                            ' The same 39-times base, minus what EX42 has already accumulated this
                            ' month, is floored at zero. Example: 100 * 39 = 3900, minus 1000
                            ' already exempt, leaves 2900.
                            FA_Exento_Variable = Salario_Exento * 30 * 10 * 0.13
                            FA_Exento_Variable -= .Item("EX42").AcumuladoMensual
                            FA_Exento_Variable = IIf(FA_Exento_Variable <= 0, 0, FA_Exento_Variable)

                            FA_Dias = mPERIODO.Dias

                            ' When captured, a nonzero Cap1 is used as is; a zero Cap1 yields
                            ' zero. Neither limit is applied, and the whole amount becomes exempt.
                            If mCONCEPTOS.Item("42").Capturado = True Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    ValorFondoAhorro = mCONCEPTOS.Item("42").Total

                                Else
                                    ValorFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Total = ValorFondoAhorro
                                End If

                                ' Besides zeroing the amount, this clears all three captured
                                ' values and the Capturado flag on the stored entry. Later
                                ' calculations will then take the computed branch.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    ValorFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Cap1 = ValorFondoAhorro
                                    mCONCEPTOS.Item("42").Cap2 = ValorFondoAhorro
                                    mCONCEPTOS.Item("42").Cap3 = ValorFondoAhorro
                                    mCONCEPTOS.Item("42").Total = ValorFondoAhorro
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                mCONCEPTOS.Item("42").Exento = ValorFondoAhorro

                            Else

                                'Departamentos y puestos excluidos del fondo de ahorro
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                ' A key matches only when it is surrounded by commas in the
                                ' parameter string, so the list needs leading and trailing commas
                                ' to match its first and last entries. Exiting here leaves 42,
                                ' EX42 and PSGR untouched and skips the company "001" adjustment
                                ' below.
                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                                Dim Dias_FA As Double = mCONCEPTOS.Item("DVIG").Total + Dias_Vac + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                                Dim Dias_Imss As Double
                                Dim Dias_Desc As Double

                                ' The days worked are DVIG plus vacation, DIASC, DPEND and SEPD,
                                ' minus (DAUS - DIASO), floored at zero. Example: DVIG 15, DAUS 2,
                                ' DIASO 1, all others zero gives 15 + 0 - 1 = 14.
                                Dias_Imss = Dias_Vac + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                Dias_Desc = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total
                                Dias_FA = mCONCEPTOS.Item("DVIG").Total + Dias_Imss - Dias_Desc

                                If Dias_FA <= 0 Then
                                    Dias_FA = 0
                                End If

                                ' The first character of the trimmed worker type selects the rate:
                                ' "S" uses FondoAhorroSp, anything else FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    FA_Sueldo = gPARAMS02.FondoAhorroSp
                                Else
                                    FA_Sueldo = gPARAMS02.FondoAhorroCp
                                End If

                                ' Cap1 stores the day count, not money. Example: a daily salary of
                                ' 300 and 14 days give 4200 times the selected rate.
                                ValorFondoAhorro = mTRABAJADOR.SueldoDiario * Dias_FA * FA_Sueldo
                                mCONCEPTOS.Item("42").Cap1 = Dias_FA
                                mCONCEPTOS.Item("42").Total = ValorFondoAhorro

                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                    ValorFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Cap1 = ValorFondoAhorro
                                    mCONCEPTOS.Item("42").Cap2 = ValorFondoAhorro
                                    mCONCEPTOS.Item("42").Cap3 = ValorFondoAhorro
                                    mCONCEPTOS.Item("42").Total = ValorFondoAhorro
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                'Calculo de exento
                                If ValorFondoAhorro > FA_Dias_Variable Then ValorFondoAhorro = FA_Dias_Variable

                                ' The value was already lowered to FA_Dias_Variable on the line
                                ' above, and that lowered value becomes Total below, so the limit
                                ' reduces the amount paid as well. The exempt part is the smaller
                                ' of that value and the monthly room. Example: value 4200, day
                                ' limit 1950, room 1000 gives Total 1950, exempt 1000 and 950
                                ' taxable.
                                If ValorFondoAhorro > FA_Exento_Variable Then
                                    mCONCEPTOS.Item("42").Exento = FA_Exento_Variable
                                Else
                                    mCONCEPTOS.Item("42").Exento = ValorFondoAhorro
                                End If
                            End If


                            ' Both branches converge here, and Total is reset from
                            ' ValorFondoAhorro. In the cleared "F" case that is zero.
                            mCONCEPTOS.Item("42").Total = ValorFondoAhorro
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento

                            ' Only the taxable difference is added to PSGR; 42.Gravado itself is
                            ' not set on this path.
                            mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total


                            ' This runs after the PSGR addition, so for finiquito periods PSGR
                            ' keeps the amount added above while 42 and EX42 are zeroed.
                            If mPERIODO.TipoNomina = TIPOS_PERIODO.Finiquito Then
                                mCONCEPTOS.Item("42").Total = 0
                                mCONCEPTOS.Item("EX42").Total = 0
                                mCONCEPTOS.Item("42").Exento = 0
                                mCONCEPTOS.Item("42").Gravado = 0
                            End If

                            If (mTRABAJADOR.ClaveCompania.Trim = "001") Then
                                ' Single quotes in the worker key are doubled so the key stays a
                                ' valid string literal in the DataTable filter. Only the first
                                ' matching row is read below.
                                Dim drExtras() As System.Data.DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                                Dim ProvisionaCompExt As Boolean = False
                                If drExtras.Length > 0 Then
                                    ' A DBNull COMP_EJECUTIVA counts as False. IIf evaluates both
                                    ' branches, but reading the column returns DBNull rather than
                                    ' failing.
                                    ProvisionaCompExt = IIf(Not IsDBNull(drExtras(0).Item("COMP_EJECUTIVA")), drExtras(0).Item("COMP_EJECUTIVA"), False)
                                End If

                                If ProvisionaCompExt = True Then
                                    ' Concept 13 is reduced by the final 42 total, which is zero
                                    ' for finiquito periods. This happens only when 13 is
                                    ' positive. The result can drop below zero if 42 is larger,
                                    ' and all of it is treated as taxable.
                                    If mCONCEPTOS.Item("13").Total > 0 Then
                                        mCONCEPTOS.Item("13").Total -= mCONCEPTOS.Item("42").Total
                                        mCONCEPTOS.Item("13").Exento = 0
                                        mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                                    End If
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' When captured, the total is the first nonzero of Cap1, Cap2 and Cap3, or zero. When not
    ''' captured, Total is left unchanged. Exento and Gravado are both forced to zero, and nothing
    ''' is added to an accumulator.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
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

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares key "43" with p_43_LiquidacionFondoAhorroTrabajador, which overwrites Total when not
    ''' captured. Whichever runs later decides the Total, and PGR1 gets the value 43 held when this
    ''' function ran.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the total is the first nonzero captured value, and Exento, Gravado and EX44
    ''' are left as they were. Otherwise, if the balances contain entry 54, its saldo becomes the
    ''' total, fully exempt, and is added to EX44. With neither, nothing changes.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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

                ElseIf mSALDOS.Item("54") IsNot Nothing Then
                    .Total = mSALDOS.Item("54").Saldo
                    .Exento = .Total
                    .Gravado = 0

                    mCONCEPTOS.Item("EX44").Total += .Total
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44 using balance 54A. Both add into the same EX44 entry, so EX44 ends up holding
    ''' the sum of the two exempt refunds.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("44A")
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

                ElseIf mSALDOS.Item("54A") IsNot Nothing Then
                    .Total = mSALDOS.Item("54A").Saldo
                    .Exento = .Total
                    .Gravado = 0

                    mCONCEPTOS.Item("EX44").Total += .Total
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, the total is 54's annual accumulated amount minus half of 71's current
    ''' total. Example: 10000 - 3000 / 2 = 8500. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("43")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, the formula reads the same keys 54 and 71 as
    ''' p_43_LiquidacionFondoAhorroTrabajador, so both concepts receive the same amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero captured value is used. If all three are zero, Total keeps
    ''' its prior value. When not captured, the total is 44 + 44A + 28. Example: 5000 + 5000 + 300 =
    ''' 10300.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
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

                ' These three totals are cleared whether or not 44Z was captured. That is why this
                ' must run after the functions that fill 44, 44A and 28. A second uncaptured call
                ' would sum zeros. EX44 is not cleared.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

End Class
