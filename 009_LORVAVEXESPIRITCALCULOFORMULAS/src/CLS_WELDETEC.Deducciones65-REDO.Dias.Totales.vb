' Computes payroll deduction concepts, day counts, the social-welfare exemption split and net-pay
' rounding for one worker and one period. Each result goes into the Total of an item in the
' concepts collection, keyed by concept code, and sometimes into Cap1, Exento or Gravado as well;
' nothing is returned. Most deduction methods copy a captured amount: either Cap1 when the concept
' is flagged Capturado, or the first nonzero of Cap1, Cap2 and Cap3. The day methods depend on
' each other through that shared collection: DVAC and DPXP must hold their totals before DVIG
' subtracts them, and c_49 sums DVIG, DVAC, DPEND and DPXP to size its exempt cap. Each method
' catches its own exceptions and shows the message in a message box, so processing continues with
' whatever totals were already written.
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math

Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO

    ''' <summary>
    ''' When 65 is captured, the total is Cap1, and a zero Cap1 clears it to 0. Otherwise the
    ''' deduction is 20% of a daily base times the period's days, charged only to workers with a
    ''' non-blank Referencia; for a blank one the total is left untouched. Example: a daily base of
    ''' 100 over 15 days gives 100 × 0.2 × 15 = 300.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    ' AplicaUma equal to exactly "SI" selects the UMA daily value; any other text,
                    ' including lowercase "si", falls back to the minimum wage. IIf evaluates both
                    ' arguments before choosing one.
                    Dim wVALOR As Double = IIf(mCONCEPTOS("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        .Item("65").Total = wVALOR * 0.2 * mPERIODO.Dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 65A changes the total: Cap1 when it is nonzero, otherwise 0. An uncaptured
    ''' 65A keeps whatever total it already had.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3, in that order, whatever Capturado says;
    ''' negative values count as nonzero. With all three zero the total is left as it was, not
    ''' reset. Example: Cap1 = 0, Cap2 = 120, Cap3 = 80 gives 120.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other first-nonzero concepts, Cap1 here is a day count priced at the worker's
    ''' daily salary, while Cap2 and Cap3 are taken as ready amounts. Example: Cap1 = 3 with
    ''' SueldoDiario = 250 gives 750; Cap1 = 0 with Cap2 = 400 gives 400.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Cap1 <> 0 THEN
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                elseIf .Item("65C").Cap2 <> 0 THEN
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 THEN
                    .Item("65C").Total = .Item("65C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the total; if all are zero, the previous
    ''' total stays.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as 65B: Cap1 wins over Cap2 and Cap2 over Cap3, and all zeros leave
    ''' the total unchanged.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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

            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero capture field becomes the total; zeros in all three leave it unchanged.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1 'Pago TARJETA DE SALUD
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the total; all zeros leave the previous
    ''' total.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero capture field in the order Cap1, Cap2, Cap3 becomes the total; all zeros
    ''' change nothing.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 65I changes the total: Cap1 when it is nonzero, otherwise 0. If it is not
    ''' captured, the existing total is kept.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 65J changes the total: Cap1 when it is nonzero, otherwise 0; an uncaptured
    ''' 65J keeps its total.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 66 changes the total: Cap1 when it is nonzero, otherwise 0. Uncaptured, the
    ''' total stays as it was.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        .Item("66").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the total; all zeros leave it unchanged.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule: Cap1 wins, then Cap2, then Cap3; all zeros keep the prior total.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero capture field becomes the total; if none is nonzero, the total is left as
    ''' it was.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the adjustment total, whatever its sign;
    ''' all zeros leave the total unchanged.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero capture field in the order Cap1, Cap2, Cap3 becomes the total; all zeros
    ''' change nothing.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the total; zeros in all three keep the
    ''' previous total.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net amount to a whole unit and records the signed difference in REDO and DEDU. It
    ''' must run after TOTA or CHEQ and DEDU are final, because it rewrites them.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The comparison ignores case and surrounding spaces; any other payment type,
                ' including a blank one, rounds CHEQ instead of TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round to zero digits rounds halves to even, so 1234.50 becomes 1234 and
                    ' 1235.50 becomes 1236.
                    Dim wTEMP As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim wREDONDEO As Double = .Item("TOTA").Total - wTEMP
                    ' Rounding the difference to cents removes floating-point residue from the
                    ' subtraction, such as -0.4399999 instead of -0.44.
                    wREDONDEO = Math.Round(wREDONDEO, 2)
                    .Item("REDO").Total = wREDONDEO
                    .Item("TOTA").Total = wTEMP
                    ' Adding the signed rounding to DEDU moves the cents from the net amount into
                    ' deductions. With TOTA = 1234.56, TOTA becomes 1235, REDO = -0.44 and DEDU
                    ' drops by 0.44; with 1234.40, REDO = 0.40 and DEDU grows by 0.40. A second
                    ' call finds a whole amount and adds 0.
                    .Item("DEDU").Total += .Item("REDO").Total

                Else
                    ' Same steps on CHEQ for any non-cash payment; TOTA is not touched in this
                    ' branch.
                    Dim wTEMP As Double = Math.Round(.Item("CHEQ").Total, 0)
                    Dim wREDONDEO As Double = .Item("CHEQ").Total - wTEMP

                    wREDONDEO = Math.Round(wREDONDEO, 2)

                    .Item("REDO").Total = wREDONDEO
                    .Item("CHEQ").Total = wTEMP
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured day count is copied straight from Cap1, zero included; an uncaptured total is not
    ''' touched.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only copy as DAGU, applied to the PTU day count.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the welfare concepts into 49 and splits that sum into an exempt part, capped at one
    ''' daily base per counted day, and a taxable part. The exempt part is also accumulated into
    ''' EXEN and the taxable part into PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim wCONCEPTO As Object
                Dim wEXENTO As Double
                ' The four day totals must already be computed. Assigning the Double sum to
                ' Integer rounds it half-to-even, so a fractional day count becomes whole.
                Dim wDIAS_SON As Integer = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total)
                Dim vTOPE_EXENTO As Double
                ' The daily base is UMA or minimum wage, chosen by concept 49's AplicaUma, and the
                ' fraction of the cap is then dropped: a base of 103.74 over 15 days gives 1556.1,
                ' truncated to 1556.
                vTOPE_EXENTO = CDbl(IIf(mCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * (wDIAS_SON)

                vTOPE_EXENTO = Decimal.Truncate(vTOPE_EXENTO)

                ' Each code listed in ConceptosPrevisionSocial is added onto 49's existing total,
                ' so those concepts must be computed first. Running this method twice counts them
                ' twice, and EXEN and PGR1 are likewise accumulated, not assigned.
                For Each wCONCEPTO In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(wCONCEPTO).Total
                Next

                ' The exempt part is the smaller of the total and the cap. Example: a cap of 1500
                ' and a total of 1800 give 1500 exempt and 300 taxable; a total of 1200 is fully
                ' exempt.
                wEXENTO = IIf(.Item("49").Total <= vTOPE_EXENTO, .Item("49").Total, vTOPE_EXENTO)
                .Item("EX49").Total = wEXENTO
                .Item("EXEN").Total += .Item("EX49").Total
                ' Only the part above the cap reaches PGR1; the same split is stored on 49 as
                ' Exento and Gravado.
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                .Item("49").Exento = wEXENTO
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured DVAC takes Cap1 only when it is nonzero; a captured zero leaves the total
    ''' unchanged. Uncaptured, the worker's DiasVacaciones is used when positive, otherwise the
    ''' total is left as it is. DVIG and c_49 read this total, so this method runs before them.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim wVACA As Integer
                If .Item("DVAC").Capturado Then
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    wVACA = mTRABAJADOR.DiasVacaciones
                    If wVACA > 0 Then
                        .Item("DVAC").Total = wVACA
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When DPXP is captured, Cap1 is copied as it is. Otherwise the days are counted from the
    ''' absence table, and both Cap1 and Total receive the count, so Cap1 afterwards holds a
    ''' computed value rather than a captured one.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim wFILTRO As String
                Dim wDIAS As Integer = 0
                Dim wFECHA_INI As Date
                Dim wFECHA_FIN As Date
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' TipoCorteAusentismo "A" counts absences within the period's cut-off dates;
                    ' any other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wFECHA_INI = mPERIODO.FechaCorteInicial
                        wFECHA_FIN = mPERIODO.FechaCorteFinal
                    Else
                        wFECHA_INI = mPERIODO.FechaInicial
                        wFECHA_FIN = mPERIODO.FechaFinal
                    End If
                    ' A last movement date inside the window moves the start to that date, so
                    ' earlier absences are not counted; a date outside the window leaves it whole.
                    ' Example: a window from the 1st to the 15th with the last movement on the 6th
                    ' counts from the 6th through the 15th.
                    If (mTRABAJADOR.FechaUltimoMov >= wFECHA_INI And mTRABAJADOR.FechaUltimoMov <= wFECHA_FIN) Then
                        wFECHA_INI = mTRABAJADOR.FechaUltimoMov
                    End If
                    'se obtienen los dias a Aplicar sumando cada inasistencia 
                    wFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(wFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(wFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    ' Each matching row of type 'PP' for this worker's key counts as one day. The
                    ' key's single quotes are doubled so the filter expression stays well-formed,
                    ' and the dates are written as dd/MM/yyyy text. No match gives an empty array
                    ' and a count of 0.
                    wDIAS = gdtAUSENTISMOSc.Select(wFILTRO).Length
                    .Item("DPXP").Cap1 = wDIAS
                    .Item("DPXP").Total = wDIAS
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVIG takes Cap1 only when it is nonzero. Otherwise the days start from a fixed 15
    ''' if concept 50 is captured, or from the worker's DiasTrabajados if not, and vacation and
    ''' paternity days are subtracted, so DVAC and DPXP must be computed first. Example: 15 worked
    ''' days, 3 vacation days and 2 paternity days give 10.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' wTRABA is declared outside the Try block so the error message can include the worker's
        ' key.
        Dim wTRABA As CLS_TRABAJADORc
        Try
            wTRABA = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVIG").Capturado Then
                    If .Item("DVIG").Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    End If
                ElseIf .Item("50").Capturado Then
                    .Item("DVIG").Total = 15 - (.Item("DVAC").Total + .Item("DPXP").Total)
                Else
                    .Item("DVIG").Total = wTRABA.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                End If
                ' A negative result is clamped to 0; for example, 15 − (10 + 8) = −3 becomes 0.
                ' The clamp also applies to a negative captured Cap1 and to a total left over from
                ' before.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & wTRABA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
