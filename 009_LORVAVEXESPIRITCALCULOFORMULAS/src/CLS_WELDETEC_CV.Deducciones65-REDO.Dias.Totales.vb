' Calculates one worker's payroll concepts: deductions 65 to 69, net-pay rounding (REDO), day
' counts for bonus, profit sharing, vacation, paternity leave and days worked, and the
' exempt/taxed split of concept 49. Each function looks up concepts by code in the shared
' CLS_COLLECTION_CONCEPTOS and writes their Total, and often other concepts' Totals, back into
' that collection, so the call order matters. DVAC and DPXP must be set before DVIG, and all four
' day concepts must be set before concept 49; REDO needs TOTA or CHEQ and DEDU already computed.
' Errors are shown in a message box; only REDO and 49 rethrow them.
Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' When 65 is captured, Total becomes Cap1, including zero. Otherwise the amount is 20% of the
    ''' daily UMA or the minimum wage, chosen by AplicaUma, times the period's days. For example, a
    ''' daily value of 100 over 14 days gives 100 * 0.2 * 14 = 280. If the worker's Referencia is
    ''' blank, Total keeps whatever value it already had.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    ' Both branches leave Total equal to Cap1; the Else only writes the zero case
                    ' explicitly.
                    If Not .Item("65").Cap1 = 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    ' IIf evaluates both parameter values and returns Object, which is converted
                    ' to Double here. The "SI" comparison is exact, so any other text selects the
                    ' minimum wage.
                    Dim cuotaNet As Double = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If Not mTRABAJADOR.Referencia.Trim = "" Then
                        .Item("65").Total = cuotaNet * 0.2 * mPERIODO.Dias
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is set only when 65A is captured, and then it equals Cap1. A concept that is not
    ''' captured keeps its existing Total, because nothing is computed for it.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If Not .Item("65A").Cap1 = 0 Then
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
    ''' The first non-zero of Cap1, Cap2 and Cap3 becomes Total. For example, Cap1 = 0, Cap2 = 150
    ''' and Cap3 = 80 give 150. If all three are zero, Total is left unchanged. Capturado is not
    ''' checked.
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
    ''' Cap1 is treated as a number of days and is multiplied by the worker's daily salary, so 3
    ''' days at 250 give 750. Cap2 and Cap3 are taken as ready amounts, in that priority.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Same first-non-zero rule over Cap1, Cap2 and Cap3 as 65B, applied to 65D; all zeros leave
    ''' Total untouched.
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
    ''' First non-zero capture field becomes the 65E Total, with Cap1 taking priority over Cap2 and
    ''' Cap3.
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
    ''' First non-zero capture field becomes the 65F Total; with no non-zero capture, the earlier
    ''' Total stays.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First non-zero capture field becomes the 65G Total, with Cap1 checked before Cap2 and Cap3.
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
    ''' First non-zero capture field becomes the 65H Total; Capturado is ignored, unlike 65A.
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
    ''' Like 65A: only a captured 65I is written, and it gets Cap1 even when Cap1 is zero.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If Not .Item("65I").Cap1 = 0 Then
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
    ''' Like 65A: a captured 65J takes Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If Not .Item("65J").Cap1 = 0 Then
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

    '66 FUNCIONARIOS Y EMPLEADOS (CAPTURADO)
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Only the captured case writes Total, and it always writes Cap1. The extra collection
            ' parameters play no part in the result.
            If mCONCEPTOS.Item("66").Capturado Then
                If Not mCONCEPTOS.Item("66").Cap1 = 0 Then
                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                Else
                    mCONCEPTOS.Item("66").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First non-zero of Cap1, Cap2 and Cap3 becomes the 66A Total.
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
    ''' First non-zero of Cap1, Cap2 and Cap3 becomes the 66B Total; all zero leaves it unchanged.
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
    ''' First non-zero of Cap1, Cap2 and Cap3 becomes the 66C Total.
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

    '67 AJUSTE A SUELDO NETO (CAPTURADO)
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Concept 67 uses the first-non-zero rule over Cap1, Cap2 and Cap3, without checking
        ' Capturado.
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

    '68 DESC POR VENTAS (CAPTURADO)
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Concept 68 uses the first-non-zero rule, so a captured Cap1 of zero lets Cap2 or Cap3
        ' through.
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

    '69 OTROS DESCUENTOS (CAPTURADO)
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Concept 69 uses the first-non-zero rule; when nothing is non-zero, the previous Total
        ' remains.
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
    ''' Rounds net pay to whole units and moves the removed fraction into REDO, then adds that
    ''' fraction to DEDU. Cash payment (TipoPago "EFECTIVO", trimmed and upper-cased) rounds TOTA;
    ''' any other payment type rounds CHEQ. This must run after those totals and DEDU are final, and
    ''' a failure is rethrown to the caller.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim ent_REDO As Double
                Dim dec_redo As Double
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round with no mode rounds halves to the even number. So 1234.56 gives
                    ' 1235 with a fraction of -0.44, 1234.40 gives 1234 and 0.40, and 1234.50
                    ' gives 1234 and 0.50. A negative REDO means the net amount was rounded up.
                    ent_REDO = Math.Round(.Item("TOTA").Total, 0)
                    dec_redo = .Item("TOTA").Total - ent_REDO
                    ' Subtracting Doubles can leave digits past the cents, so the fraction is
                    ' rounded to two decimals before it is stored.
                    dec_redo = Math.Round(dec_redo, 2)

                    .Item("REDO").Total = dec_redo
                    .Item("TOTA").Total = ent_REDO
                    ' REDO is added with its sign, so rounding net pay up lowers DEDU by the same
                    ' amount.
                    .Item("DEDU").Total += .Item("REDO").Total

                Else
                    ' Same steps as the cash branch, applied to the CHEQ total instead of TOTA.
                    ent_REDO = Math.Round(.Item("CHEQ").Total, 0)
                    dec_redo = .Item("CHEQ").Total - ent_REDO
                    dec_redo = Math.Round(dec_redo, 2)

                    .Item("REDO").Total = dec_redo
                    .Item("CHEQ").Total = ent_REDO
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' A captured DAGU takes Cap1 as its day count, including zero; otherwise its Total is not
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
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured DPTU takes Cap1 as its day count; otherwise its Total keeps its current value.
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
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out the exempt cap for concept 49 as the daily UMA or minimum wage times the days
    ''' counted. It sums the listed benefit concepts into 49 and splits that sum into exempt and
    ''' taxed parts. It reads the DVIG, DVAC, DPEND and DPXP totals, so it must run after they are
    ''' set, and it rethrows errors.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Concepto As Object
        Try
            With mCONCEPTOS
                Dim cdtoExento As Double
                Dim cuotaNet As Double
                Dim total As Integer
                ' The sum of the day totals is stored in an Integer, so fractional days are
                ' rounded half-to-even, for example 14.5 becomes 14.
                total = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total
                cuotaNet = CDbl(IIf(mCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * total

                ' The cap is truncated to whole units, so 100.75 * 15 = 1511.25 becomes 1511.
                cuotaNet = Math.Truncate(CDec(cuotaNet))
                ' The 49 Total is not reset first, so each listed concept's Total is added onto
                ' whatever 49 already holds.
                For Each Concepto In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(Concepto).Total
                Next
                ' Exempt is the smaller of the sum and the cap. For example, a cap of 1500 and a
                ' sum of 2000 give 1500 exempt and 500 taxed; a sum of 1200 is fully exempt.
                cdtoExento = IIf(.Item("49").Total <= cuotaNet, .Item("49").Total, cuotaNet)

                .Item("EX49").Total = cdtoExento
                ' EXEN and PGR1 are accumulated rather than assigned, so they grow with each call
                ' during one calculation.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                .Item("49").Exento = cdtoExento
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' A captured DVAC takes Cap1 only when Cap1 is non-zero. Otherwise the worker's DiasVacaciones
    ''' is used when it is positive. In either case a zero leaves the previous Total, which DVIG and
    ''' concept 49 then read.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS.Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        Dim tempDiasVacaciones As Integer = mTRABAJADOR.DiasVacaciones
                        If tempDiasVacaciones > 0 Then
                            .Item("DVAC").Total = tempDiasVacaciones
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured paternity days are taken from Cap1. Otherwise the days are counted as rows in the
    ''' absence table with type 'PP' for this worker inside a date window. The count is written to
    ''' both Cap1 and Total so that later steps see the same value.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TotalDiasPaternidad As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim strSQL As String
                            Dim dtInicial, dtFinal As DateTime
                            ' TipoCorteAusentismo "A" selects the period's cut-off dates; any
                            ' other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dtInicial = .FechaCorteInicial
                                dtFinal = .FechaCorteFinal
                            Else
                                dtInicial = .FechaInicial
                                dtFinal = .FechaFinal
                            End If

                            ' When the worker's last movement date falls inside the window, the
                            ' window starts at that date. For example, a window of the 1st to the
                            ' 15th with a movement on the 5th counts only rows from the 5th to the
                            ' 15th.
                            If mTRABAJADOR.FechaUltimoMov >= dtInicial And mTRABAJADOR.FechaUltimoMov <= dtFinal Then
                                dtInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Single quotes in the worker key are doubled to keep the filter
                            ' expression valid. Both date bounds are inclusive and are written as
                            ' dd/MM/yyyy text.
                            strSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dtInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            TotalDiasPaternidad = gdtAUSENTISMOSc.Select(strSQL).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = TotalDiasPaternidad
                            mCONCEPTOS.Item("DPXP").Total = TotalDiasPaternidad
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Days worked come from a non-zero captured Cap1. Otherwise, if concept 50 is captured, they
    ''' are 15 minus vacation and paternity days; if not, the worker's DiasTrabajados minus those
    ''' days. For example, 14 - (3 + 2) = 9.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Try
            cTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DVIG").Capturado Then
                    If Not .Item("DVIG").Cap1 = 0 Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    End If
                ElseIf .Item("50").Capturado Then
                    ' With concept 50 captured, the period is taken as 15 days regardless of the
                    ' worker's own DiasTrabajados.
                    .Item("DVIG").Total = 15 - (.Item("DVAC").Total + .Item("DPXP").Total)
                Else
                    .Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                End If
                ' Negative results are clamped to zero, so 15 - (10 + 6) = -1 becomes 0. A
                ' captured Cap1 of zero keeps the earlier Total, which is then clamped.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            ' The message includes the worker's key, which is available because it is copied on
            ' the first line of the Try block.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
