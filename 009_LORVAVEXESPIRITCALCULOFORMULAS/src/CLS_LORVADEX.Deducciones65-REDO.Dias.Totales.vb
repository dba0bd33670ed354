' Computes the Total of payroll concepts kept in a collection keyed by concept code. Each method
' reads the Cap1, Cap2 and Cap3 values of its own entry and writes that entry's Total back into
' the same collection. Several methods read Totals that others write, so order matters: vacation
' and paternity days come before worked days, worked days come before 65 and the 49 cap, and
' rounding comes after TOTA, CHEQ and DEDU are final. Every method catches its own exceptions,
' shows the message in a MessageBox and keeps any Totals already written.
Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' When 65 is captured, the first nonzero capture wins. Cap1 counts units that are multiplied
    ''' by the DVIG Total, while Cap2 or Cap3 is taken as a fixed amount, and with all three at zero
    ''' the Total is cleared. For example, Cap1 = 4 with DVIG = 6 gives 24. Because DVIG is read
    ''' here, worked days must already be computed.
    ''' </summary>
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("65").Capturado Then
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1 * mCONCEPTOS.Item("DVIG").Total
                            ElseIf mCONCEPTOS.Item("65").Cap2 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap2
                            ElseIf mCONCEPTOS.Item("65").Cap3 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap3
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            ' When 65 is not captured, the daily base is the UMA if AplicaUma is
                            ' exactly "SI" and the minimum wage otherwise. IIf reads both
                            ' parameters either way.
                            Dim lImporte As Double = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If mTRABAJADOR.Referencia.Trim <> "" Then
                                ' .Dias binds to mPERIODO, the innermost With. A base of 100 over
                                ' 15 period days gives 100 × 0.2 × 15 = 300. A blank or all-space
                                ' Referencia leaves the Total as it was.
                                mCONCEPTOS.Item("65").Total = lImporte * 0.2 * .Dias
                            End If
                        End If
                    End With 'mPERIODO
                End With 'mTRABAJADOR
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 65A is touched: its Total becomes Cap1, or zero when Cap1 is zero. When 65A
    ''' is not captured, the Total keeps whatever value it already had.
    ''' </summary>
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0

                    End If
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the Total, without checking Capturado. For
    ''' example, Cap1 = 0 with Cap2 = 120 gives 120. When all three are zero nothing is written, so
    ''' an earlier Total survives.
    ''' </summary>
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Here Cap1 is a count multiplied by the worker's SueldoDiario, so Cap1 = 2 with a daily
    ''' salary of 300 yields 600, while Cap2 or Cap3 is used as a plain amount. Being Overridable, a
    ''' derived calculator may replace this rule.
    ''' </summary>
    Overridable Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65C").Cap1 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario
                    ElseIf mCONCEPTOS.Item("65C").Cap2 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap2
                    ElseIf mCONCEPTOS.Item("65C").Cap3 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap3
                    End If
                End With  'mTRABAJADOR
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule as 65B, applied to the 65D entry; all-zero captures leave
    ''' the Total alone.
    ''' </summary>
    Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 65E uses the first-nonzero capture rule, so Cap1 = 0, Cap2 = 0, Cap3 = 75 gives 75.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 65F follows the same first-nonzero rule, with no dependency on other concepts.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 65G takes Cap1, then Cap2, then Cap3, stopping at the first nonzero value.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 65H uses the same first-nonzero rule; Capturado is not consulted.
    ''' </summary>
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only rule as 65A: Cap1, or zero when captured, and untouched when not
    ''' captured.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0

                    End If
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 65J repeats the captured-only Cap1 rule, so a captured Cap1 of zero clears the Total.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0

                    End If
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 uses the captured-only Cap1 rule; the annual and balance collections play no part
    ''' in the result.
    ''' </summary>
    Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        .Item("66").Total = 0
                    End If
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 66A takes the first nonzero capture as its Total.
    ''' </summary>
    Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 66B follows the first-nonzero capture rule.
    ''' </summary>
    Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 66C follows the first-nonzero capture rule.
    ''' </summary>
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 66D follows the first-nonzero capture rule; a prior Total survives all-zero captures.
    ''' </summary>
    Function d_66D_BAZAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66D").Cap1 <> 0 Then
                    .Item("66D").Total = .Item("66D").Cap1
                ElseIf .Item("66D").Cap2 <> 0 Then
                    .Item("66D").Total = .Item("66D").Cap2
                ElseIf .Item("66D").Cap3 <> 0 Then
                    .Item("66D").Total = .Item("66D").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_66D_BAZAR_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' 67 follows the first-nonzero capture rule even though it sits among deductions, so all-zero
    ''' captures keep the Total from earlier steps.
    ''' </summary>
    Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 68 takes the first nonzero of its three captures.
    ''' </summary>
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 69 takes the first nonzero of its three captures.
    ''' </summary>
    Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net payable to whole units and books the difference as REDO: TOTA is rounded for
    ''' cash payments and CHEQ for everything else. Math.Round uses banker's rounding by default, so
    ''' 1234.50 becomes 1234 while 1235.50 becomes 1236.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Trim and UCase let padding and letter case pass, so " Efectivo " counts as cash.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim mTOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' With TOTA = 1234.56, mTOTA is 1235 and the difference is -0.44. The next
                    ' rounding to two decimals strips floating-point residue left by the
                    ' subtraction.
                    Dim mREDO As Double = .Item("TOTA").Total - mTOTA
                    mREDO = Math.Round(mREDO, 2)
                    .Item("REDO").Total = mREDO
                    .Item("TOTA").Total = mTOTA
                    ' REDO is added to DEDU, so a negative REDO lowers DEDU by that amount. A
                    ' second run finds TOTA already whole, sets REDO to 0 and leaves DEDU
                    ' unchanged.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' Mirrors the cash path on CHEQ, so 980.25 becomes 980 with a REDO of 0.25.
                    Dim mCHEQ As Double = Math.Round(.Item("CHEQ").Total, 0)
                    Dim mREDO As Double = .Item("CHEQ").Total - mCHEQ
                    mREDO = Math.Round(mREDO, 2)
                    .Item("REDO").Total = mREDO
                    .Item("CHEQ").Total = mCHEQ
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CALCULOS"
    ''' <summary>
    ''' Only a captured DAGU gets its Total from Cap1. Otherwise the Total is left as it was.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DPTU uses the same captured-only Cap1 copy as DAGU, with no zero check.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the Totals of every code listed in gPARAMS02.ConceptosPrevisionSocial onto 49's
    ''' existing Total. It then splits the result into an exempt part, capped at a daily base times
    ''' counted days, and a taxed remainder. Every step adds, so running this twice on one
    ''' collection counts the sums twice.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExedente As Double
                Dim cPrev
                ' The cap's days add DVIG, DVAC, DPEND and DPXP, so those Totals must already be
                ' set. The sum is held as an Integer.
                Dim DiasBase As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total
                Dim parTopePrevision As Double = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasBase
                ' Decimal.Truncate drops any fraction, so a cap of 1507.8 becomes 1507.
                parTopePrevision = Decimal.Truncate(parTopePrevision)
                For Each cPrev In gPARAMS02.ConceptosPrevisionSocial
                    ' The sum accumulates onto whatever 49 already held, not onto zero.
                    .Item("49").Total += .Item(cPrev).Total
                Next
                ' The exempt amount is the smaller of total and cap. With a base of 100 and 15
                ' days the cap is 1500, so a total of 1800 splits into 1500 exempt and 300 taxed,
                ' while 1200 stays fully exempt.
                mExedente = IIf(.Item("49").Total <= parTopePrevision, .Item("49").Total, parTopePrevision)
                .Item("EX49").Total = mExedente
                'incrementar el campo de total de exedente de Sueldo. Art. 7-XIV
                .Item("EXEN").Total += .Item("EX49").Total
                ' Only the amount above the cap goes to PGR1, and it is zero when the total fits
                ' under the cap.
                .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)
                .Item("49").Exento = mExedente
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured DVAC with a nonzero Cap1 takes Cap1. A captured zero, or an uncaptured worker
    ''' with no vacation days, leaves the Total untouched; otherwise the worker's DiasVacaciones is
    ''' used. Worked days and the 49 cap read this Total.
    ''' </summary>
    Overridable Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lDiasVac As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        lDiasVac = mTRABAJADOR.DiasVacaciones
                        If lDiasVac > 0 Then
                            .Item("DVAC").Total = lDiasVac
                        End If
                    End If
                End With 'mCONCEPTOS
            End With  'mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured DPXP copies Cap1. Otherwise paternity days are counted from the absence table,
    ''' one per matching row. The window is the cut-off dates when TipoCorteAusentismo is "A" and
    ''' the period dates otherwise, and the count is written to both Cap1 and Total.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iDiasPerPaternidad As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim dw1 As DateTime
                            Dim dw2 As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dw1 = .FechaCorteInicial
                                dw2 = .FechaCorteFinal
                            Else
                                dw1 = .FechaInicial
                                dw2 = .FechaFinal
                            End If
                            'Ajuste si tiene movimiento de alta o reingreso
                            If mTRABAJADOR.FechaUltimoMov >= dw1 And mTRABAJADOR.FechaUltimoMov <= dw2 Then
                                dw1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The filter matches the worker key, an inclusive date range written
                            ' day/month/year into the DataTable.Select expression, and tipo PP.
                            Dim sel As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dw1, "dd/MM/yyyy") & "'" _
                                                & " and fha194<='" & Format(dw2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' The number of rows returned is the day count, so two PP rows inside
                            ' the window give 2.
                            iDiasPerPaternidad = gdtAUSENTISMOSc.Select(sel).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = iDiasPerPaternidad
                            mCONCEPTOS.Item("DPXP").Total = iDiasPerPaternidad
                        End If
                    End With  'mPERIODO
                End With 'mCONCEPTOS
            End With  'mTRABAJADOR
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVIG with a nonzero Cap1 takes Cap1, and a captured zero keeps the prior Total.
    ''' Otherwise the Total is days worked minus vacation and paternity days, for example 15 - (3 +
    ''' 2) = 10, so DVAC and DPXP must be computed first.
    ''' </summary>
    Overridable Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside Try so the Catch message can name the worker's Clave.
        Dim T As CLS_TRABAJADORc
        Try
            T = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVIG").Capturado Then
                    If .Item("DVIG").Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    End If
                Else
                    .Item("DVIG").Total = T.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                End If
            End With  'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

End Class
