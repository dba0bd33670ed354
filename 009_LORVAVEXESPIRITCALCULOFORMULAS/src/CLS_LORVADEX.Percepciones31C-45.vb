' Computes a group of payroll perception concepts for one worker in one period, each method
' reading and writing items of a concept collection keyed by code. Entered amounts (Capturado with
' Cap1 to Cap3) replace the calculated ones, and each concept's Total is then split into Exento
' and Gravado. Running aggregates PGR1, PERC, PSGR and EXEN, and the EX42, EX44 and EX49 items,
' are increased with +=, so they must be reset before a run and each method called once.
' Calculated amounts rely on the global parameters gPARAMS02, the absence table gdtFALTAS, annual
' accumulations and day-count items such as DVIG that must already hold this period's values.
' Errors are shown in a message box and not rethrown, so a failing method leaves whatever it had
' already written.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' When 31C was entered, Cap1 becomes its Total; otherwise Total keeps the value already in the
    ''' collection, and that value is still added to PGR1 and counted as fully taxable.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If
                ' PGR1 is incremented, not assigned, so calling this twice in one run without
                ' resetting PGR1 would add the amount twice.
                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0 'Para que pase a impuestos 
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only copies an entered Cap1 into Total; unlike its neighbours it adds nothing to PGR1 and
    ''' does not touch Exento or Gravado, so those keep their earlier values.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 31C: an entered Cap1 becomes Total, and the whole Total is added to PGR1 and
    ''' counted as taxable.
    ''' </summary>
    Public Function p_34_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("34").Capturado Then
                    .Item("34").Total = .Item("34").Cap1
                End If
                .Item("PGR1").Total += .Item("34").Total
                .Item("34").Exento = 0 'Para que pase a impuestos 
                .Item("34").Gravado = .Item("34").Total - .Item("34").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_34_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 31C for concept 35: entered Cap1 or the existing Total is added to PGR1 and
    ''' counted as fully taxable.
    ''' </summary>
    Public Function p_35_MANUNTENCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("35").Capturado Then
                    .Item("35").Total = .Item("35").Cap1
                End If
                .Item("PGR1").Total += .Item("35").Total
                .Item("35").Exento = 0 'Para que pase a impuestos 
                .Item("35").Gravado = .Item("35").Total - .Item("35").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_35_MANUNTENCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality bonus: an entered amount wins; otherwise a rate from gPARAMS02 is applied to
    ''' either day counts or pay amounts, reduced by 0.5, and cancelled for workers whose daily
    ''' salary is below a threshold.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim cPERIODO As CLS_PERIODO = mPERIODO

                ' Quotes in the worker key are doubled so the DataTable filter expression stays
                ' well-formed; rows must match the worker, fall between the cut-off dates written
                ' as dd/MM/yyyy, and have tipo F or S.
                Dim xStr As String = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                                            "(fha194>='" & Format(cPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " &
                                                            "fha194<='" & Format(cPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                Dim NumFaltas As Double = gdtFALTAS.Select(xStr).Length()
                Dim xSueldoMinimoTope As Double = 0
                ' An entered amount takes the first nonzero of Cap1, Cap2, Cap3; if all three are
                ' zero, Total is left as it was.
                If .Item("40").Capturado Then
                    If .Item("40").Cap1 <> 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    End If
                Else
                    ' Threshold is the daily UMA when AplicaUma is "SI", otherwise
                    ' SalarioMinimoDf, times 0.2 and divided by 0.0833. Example: a base of 100
                    ' gives 20 / 0.0833, about 240.1.
                    xSueldoMinimoTope = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 0.2 / 0.0833
                    ' Workers whose type starts with "S" use the Sc and Sp parameters, all others
                    ' Cc and Cp; within each pair the first nonzero one is used, and if both are
                    ' zero Total is left unchanged.
                    If Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        If gPARAMS02.PremioPuntualidadSc <> 0 Then
                            ' Day-based variant: the DVIG, DVAC, DPEND and DPXP totals are summed
                            ' and multiplied by the rate. Example: 15 days at a rate of 20 gives
                            ' 300, and the next line makes it 299.5.
                            .Item("40").Total = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total) * gPARAMS02.PremioPuntualidadSc
                            .Item("40").Total = .Item("40").Total - 0.5
                        ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                            ' Amount-based variant: the totals of concepts 01, 02P, 05 and 20 are
                            ' multiplied by the rate, then 0.5 is subtracted as in the other
                            ' branches.
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                            .Item("40").Total = .Item("40").Total - 0.5
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadCc <> 0 Then
                            .Item("40").Total = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total) * gPARAMS02.PremioPuntualidadCc
                            .Item("40").Total = .Item("40").Total - 0.5
                        ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                            .Item("40").Total = .Item("40").Total - 0.5

                        End If
                    End If
                    ' This check runs after the amount is computed and overrides it. Example: with
                    ' the threshold of about 240.1 above, a daily salary of 200 sets the bonus to
                    ' 0, while 250 keeps it.
                    If cTRABAJADOR.SueldoDiario < xSueldoMinimoTope Then
                        .Item("40").Total = 0
                    End If
                End If

                ' Both PGR1 and PERC are increased by the final amount, including the case where
                ' an entered value was used.
                .Item("PGR1").Total += .Item("40").Total
                .Item("PERC").Total += .Item("40").Total
                .Item("40").Exento = 0 'Para que pase a impuestos 
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus: an entered amount wins; otherwise any absence in the cut-off range cancels
    ''' it, and the amount is either a fixed parameter prorated by days or a rate applied to pay
    ''' amounts.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim cPERIODO As CLS_PERIODO = mPERIODO

                ' Same filter as the punctuality bonus: this worker's absence rows of tipo F or S
                ' between the period's cut-off dates, with quotes in the key doubled.
                Dim xStr As String = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                                                    "(fha194>='" & Format(cPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " &
                                                                    "fha194<='" & Format(cPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                ' The number of matching rows is the absence count; a single row is enough to
                ' cancel the bonus below.
                Dim NumFaltas As Double = gdtFALTAS.Select(xStr).Length()

                If .Item("41").Capturado Then
                    If .Item("41").Cap1 <> 0 Then
                        .Item("41").Total = .Item("41").Cap1
                    ElseIf .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                    ElseIf .Item("41").Cap3 <> 0 Then
                        .Item("41").Total = .Item("41").Cap3
                    End If
                Else
                    ' Example: one F row between the cut-off dates makes Total 0 even when the
                    ' rate parameters are nonzero.
                    If NumFaltas >= 1 Then
                        .Item("41").Total = 0
                    Else
                        Dim xSueldoMinimoTope As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' For "S" workers a nonzero Sc is a fixed amount and Sp is a rate over
                        ' concepts 01, 02P, 05 and 20; other workers use Cc and Cp the same way.
                        ' If both of a pair are zero, Total keeps its earlier value.
                        If Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            If gPARAMS02.PremioAsistenciaSc <> 0 Then 'Sindicalizado Confianza
                                .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                ' Example: concepts 01, 02P, 05 and 20 summing to 4000 with Sp of
                                ' 0.1 gives 400; this result is not prorated below.
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaCc <> 0 Then  'No Sindicalizado confianza
                                .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If
                        ' Proration runs only when the worker's branch chose its fixed amount Sc
                        ' or Cc. Example: fixed 300, Dias 15, 12 days counted
                        ' gives 300 / 15 * 12 = 240.
                        If (Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And gPARAMS02.PremioAsistenciaSc <> 0) Or (Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" And gPARAMS02.PremioAsistenciaCc <> 0) Then ' proporcional
                            .Item("41").Total = .Item("41").Total / cPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        End If
                    End If
                End If

                ' Added to both PGR1 and PERC, and counted as fully taxable below.
                .Item("PGR1").Total += .Item("41").Total
                .Item("PERC").Total += .Item("41").Total

                .Item("41").Exento = 0 'Para que pase a impuestos 
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund: computes the contribution, caps it by a fund ceiling and splits it into exempt
    ''' and taxable parts using an exempt ceiling reduced by this month's accumulated exempt amount,
    ''' then mirrors the amount into concepts 54A and 54.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' The two bases are chosen differently: the fund ceiling follows AplicaUma = "SI",
                ' while the exempt ceiling follows the Exento_UMA property, so they can use
                ' different bases.
                Dim xExento_UMA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim xBase As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Fund ceiling is base times 30 times 10 times 0.13, halved. Example: base 100
                ' gives 3900, halved to 1950.
                Dim xTopeFA As Double = xExento_UMA * 30 * 10 * 0.13
                xTopeFA = xTopeFA / 2
                ' Exempt ceiling uses the same product without halving, minus EX42 already
                ' accumulated this month, and is never below zero. Example: 3900 - 1000 gives
                ' 2900; an accumulation of 4000 gives 0.
                Dim xTopeExento As Double = xBase * 30 * 10 * 0.13
                xTopeExento -= cANUALES.Item("EX42").AcumuladoMensual
                xTopeExento = IIf(xTopeExento <= 0, 0, xTopeExento)
                Dim xDias = .Dias
                ' Active days are the DVIG, DVAC and DPXP totals; DPEND is not included here,
                ' unlike the punctuality bonus.
                Dim xPeriodosActivos As Double = cCONCEPTOS.Item("DVIG").Total + cCONCEPTOS.Item("DVAC").Total + cCONCEPTOS.Item("DPXP").Total
                Dim xAplicado As Double
                Dim xValor As Double
                If cCONCEPTOS.Item("42").Capturado Then 'Si fue capturado se aplica directamente o de lo contrario se va calcular
                    cCONCEPTOS.Item("42").Total = cCONCEPTOS.Item("42").Cap1
                    xValor = cCONCEPTOS.Item("42").Total
                    ' An entered amount is not capped by the fund ceiling; only its exempt part is
                    ' limited by the exempt ceiling.
                    If xValor > xTopeExento Then
                        cCONCEPTOS.Item("42").Exento = xTopeExento
                    Else
                        cCONCEPTOS.Item("42").Exento = xValor
                    End If
                Else
                    ' Only types that trim to exactly "SA" or "SB" use FondoAhorroSp; every other
                    ' type uses FondoAhorroCp.
                    If cTRABAJADOR.TipoTrabajador.Trim = "SA" Or cTRABAJADOR.TipoTrabajador.Trim = "SB" Then '200905
                        xAplicado = gPARAMS02.FondoAhorroSp
                    Else
                        xAplicado = gPARAMS02.FondoAhorroCp
                    End If
                    ' Example: daily salary 500, 15 active days and a rate of 0.13 give 975.
                    xValor = cTRABAJADOR.SueldoDiario * xPeriodosActivos * xAplicado
                    Dim xValorDes As Double
                    Dim xValorBon As Double

                    ' The concept 05 amount is added at the same rate when it is zero or positive,
                    ' so a negative 05 is ignored. Example: 05 of 200 adds 26, taking 975 to 1001.
                    If cCONCEPTOS.Item("05").Total >= 0 Then
                        xValorDes = cCONCEPTOS.Item("05").Total * xAplicado
                    End If

                    ' Concept 14 adds at the same rate whenever it is nonzero, including negative
                    ' values.
                    If cCONCEPTOS.Item("14").Total <> 0 Then
                        xValorBon = cCONCEPTOS.Item("14").Total * xAplicado
                    End If

                    xValor += xValorDes
                    xValor += xValorBon


                    ' Example: 1001 is under the 1950 fund ceiling and stays; 2500 would be cut to
                    ' 1950.
                    If xValor > xTopeFA Then
                        xValor = xTopeFA
                    End If

                    ' Exempt part is the smaller of the amount and the exempt ceiling. Example:
                    ' min(1001, 2900) = 1001, so nothing is taxable.
                    If xValor > xTopeExento Then
                        cCONCEPTOS.Item("42").Exento = xTopeExento
                    Else
                        cCONCEPTOS.Item("42").Exento = xValor
                    End If
                End If
                ' The same amount is written to 54A and 54, the keys under which the fund refund
                ' methods read balances from the saldos collection.
                cCONCEPTOS.Item("42").Total = xValor
                cCONCEPTOS.Item("54A").Total = xValor
                cCONCEPTOS.Item("54").Total = xValor
                cCONCEPTOS.Item("EX42").Total = cCONCEPTOS.Item("42").Exento
                ' Only the taxable part, Total minus the exempt amount, is added to PSGR.
                cCONCEPTOS.Item("PSGR").Total += cCONCEPTOS.Item("42").Total - cCONCEPTOS.Item("EX42").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1 to Cap3 without checking Capturado; if all are zero, Total
    ''' keeps its earlier value and is still added to PGR1 and counted as fully taxable.
    ''' </summary>
    Public Function p_42A_FONDO_AHORRO_DIC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("42A").Cap1 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap1
                ElseIf .Item("42A").Cap2 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap2
                ElseIf .Item("42A").Cap3 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap3
                End If
                .Item("PGR1").Total += .Item("42A").Total
                .Item("42A").Exento = 0
                .Item("42A").Gravado = .Item("42A").Total - .Item("42A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_FONDO_AHORRO_DIC_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Interest on the savings fund: only entered amounts set Total, with zero when all three are
    ''' zero; uncaptured Total is left unchanged.
    ''' </summary>
    Public Function p_42B_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42B")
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
                ' Both parts are zeroed, so this concept contributes to neither the exempt nor the
                ' taxable split, and no aggregate is increased.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42B_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings box: when entered, Total is the first nonzero of Cap1 to Cap3, or 0; otherwise the
    ''' existing Total is used. The whole amount is exempt.
    ''' </summary>
    Public Function p_43_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    If .Item("43").Cap1 <> 0 Then
                        .Item("43").Total = .Item("43").Cap1
                    ElseIf .Item("43").Cap2 <> 0 Then
                        .Item("43").Total = .Item("43").Cap2
                    ElseIf .Item("43").Cap3 <> 0 Then
                        .Item("43").Total = .Item("43").Cap3
                    Else
                        .Item("43").Total = 0
                    End If
                End If
                ' EX43 is assigned, but EXEN accumulates with +=, so running this twice without
                ' resetting EXEN would add the amount twice.
                .Item("EX43").Total = .Item("43").Total
                .Item("EXEN").Total += .Item("EX43").Total
                .Item("43").Exento = .Item("43").Total
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works on the same 42A item as the December savings fund method; whichever of the two runs
    ''' later decides its Exento and Gravado, since this one sets both to 0.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ' Zeroing both parts means a 42A total counted as taxable by the December method
                ' would have that split cleared if this method runs afterwards.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker's savings fund refund: an entered amount wins; otherwise Total is the balance stored
    ''' under key 54 in the saldos collection, if that item exists.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                Else
                    ' When no 54 balance exists, Total is left as it was rather than set to zero.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                ' The refund is wholly exempt, so Gravado is always 0 here.
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' EX44 is assigned here, while the employer refund adds to it, so this method must
                ' run before that one or the employer's exempt part is overwritten.
                mCONCEPTOS.Item("EX44").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employer's savings fund refund: same rules as the worker refund, but reading the 54A
    ''' balance.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                  , ByVal mPERIODO As CLS_PERIODO _
                                                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                Else
                    ' As with the worker refund, a missing 54A balance leaves Total unchanged.
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' Adds to the EX44 value set by the worker refund. Example: 3000 from the worker
                ' and 2500 here leave EX44 at 5500.
                mCONCEPTOS.Item("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers: an entered amount is used whole as exempt; otherwise the amount is
    ''' calculated only at month end from days counted for the month, with an annual cap and a
    ''' monthly exempt cap.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim xPERIODO05 As CLS_PERIODO = CLS_PERIODO.GetPeriodoByFecha(.TipoNomina, .FechaInicial.AddDays(-1))
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim xAnual As Double
                Dim xMensualTope As Double
                Dim xApliFaltas As Double = 0

                Dim xValor As Double
                Dim xExento As Double


                ' As in the savings fund, the annual cap follows AplicaUma = "SI" while the
                ' monthly exempt cap follows Exento_UMA.
                Dim xExento_UMA As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim xBase As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Annual cap is base times 15.2, rounded by Math.Round, which rounds halves to
                ' even by default, then by Redondea. Example: base 100 gives 1520.
                xAnual = xExento_UMA * 15.2
                xAnual = Math.Round(xAnual)
                xAnual = Redondea(xAnual)

                ' Monthly exempt cap is base times 30 minus EX49 already accumulated this month,
                ' floored at zero. Example: 3000 - 1200 gives 1800.
                xMensualTope = xBase * 30
                xMensualTope -= cANUALES.Item("EX49").AcumuladoMensual

                xMensualTope = IIf(xMensualTope <= 0, 0, xMensualTope)

                xMensualTope = Redondea(xMensualTope)

                ' An entered Cap1 is used after Redondea and treated as fully exempt; neither cap
                ' applies to it.
                If cCONCEPTOS.Item("45").Capturado Then
                    xValor = cCONCEPTOS.Item("45").Cap1
                    xValor = Redondea(xValor)
                    xExento = xValor
                Else
                    ' Outside month end and without an entered amount, xValor stays 0, so the
                    ' final block writes nothing and the 45 and 49 items keep their earlier
                    ' values.
                    If .IsMesFin Then 'Para meses de 30 dias entonces aplican faltas xq se paga los dias 31 30 29 28 27 ....

                        cTRABAJADOR.GetAusentismos()

                        ' Days for the month add this period's totals to the month's accumulated
                        ' values for DVIG, DPEND, DINCAP, DVAC and DPXP.
                        xApliFaltas = cCONCEPTOS.Item("DVIG").Total + cANUALES.Item("DVIG").AcumuladoMensual _
                                    + cCONCEPTOS.Item("DPEND").Total + cANUALES.Item("DPEND").AcumuladoMensual _
                                    + cCONCEPTOS.Item("DINCAP").Total + cANUALES.Item("DINCAP").AcumuladoMensual

                        xApliFaltas += cCONCEPTOS.Item("DVAC").Total + cANUALES.Item("DVAC").AcumuladoMensual _
                                    + cCONCEPTOS.Item("DPXP").Total + cANUALES.Item("DPXP").AcumuladoMensual

                        Dim xAplicado As Double
                        ' The default amount is ValesDespensaSc for category "S" and
                        ' ValesDespensaCc for all others; it is used only by the last branch
                        ' below.
                        If cTRABAJADOR.CategoriaFactor = "S" Then
                            xAplicado = gPARAMS02.ValesDespensaSc
                        Else
                            xAplicado = gPARAMS02.ValesDespensaCc
                        End If


                        ' The month length comes from the period's start date, so a period
                        ' starting in February uses 28 or 29 days.
                        Dim xDiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        ' Counted days are kept between 0 and the month length. Example: 33 days
                        ' in a 31-day month become 31.
                        If xApliFaltas < 0 Then xApliFaltas = 0
                        If xApliFaltas > xDiasMes Then xApliFaltas = xDiasMes
                        ' Branches are tried in order, so a position key check wins over a worker
                        ' type. Example: a 525 worker whose type is CA gets 1150, not 1500. The
                        ' 0101 amount of 100 is not prorated.
                        If cTRABAJADOR.ClavePuesto.Trim = "0101" Then 'Director general
                            xValor = 100
                        ElseIf cTRABAJADOR.ClavePuesto.Trim = "525" Then 'Asesor
                            xValor = 1150 / xDiasMes * xApliFaltas
                        ElseIf cTRABAJADOR.ClavePuesto.Trim = "512" And mPERIODO.IsMesFin Then 'Auditor
                            xValor = cTRABAJADOR.SueldoDiario * xDiasMes * 0.1
                        ElseIf cTRABAJADOR.TipoTrabajador.Trim = "CA" Then 'SUBDIRECTOR
                            xValor = 1500 / xDiasMes * xApliFaltas
                        ElseIf cTRABAJADOR.TipoTrabajador.Trim = "CB" Then 'ASESOR ADSCRITO
                            xValor = 1200 / xDiasMes * xApliFaltas
                        ElseIf cTRABAJADOR.TipoTrabajador.Trim = "CBD" Then 'CATEGORIA ASESOR DE MOMIMIENTO
                            xValor = 900 / xDiasMes * xApliFaltas
                        ElseIf cTRABAJADOR.TipoTrabajador.Trim = "CD" Then 'DELEGADOS ESPECIALES
                            xValor = 900 / xDiasMes * xApliFaltas
                        ElseIf cTRABAJADOR.TipoTrabajador.Trim = "CDB" Then 'DELEGADOS ESPECIALES
                            xValor = 1200 / xDiasMes * xApliFaltas
                        ElseIf cTRABAJADOR.TipoTrabajador.Trim = "CC" Then 'CC
                            xValor = 900 / xDiasMes * xApliFaltas
                        Else
                            ' Example: an amount of 1200, a 31-day month and 25 days counted give
                            ' 1200 / 31 * 25, about 967.74, before Redondea.
                            xValor = xAplicado / xDiasMes * xApliFaltas '200905

                        End If

                        xValor = Redondea(xValor)

                        ' Example: with an annual cap of 1520, a computed 1800 is cut to 1520.
                        If xValor > xAnual Then
                            xValor = xAnual
                        End If

                        ' Exempt part is the smaller of the amount and the monthly cap. Example:
                        ' 967.74 under a cap of 1800 is fully exempt.
                        If xValor > xMensualTope Then
                            xExento = xMensualTope
                        Else
                            xExento = xValor
                        End If
                    End If
                End If


                ' Items are written only for a positive amount, so a zero or negative result
                ' leaves 45, 49 and EX49 unchanged.
                If xValor > 0 Then
                    cCONCEPTOS.Item("45").Total = xValor
                    cCONCEPTOS.Item("45").Exento = xExento
                    ' Concept 49 receives only the exempt amount, as both its Total and Exento.
                    cCONCEPTOS.Item("49").Total = xExento
                    cCONCEPTOS.Item("49").Exento = xExento

                    cCONCEPTOS.Item("EX49").Total = xExento
                    ' Only the taxable part of 45, its Total minus its Exento, is added to PSGR.
                    cCONCEPTOS.Item("PSGR").Total += cCONCEPTOS.Item("45").Total - cCONCEPTOS.Item("45").Exento
                End If
            End With
        Catch ex As Exception
            ' The message includes the worker key so the failing worker can be found.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
