' Fills in payroll concept totals for one worker and period, working only by side effect on the
' concept collection passed in. Each method reads the captured values Cap1, Cap2 and Cap3, or
' worker and period data, and writes the Total of one concept (and sometimes Cap1, Exento or
' Gravado), returning nothing. Several methods read totals written by others, so call order
' matters: c_DVIG reads DVAC and DPXP, c_49 reads DVIG, DVAC, DPEND and DPXP, c_DINC subtracts
' from DVIG, and d_REDO moves cents between TOTA or CHEQ and DEDU. Day counts for DPXP and DAUS
' come from counting rows in the shared tables gdtAUSENTISMOSc and gdtFALTAS, filtered by worker
' key and a date window. Every method catches any exception, shows it in a message box and
' returns, so any writes made before the failure are kept.
Imports System.Math
Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO


#Region " PREVISIONES OPERATIVAS"

#Region " PLANT "

    ''' <summary>
    ''' Cap1 is treated as a day count and priced at the worker's daily wage, while Cap2 and Cap3
    ''' are taken as ready amounts. The first nonzero of Cap1, Cap2 and Cap3 wins, so Cap1 = 2 with
    ''' SueldoDiario = 350 gives Total 700 even if Cap2 is also filled. When all three are zero,
    ''' Total is not touched and keeps whatever it held before the call.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into Total as an amount, without the wage
    ''' multiplication used for 65C. For example, Cap1 = 0, Cap2 = 150 and Cap3 = 80 give 150. When
    ''' all three are zero, Total is left as it was.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Uses the same first-nonzero precedence as 65D, applied to 65E. When all three values are
    ''' zero, the previous Total survives.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Uses the same Cap1, then Cap2, then Cap3 precedence for 65F. A later value is ignored
    ''' whenever an earlier one is nonzero.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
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
    ''' Uses the same first-nonzero rule for 65G, with no scaling of the captured amount.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Uses the same first-nonzero rule for 65H. When all three values are zero, Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

#End Region

#Region " OFICINAS "

    ''' <summary>
    ''' Runs only for a captured 65I. In that case Cap1 becomes Total, and a zero Cap1 explicitly
    ''' resets Total to 0, so no earlier amount carries over. Cap2 and Cap3 are ignored here, and an
    ''' uncaptured 65I keeps its previous Total.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' Uses the same captured-only rule as 65I for 65J: Cap1, or 0 when Cap1 is zero. Nothing
    ''' changes when 65J is not captured.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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

#End Region

#Region " OFICINAS MERIDA "

    ''' <summary>
    ''' Uses the same captured-only rule for concept 66. mANUALES and mSALDOS play no part in the
    ''' result.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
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


#End Region

#Region " PREVISIONES ADMINISTRACION "

    ''' <summary>
    ''' Uses the first-nonzero precedence of Cap1, Cap2, Cap3 for 66A. When all three are zero,
    ''' Total is left as it was.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Uses the same first-nonzero precedence for 66B.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Uses the same first-nonzero precedence for 66C, copying the amount unscaled.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

#End Region

#Region " FENNOTEC "

    ''' <summary>
    ''' Uses the same first-nonzero precedence for 67, taken as a plain amount. When all three are
    ''' zero, Total is left untouched.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' Uses the same first-nonzero precedence for 68.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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


    '************************
    '  OTROS DESCUENTOS   *
    '************************

    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Uses the same first-nonzero precedence for 69. When all three are zero, Total keeps its
        ' previous value.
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

#End Region

