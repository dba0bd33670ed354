' Computes payroll concept values for one worker. Each function takes the worker, the period and
' the shared concept collection, then writes Total (and for some concepts Exento and Gravado) on
' entries looked up by key. Most deduction functions copy a captured amount into Total, while the
' day functions derive counts from the worker, the period and an absences table. Several read
' totals written by others: DVIG needs DICG and DPXP, concept 49 needs DVIG, DVAC, DPEND and DICG,
' and REDO needs TOTA, so callers must run them in that order. Every function traps its own
' exception, shows it in a message box and returns Nothing, leaving any writes already made in
' place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.INTERFACES
Imports LORVAVEX.ESPIRIT.CALCULO.ENTIDADES


Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO
#Region "SOBRESCRIBIBLES"

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as Total, whether or not Capturado is set,
    ''' and a negative value counts as nonzero. Example: Cap1 = 0, Cap2 = 150, Cap3 = 90 gives Total
    ''' 150. When all three are zero Total is not touched, so it keeps whatever value it already
    ''' had.
    ''' </summary>
    Function d_81A_TARJETA_SALUD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("81A").Cap1 <> 0 Then
                    .Item("81A").Total = .Item("81A").Cap1
                ElseIf .Item("81A").Cap2 <> 0 Then
                    .Item("81A").Total = .Item("81A").Cap2
                ElseIf .Item("81A").Cap3 <> 0 Then
                    .Item("81A").Total = .Item("81A").Cap3
                End If
            End With
        Catch ex As Exception
            ' The error is only shown to the user and the function returns normally, so the caller
            ' cannot tell that the calculation failed.
            MessageBox.Show("d_81A_TARJETA_SALUD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the 81A pattern, the captures are read only when Capturado is set, and all-zero
    ''' captures reset Total to 0, while an uncaptured concept keeps its existing Total. Exento and
    ''' Gravado are zeroed in either case, so this deduction never carries an exempt or taxed split.
    ''' </summary>
    Function d_81B_AnticipoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("81B")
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
            MessageBox.Show("d_81B_AnticipoNomina : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as d_81B_AnticipoNomina for key 82: when captured, Total is the first nonzero
    ''' capture or 0, the existing Total is kept when not captured, and Exento and Gravado are
    ''' always cleared.
    ''' </summary>
    Function d_82_Responsabilidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("82")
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
            MessageBox.Show("d_82_Responsabilidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as d_81A_TARJETA_SALUD_ for key 82A: Capturado is ignored and Total
    ''' is left as is when all captures are zero.
    ''' </summary>
    Function d_82A_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("82A").Cap1 <> 0 Then
                    .Item("82A").Total = .Item("82A").Cap1
                ElseIf .Item("82A").Cap2 <> 0 Then
                    .Item("82A").Total = .Item("82A").Cap2
                ElseIf .Item("82A").Cap3 <> 0 Then
                    .Item("82A").Total = .Item("82A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82A_UNIFORMES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 82B follows the 81A rule: the first nonzero capture wins, e.g. Cap1 = 0, Cap2 = 0, Cap3
    ''' = 35 gives 35, and all zeros leave Total unchanged.
    ''' </summary>
    Function d_82B_GORROS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("82B").Cap1 <> 0 Then
                    .Item("82B").Total = .Item("82B").Cap1
                ElseIf .Item("82B").Cap2 <> 0 Then
                    .Item("82B").Total = .Item("82B").Cap2
                ElseIf .Item("82B").Cap3 <> 0 Then
                    .Item("82B").Total = .Item("82B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82B_GORROS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 82C: the first nonzero of the three captures becomes Total, and Exento and Gravado are
    ''' not touched here, unlike 81B and 82.
    ''' </summary>
    Function d_82C_EPO_TRAB(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("82C").Cap1 <> 0 Then
                    .Item("82C").Total = .Item("82C").Cap1
                ElseIf .Item("82C").Cap2 <> 0 Then
                    .Item("82C").Total = .Item("82C").Cap2
                ElseIf .Item("82C").Cap3 <> 0 Then
                    .Item("82C").Total = .Item("82C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82C_EPO_TRAB() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 82D uses the 81A rule, so a previously set Total survives when this period's captures
    ''' are all zero.
    ''' </summary>
    Function d_82D_CUCHILLO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("82D").Cap1 <> 0 Then
                    .Item("82D").Total = .Item("82D").Cap1
                ElseIf .Item("82D").Cap2 <> 0 Then
                    .Item("82D").Total = .Item("82D").Cap2
                ElseIf .Item("82D").Cap3 <> 0 Then
                    .Item("82D").Total = .Item("82D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82D_CUCHILLO() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 82E uses the 81A rule, so Cap1 takes priority even when Cap2 or Cap3 also hold values.
    ''' </summary>
    Function d_82E_TERMOMETR0S(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("82E").Cap1 <> 0 Then
                    .Item("82E").Total = .Item("82E").Cap1
                ElseIf .Item("82E").Cap2 <> 0 Then
                    .Item("82E").Total = .Item("82E").Cap2
                ElseIf .Item("82E").Cap3 <> 0 Then
                    .Item("82E").Total = .Item("82E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82E_TERMOMETR0S() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 82F: Cap1, Cap2, Cap3 form a priority order, not a sum, so Cap1 = 20 and Cap2 = 30 give
    ''' Total 20.
    ''' </summary>
    Function d_82F_VASOS(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("82F").Cap1 <> 0 Then
                    .Item("82F").Total = .Item("82F").Cap1
                ElseIf .Item("82F").Cap2 <> 0 Then
                    .Item("82F").Total = .Item("82F").Cap2
                ElseIf .Item("82F").Cap3 <> 0 Then
                    .Item("82F").Total = .Item("82F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82F_VASOS() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 82G uses the same first-nonzero rule as 81A.
    ''' </summary>
    Function d_82G_JALADOR(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("82G").Cap1 <> 0 Then
                    .Item("82G").Total = .Item("82G").Cap1
                ElseIf .Item("82G").Cap2 <> 0 Then
                    .Item("82G").Total = .Item("82G").Cap2
                ElseIf .Item("82G").Cap3 <> 0 Then
                    .Item("82G").Total = .Item("82G").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82G_JALADOR() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 82H uses the 81A rule and leaves Total alone when nothing nonzero was captured.
    ''' </summary>
    Function d_82H_MISCELANEO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("82H").Cap1 <> 0 Then
                    .Item("82H").Total = .Item("82H").Cap1
                ElseIf .Item("82H").Cap2 <> 0 Then
                    .Item("82H").Total = .Item("82H").Cap2
                ElseIf .Item("82H").Cap3 <> 0 Then
                    .Item("82H").Total = .Item("82H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82H_MISCELANEO() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Key 82I uses the 81A rule.
    ''' </summary>
    Function d_82I_GAFETE(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("82I").Cap1 <> 0 Then
                    .Item("82I").Total = .Item("82I").Cap1
                ElseIf .Item("82I").Cap2 <> 0 Then
                    .Item("82I").Total = .Item("82I").Cap2
                ElseIf .Item("82I").Cap3 <> 0 Then
                    .Item("82I").Total = .Item("82I").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82I_GAFETE() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Key 82J uses the 81A rule.
    ''' </summary>
    Function d_82J_CANDADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("82J").Cap1 <> 0 Then
                    .Item("82J").Total = .Item("82J").Cap1
                ElseIf .Item("82J").Cap2 <> 0 Then
                    .Item("82J").Total = .Item("82J").Cap2
                ElseIf .Item("82J").Cap3 <> 0 Then
                    .Item("82J").Total = .Item("82J").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82J_CANDADO() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 82K uses the 81A rule.
    ''' </summary>
    Function d_82K_ALCOHOLIMETRO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("82K").Cap1 <> 0 Then
                    .Item("82K").Total = .Item("82K").Cap1
                ElseIf .Item("82K").Cap2 <> 0 Then
                    .Item("82K").Total = .Item("82K").Cap2
                ElseIf .Item("82K").Cap3 <> 0 Then
                    .Item("82K").Total = .Item("82K").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82K_ALCOHOLIMETRO() : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Key 83B uses the 81A rule, ignoring Capturado.
    ''' </summary>
    Function d_83B_DTO_OFTALMOLOGO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("83B").Cap1 <> 0 Then
                    .Item("83B").Total = .Item("83B").Cap1
                ElseIf .Item("83B").Cap2 <> 0 Then
                    .Item("83B").Total = .Item("83B").Cap2
                ElseIf .Item("83B").Cap3 <> 0 Then
                    .Item("83B").Total = .Item("83B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83B_DTO_OFTALMOLOGO() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 83C uses the 81A rule, ignoring Capturado.
    ''' </summary>
    Function d_83C_DTO_DENTISTA(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("83C").Cap1 <> 0 Then
                    .Item("83C").Total = .Item("83C").Cap1
                ElseIf .Item("83C").Cap2 <> 0 Then
                    .Item("83C").Total = .Item("83C").Cap2
                ElseIf .Item("83C").Cap3 <> 0 Then
                    .Item("83C").Total = .Item("83C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83C_DTO_DENTISTA() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 83D uses the 81A rule, ignoring Capturado.
    ''' </summary>
    Function d_83D_TARJETA_SALUD(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("83D").Cap1 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap1
                ElseIf .Item("83D").Cap2 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap2
                ElseIf .Item("83D").Cap3 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83D_TARJETA_SALUD() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 83E uses the 81A rule, ignoring Capturado.
    ''' </summary>
    Function d_83E_LLAMADA_TEL(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("83E").Cap1 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap1
                ElseIf .Item("83E").Cap2 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap2
                ElseIf .Item("83E").Cap3 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83E_LLAMADA_TEL() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies only to workers whose TipoPago, trimmed and compared case-insensitively, is
    ''' EFECTIVO: it rounds TOTA to a whole amount and books the dropped fraction as REDO. Example:
    ''' TOTA 1234.56 rounds to 1235, so REDO = -0.44, TOTA = 1235 and DEDU falls by 0.44, while TOTA
    ''' 1234.40 gives REDO 0.40 and DEDU rises by 0.40. Other payment types leave all three concepts
    ''' unchanged.
    ''' </summary>
    Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim p, decimales As Double
            With mCONCEPTOS

                ' A Nothing TipoPago makes Trim throw, which lands in the Catch and skips the
                ' rounding.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even, so 1234.5 becomes 1234 and
                    ' 1235.5 becomes 1236.
                    p = Math.Round(.Item("TOTA").Total, 0)
                    decimales = .Item("TOTA").Total - p
                    ' The subtraction is done in Double, so 1234.56 - 1235 comes out slightly off
                    ' -0.44, and rounding to two places restores the cent value stored in REDO.
                    decimales = Math.Round(decimales, 2)
                    .Item("REDO").Total = decimales
                    .Item("TOTA").Total = p
                    ' TOTA drops by REDO and DEDU rises by the same REDO, so the sum of TOTA and
                    ' DEDU is the same before and after rounding.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the aguinaldo day count is taken from Cap1 only. Cap2 and Cap3 are ignored,
    ''' and an uncaptured concept keeps its prior Total.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Cap1-only rule as DAGU, applied to the PTU day count.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    '@------------------------------------------------------------
    '@ new 02-04-09
    '@------------------------------------------------------------
    Function c_49_PrevisionSocial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Builds concept 49 as the sum of the configured concepts, then splits it into an exempt
        ' part capped by a day-based limit and a taxed remainder.
        Try
            Dim exento, X As Double
            With mCONCEPTOS

                ' Paid days are the worked, vacation, pending and incapacity day totals added
                ' together. The sum is stored in an Integer, so a fractional day total is rounded
                ' to a whole number, with halves going to even.
                Dim diastrab As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total
                ' The cap uses the daily UMA when the concept's AplicaUma is exactly SI, and
                ' otherwise the daily minimum wage, times the paid days. IIf evaluates both
                ' choices before picking one.
                X = CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * diastrab
                ' Decimal.Truncate drops the fraction toward zero, e.g. 103.74 × 7 = 726.18
                ' becomes a cap of 726.
                X = Decimal.Truncate(CDec(X))

                ' Each configured concept's Total is added onto whatever 49 already holds. So 49
                ' must start from its intended base, and this must run once per calculation after
                ' those concepts are computed, because a second call adds them again.
                For Each concepto As Object In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(concepto).Total
                Next

                ' The exempt amount is the smaller of the total and the cap. A total of 900 with a
                ' cap of 726 gives exento 726 and gravado 174, while a total of 500 is fully
                ' exempt with gravado 0.
                exento = IIf(.Item("49").Total <= X, .Item("49").Total, X)

                .Item("EX49").Total = exento
                ' EXEN and PGR1 are running totals across concepts, so these lines add to them
                ' rather than replace them: the exempt share goes to EXEN and the taxed remainder
                ' to PGR1.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                .Item("49").Exento = exento
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PrevisionSocial : " & ex.Message)
        End Try

    End Function
    '@------------------------------------------------------------
    '@ modificado el 26/AGO/15
    '@------------------------------------------------------------
    Function c_DVAC_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When captured, Total is the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero.
        ' Otherwise it comes from the worker's DiasVacaciones, with zero or negative values stored
        ' as 0.
        Try
            With mCONCEPTOS("DVAC")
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
                    If mTRABAJADOR.DiasVacaciones > 0 Then
                        .Total = mTRABAJADOR.DiasVacaciones
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paternity leave days. A captured Cap1 wins; otherwise the days are counted from the
    ''' absences table for this worker within the period window, and the count is also written to
    ''' Cap1.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim p As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim x As New DateTime
                            Dim y As New DateTime
                            ' Parameter value A selects the period's absence cut-off dates as the
                            ' window, and any other value uses the period's own start and end
                            ' dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                x = mPERIODO.FechaCorteInicial
                                y = mPERIODO.FechaCorteFinal
                            Else
                                x = mPERIODO.FechaInicial
                                y = mPERIODO.FechaFinal
                            End If
                            ' If the worker's last movement date falls inside the window, counting
                            ' starts from it, so absences before that movement are excluded.
                            If mTRABAJADOR.FechaUltimoMov >= x And mTRABAJADOR.FechaUltimoMov <= y Then
                                x = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Single quotes in the worker key are doubled so the key stays one
                            ' literal inside the DataTable.Select filter. Both date bounds are
                            ' inclusive, and only rows of type PP match.
                            Dim queryXpremio As String = "(cve146='" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "') and (fha194>='" & Format(x, "dd/MM/yyyy") & "' and fha194<='" & Format(y, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' Each matching absence row counts as one day, so five PP rows in the
                            ' window give 5.
                            p = gdtAUSENTISMOSc.Select(queryXpremio).Length
                            ' The count is written back to Cap1 as well as Total, so later readers
                            ' of Cap1 see the computed value.
                            mCONCEPTOS.Item("DPXP").Cap1 = p
                            mCONCEPTOS.Item("DPXP").Total = p
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Function c_DPEND_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Pending days are copied from Cap1 only when captured; otherwise the existing Total
        ' stands.
        Try
            With mCONCEPTOS.Item("DPEND")
                If .Capturado Then
                    .Total = .Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPEND_DiasPendientes : " & ex.Message)
        End Try

    End Function
    '@------------------------------------------------------------
    '@ sobrescribible
    '@------------------------------------------------------------
    Overridable Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' For worked days, a captured Cap1 is used directly. Otherwise the worker's worked days
        ' are reduced by vacation, incapacity and paternity days, so DICG and DPXP must be
        ' computed before this runs.
        Try
            With mCONCEPTOS.Item("DVIG")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    Dim diastrabajados As Double
                    If mTRABAJADOR.DiasTrabajados = 0 And mTRABAJADOR.DiasIncapacidad = 0 Then
                        diastrabajados = 0
                    Else
                        diastrabajados = mTRABAJADOR.DiasTrabajados
                    End If
                    ' Vacation days come from the worker record, not from the DVAC concept, so a
                    ' captured DVAC value does not change this subtraction.
                    Dim diasvacaciones As Integer = mTRABAJADOR.DiasVacaciones
                    ' The incapacity total is stored in an Integer, so a fractional DICG total is
                    ' rounded to a whole day before it is subtracted.
                    Dim diasincapacidades As Integer = mCONCEPTOS.Item("DICG").Total
                    ' Example: 15 worked, 2 vacation, 3 incapacity and 1 paternity gives 9, while
                    ' 5 worked with 3 vacation and 3 incapacity gives -1.
                    mCONCEPTOS.Item("DVIG").Total = diastrabajados - diasvacaciones - diasincapacidades - mCONCEPTOS.Item("DPXP").Total
                    ' Negative results are clamped to 0, so the -1 case above stores 0.
                    .Total = IIf(.Total > 0, .Total, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajados : " & ex.Message)
        End Try

    End Function
    '@------------------------------------------------------------
    '@ sobrescribible
    '@------------------------------------------------------------
    Overridable Function c_DVIG_DiasTrabajadosContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' In this variant a captured Cap1 wins. Otherwise the worker's worked days are used as is,
        ' with no subtraction of vacation, incapacity or paternity days and no clamp at zero.
        Try
            With mCONCEPTOS.Item("DVIG")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    Dim diastrabajados As Double = 0
                    diastrabajados = mTRABAJADOR.DiasTrabajados

                    .Total = diastrabajados
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & ex.Message)
        End Try
    End Function

#End Region

End Class