#Region " previsiones totales "

    ''' <summary>
    ''' Rounds the net pay to whole units and books the difference as the REDO concept. For cash
    ''' payers (TipoPago trimmed and uppercased equals "EFECTIVO") TOTA is rounded, and any other
    ''' payment type rounds CHEQ instead. Example: TOTA 1234.56 rounds to 1235, REDO = round(1234.56
    ''' - 1235, 2) = -0.44, TOTA becomes 1235 and DEDU drops by 0.44. TOTA 1234.40 gives REDO 0.40,
    ''' and DEDU rises by 0.40. Math.Round uses banker's rounding here, so 1234.5 becomes 1234.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mNeto As Double
            Dim mRedondeo As Double
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    ' The whole-number amount is kept in a local before TOTA is overwritten, so
                    ' the difference can still be taken from the unrounded value.
                    mNeto = Math.Round(.Item("TOTA").Total, 0)
                    mRedondeo = .Item("TOTA").Total - mNeto
                    ' Rounding to two places strips floating-point noise from the subtraction, for
                    ' example turning -0.4399999 into -0.44.
                    mRedondeo = Math.Round(mRedondeo, 2)
                    .Item("REDO").Total = mRedondeo
                    .Item("TOTA").Total = mNeto
                    ' DEDU grows by the signed REDO, so it shrinks when the net was rounded up. A
                    ' second call finds TOTA already whole and adds 0.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' This is the non-cash branch. It does the identical arithmetic on CHEQ and
                    ' leaves TOTA untouched.
                    mNeto = Math.Round(.Item("CHEQ").Total, 0)
                    mRedondeo = .Item("CHEQ").Total - mNeto
                    mRedondeo = Math.Round(mRedondeo, 2)
                    .Item("REDO").Total = mRedondeo
                    .Item("CHEQ").Total = mNeto
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " percepciones Condicionadas previsiones sociales "

    ''' <summary>
    ''' For a captured DAGU, Cap1 is copied to Total even when it is zero. Otherwise Total is left
    ''' alone.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Uses the same captured-only copy of Cap1 for DPTU, zero included.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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


#End Region

#Region "   PROVISIONES "

#Region " PREVISION SOCIAL "

    ''' <summary>
    ''' Adds the concepts listed in gPARAMS02.ConceptosPrevisionSocial into 49 and splits the sum
    ''' into two parts. The exempt part is capped at a daily limit times a day count, and the rest
    ''' is taxable. The day count is DVIG + DVAC + DPEND + DPXP as they stand at call time, so those
    ''' concepts must be filled first. Example: 10 + 3 + 1 + 1 = 15 days, with AplicaUma "SI" and
    ''' UMA_Diario 100, gives a limit of 1500. Concepts summing to 1800 then yield EX49 1500, EXEN
    ''' += 1500, PGR1 += 300, Exento 1500 and Gravado 300.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mCantidadPS As Integer
            Dim mLimiteExento As Double
            Dim mConcepto As Object

            Dim mExento As Double
            With mCONCEPTOS
                ' CInt rounds a fractional sum to the nearest integer, with halves going to even,
                ' so 14.5 days count as 14.
                mCantidadPS = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total)

                ' Only the exact text "SI" selects the UMA daily value. Any other AplicaUma value
                ' uses the minimum wage parameter.
                mLimiteExento = CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mCantidadPS
                ' Truncation drops the fraction toward zero, so a limit of 1500.75 becomes 1500.
                mLimiteExento = Decimal.Truncate(mLimiteExento)

                ' The loop adds onto the current 49 Total, so any amount 49 held on entry becomes
                ' part of the sum. Each listed key is looked up in the same collection.
                For Each mConcepto In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(mConcepto).Total
                Next

                ' The exempt amount is the lesser of the sum and the limit. A sum of 900 under a
                ' 1500 limit is fully exempt and adds nothing to PGR1.
                mExento = IIf(.Item("49").Total <= mLimiteExento, .Item("49").Total, mLimiteExento)

                ' EX49 is assigned outright, while EXEN and PGR1 below are accumulated onto their
                ' existing totals.
                .Item("EX49").Total = mExento


                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                .Item("49").Exento = mExento
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " DIAS VACACIONES "

    ''' <summary>
    ''' For a captured DVAC, only a nonzero Cap1 is applied, so a captured zero leaves the previous
    ''' Total. When DVAC is not captured, the worker's DiasVacaciones is used if positive, and a
    ''' zero or negative value leaves Total unchanged. The result feeds c_DVIG and c_49.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR
                ' The inner With takes over the dot prefix, so .Item refers to the concepts
                ' collection, not the worker.
                With mCONCEPTOS
                    '****************************
                    '        Vacaciones      
                    '****************************
                    Dim mVacaciones As Integer

                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        mVacaciones = mTRABAJADOR.DiasVacaciones
                        If mVacaciones > 0 Then
                            .Item("DVAC").Total = mVacaciones
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region

#Region " PERMISO PATERNIDAD "

    ''' <summary>
    ''' When DPXP is captured, Cap1 is used as is. Otherwise the method counts rows of tipo 'PP' for
    ''' the worker in gdtAUSENTISMOSc within a date window, one day per row. Being Overridable, a
    ''' derived class can replace this counting.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mFiltro As String
                    Dim mAusentismos As System.Data.DataRow()
                    Dim mDiasPP As Integer = 0
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        ' With TipoCorteAusentismo "A", the window is the period's cutoff dates.
                        ' Any other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If

                        ' A last movement inside the window moves the start up to that date, so
                        ' earlier rows are not counted. For example, a window from the 1st to the
                        ' 15th with a movement on the 10th counts rows from the 10th to the 15th.
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Single quotes in the key are doubled so the key stays a valid literal in
                        ' the DataTable.Select expression. Both date bounds are inclusive.
                        mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & _
                                "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"

                        mAusentismos = gdtAUSENTISMOSc.Select(mFiltro)
                        mDiasPP = mAusentismos.Length
                        ' Writing Cap1 as well as Total makes the computed count visible where a
                        ' captured value would normally sit.
                        .Item("DPXP").Cap1 = mDiasPP
                        .Item("DPXP").Total = mDiasPP
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

#Region " DIAS VIGENTES "

    ''' <summary>
    ''' A captured DVIG with a nonzero Cap1 takes Cap1. Otherwise the result is worked days less
    ''' DVAC and DPXP, so those two must be computed first. Example: 15 worked days, 3 DVAC and 1
    ''' DPXP give 11, while 2 worked days with 3 DVAC give -1, which is floored to 0.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' The variable is declared outside the Try so that the Catch can put the worker's key in
        ' its message.
        Dim mTEMPORAL As CLS_TRABAJADORc = Nothing
        Try
            mTEMPORAL = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVIG").Capturado Then
                    If .Item("DVIG").Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    End If
                Else
                    .Item("DVIG").Total = mTEMPORAL.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                End If
                ' The zero floor applies to both branches, including a negative captured Cap1.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTEMPORAL.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region " DIAS AUSENTISMO "

    ''' <summary>
    ''' DAUS is always recomputed, and Capturado and Cap1 are not consulted. The method counts rows
    ''' in gdtFALTAS for the worker, one per row, in two groups by tipo, and stores their sum. For
    ''' example, 2 rows of F, S or P and 3 rows of O or R give DAUS 5.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mFiltro As String
                    Dim mAusentismos As System.Data.DataRow()
                    Dim mDiasAus As Integer = 0
                    Dim mFechaInicial As Date
                    Dim mDiasRetardo As Integer = 0


                    ' Unlike DPXP, this ignores TipoCorteAusentismo. The start is the last
                    ' movement when it falls inside the pay period and not before the cutoff
                    ' start; otherwise it is the cutoff start. The end is always the cutoff end.
                    If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaCorteInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    Else
                        mFechaInicial = mPERIODO.FechaCorteInicial
                    End If

                    ' Single quotes in the key are doubled for the Select expression, and both
                    ' date bounds are inclusive.
                    mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & _
                            "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P')"
                    mAusentismos = gdtFALTAS.Select(mFiltro)
                    mDiasAus = mAusentismos.Length

                    ' A second query with the same worker and dates counts types O and R
                    ' separately. Each of those rows weighs the same as an F, S or P row once the
                    ' two counts are added.
                    mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & _
                           "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O' or tipo='R')"
                    mAusentismos = gdtFALTAS.Select(mFiltro)
                    mDiasRetardo = mAusentismos.Length


                    .Item("DAUS").Total = mDiasAus + mDiasRetardo


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

#End Region

#Region " DIAS DESCANSO "

    ''' <summary>
    ''' Copies the worker's DiasDescanso to DDESC on every call, with no captured override.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'DDESC = DiasDescanso
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " DIAS INCAPACIDAD "

    ''' <summary>
    ''' Either a nonzero Cap1 or the captured flag makes Cap1 the DINCAP total and subtracts it from
    ''' DVIG, so c_DVIG must already have run. For example, DVIG 11 and Cap1 2 leave DVIG at 9.
    ''' Otherwise DINCAP takes the worker's DiasIncapacidad, and DVIG is not touched. c_49 reads
    ''' DVIG as it stands, so whether these days are removed from its day count depends on which of
    ''' the two methods runs first.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region


#End Region

#End Region

End Class
