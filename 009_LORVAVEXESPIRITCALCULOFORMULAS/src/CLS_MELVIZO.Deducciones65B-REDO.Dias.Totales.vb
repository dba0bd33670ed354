' Payroll formulas for the CLS_MELVIZO class. Each function receives a worker, a period and a
' concept collection keyed by concept code, and writes its result into that collection (mostly
' Total, sometimes Cap1, Exento or Gravado) instead of returning it. None assigns a return value,
' so each returns Nothing. The deduction functions copy captured amounts. The day-count functions
' combine captured values, worker properties and row counts from the global absence tables, c_49
' splits a social-welfare sum into exempt and taxable parts, and d_REDO rounds net pay. Call order
' matters: DVIG reads DVAC and DPXP, c_49 reads DVIG, DVAC, DPEND and DPXP, DINC subtracts from
' DVIG, and REDO needs TOTA or CHEQ already final.
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc

''' <summary>
''' CALCULO DE FORMULAS PARA EL GRUPO MELVIZO.
''' </summary>
Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO
#Region "FORMULAS ESPECIALES"
    'Function que asigna los gafetes y credenciales.
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                           As Object
        ' The first nonzero capture wins: with Cap1 = 0, Cap2 = 150 and Cap3 = 80, Total becomes
        ' 150. If all three are zero, Total is not touched and keeps whatever value it already
        ' had. Any exception is shown in a message box and swallowed, so the caller continues with
        ' whatever was written before the failure. The same rule is repeated for 65D–65H, 66A–66C,
        ' 67, 68 and 69.
        Try
            With (mCONCEPTOS)
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_65B_GAFETES_() : " + XC.Message)
        End Try
    End Function
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                   As Object
        Try
            With (mTRABAJADOR)
                ' The inner With binds the leading dot to the concept collection, so the worker's
                ' daily salary has to be reached through mTRABAJADOR by name.
                With (mCONCEPTOS)
                    If .Item("65C").Cap1 <> 0 Then
                        ' Only Cap1 is scaled, as a count multiplied by the daily salary: Cap1 = 3
                        ' with SueldoDiario = 250 gives 750. Cap2 and Cap3 are used as amounts
                        ' unchanged, so the three captures are not interchangeable for 65C.
                        .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("65C").Cap2 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap2
                    ElseIf .Item("65C").Cap3 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap3
                    End If
                End With
            End With
        Catch XC As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " + XC.Message)
        End Try
    End Function
    Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                 As Object
        ' Same first-nonzero rule as 65B, applied to concept 65D. All zeros leave the previous
        ' Total in place.
        Try
            With (mCONCEPTOS)
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " + XC.Message)
        End Try
    End Function
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                     As Object
        ' Same first-nonzero rule applied to concept 65E.
        Try
            With (mCONCEPTOS)
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " + XC.Message)
        End Try
    End Function
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                 As Object
        ' Same first-nonzero rule applied to concept 65F.
        Try
            With (mCONCEPTOS)
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " + XC.Message)
        End Try
    End Function
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                             As Object
        ' Same first-nonzero rule applied to concept 65G.
        Try
            With (mCONCEPTOS)
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " + XC.Message)
        End Try
    End Function
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                 As Object
        ' Same first-nonzero rule applied to concept 65H.
        Try
            With (mCONCEPTOS)
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " + XC.Message)
        End Try
    End Function
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION) _
                                         As Object
        ' Unlike the cascade functions, only Cap1 is read, and only when the Capturado flag is
        ' set. A captured zero forces Total to 0, while an uncaptured concept keeps its previous
        ' Total. Cap2 and Cap3 have no effect here.
        Try
            With (mCONCEPTOS)
                'DESCUENTO A TRABAJADOR POR CIERTAS CANTIDADES POR HERRAMIENTAS ROBADAS O EXTRAVIADAS.
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " + XC.Message)
        End Try
    End Function
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION) _
                                 As Object
        ' Same captured-only rule as 65I, for concept 65J: captured Cap1 (zero included) becomes
        ' Total, uncaptured leaves Total alone.
        Try
            With (mCONCEPTOS)
                'DESCUENTO A TRABAJADOR POR TURIBONOS EXPEDIDOS.
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " + XC.Message)
        End Try
    End Function
    Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                          As Object
        ' Same captured-only rule for concept 66. Every access is fully qualified through
        ' mCONCEPTOS, so the surrounding With on the worker does not change what is read.
        Try
            With (mTRABAJADOR)
                If mCONCEPTOS.Item("66").Capturado Then
                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                    Else
                        mCONCEPTOS.Item("66").Total = 0
                    End If
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " + XC.Message)
        End Try
    End Function
    Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                As Object
        ' Same first-nonzero rule applied to concept 66A.
        Try
            With (mCONCEPTOS)
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " + XC.Message)
        End Try
    End Function
    Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                 As Object
        ' Same first-nonzero rule applied to concept 66B.
        Try
            With (mCONCEPTOS)
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " + XC.Message)
        End Try
    End Function
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                As Object
        ' Same first-nonzero rule applied to concept 66C.
        Try
            With (mCONCEPTOS)
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " + XC.Message)
        End Try
    End Function
    Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION) _
                                     As Object
        ' Same first-nonzero rule applied to concept 67. A negative capture is nonzero, so it also
        ' wins the cascade.
        Try
            With (mCONCEPTOS)
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " + XC.Message)
        End Try
    End Function
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                              As Object
        ' Same first-nonzero rule applied to concept 68.
        Try
            With (mCONCEPTOS)
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " + XC.Message)
        End Try
    End Function
    Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                   As Object
        ' Same first-nonzero rule applied to concept 69.
        Try
            With (mCONCEPTOS)
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " + XC.Message)
        End Try
    End Function
    'FUNCION PARA EL REDONDEO DE LOS DECIMALES DEL SUELDO NETO.
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                             As Object
        ' Net pay is rounded to whole units and the leftover cents are moved into REDO. Workers
        ' whose TipoPago equals "EFECTIVO" (case and surrounding spaces ignored) have TOTA
        ' rounded, and every other worker has CHEQ rounded. TOTA or CHEQ must already hold the
        ' final net when this runs.
        Try
            With (mCONCEPTOS)
                Dim mNetoRedondo As Double
                Dim mNetoCentavos As Double
                ' Trim and UCase mean " efectivo " also takes the cash branch. A Nothing TipoPago
                ' would raise inside Trim and end up in the message box.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round on a Double with zero digits rounds halves to even, so 1234.50
                    ' becomes 1234 while 1235.50 becomes 1236.
                    mNetoRedondo = CDbl(Math.Round(.Item("TOTA").Total, 0))
                    ' The remainder is signed: net 1234.40 rounds to 1234 and leaves 0.40, while
                    ' net 1234.60 rounds to 1235 and leaves -0.40. Rounding the remainder to two
                    ' decimals drops floating residue such as 0.39999999.
                    mNetoCentavos = .Item("TOTA").Total - mNetoRedondo
                    mNetoCentavos = Math.Round(mNetoCentavos, 2)

                    ' REDO is overwritten, not accumulated. A second call finds TOTA already
                    ' whole, sets REDO to 0 and adds 0 to DEDU, so the figures stay as they are.
                    .Item("REDO").Total = mNetoCentavos
                    .Item("TOTA").Total = mNetoRedondo
                    ' Adding the signed cents to DEDU keeps deductions consistent with the lowered
                    ' or raised net. Inside this With the dot means DEDU, so REDO is read through
                    ' mCONCEPTOS by name.
                    With (.Item("DEDU"))
                        .Total += mCONCEPTOS.Item("REDO").Total
                    End With
                Else
                    ' Same rounding as the cash branch, applied to CHEQ for every non-cash payment
                    ' type.
                    mNetoRedondo = CDbl(Math.Round(.Item("CHEQ").Total, 0))
                    mNetoCentavos = .Item("CHEQ").Total - mNetoRedondo
                    mNetoCentavos = Math.Round(mNetoCentavos, 2)

                    .Item("REDO").Total = mNetoCentavos
                    .Item("CHEQ").Total = mNetoRedondo
                    With (.Item("DEDU"))
                        .Total += mCONCEPTOS.Item("REDO").Total
                    End With
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + XC.Message)
        End Try
    End Function
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                   As Object
        ' The DAGU total is copied from Cap1 only when the Capturado flag is set, even when Cap1
        ' is zero. Otherwise Total is left unchanged.
        Try
            With mCONCEPTOS
                'DAGU
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + XC.Message)
        End Try
    End Function
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                             As Object
        ' Same captured-only copy of Cap1 into Total, for DPTU.
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + XC.Message)
        End Try
    End Function
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                   As Object
        ' Concept 49 accumulates the listed social-welfare concepts and splits the result into an
        ' exempt part, capped at a daily rate times the days counted, and a taxable remainder.
        ' DVIG, DVAC, DPEND, DPXP and every listed concept must already be computed.
        Try
            With mCONCEPTOS
                ' The day count is the sum of four day-concept totals, converted with CInt, which
                ' rounds to nearest with halves to even: 12 + 2 + 0 + 1 gives 15.
                Dim mDias As Integer = CInt(.Item("DVIG").Total + .Item("DVAC").Total +
                                            .Item("DPEND").Total + .Item("DPXP").Total)
                ' The daily rate is UMA_Diario when the 49 concept's AplicaUma is exactly "SI"
                ' (case-sensitive), and SalarioMinimoDf otherwise. IIf evaluates both parameter
                ' values before choosing. Example: 100.50 × 15 = 1507.50.
                Dim mPrevSocialLimiteExento As Double = CDbl(IIf(.Item("49").AplicaUma = "SI",
                                                                  gPARAMS02.UMA_Diario,
                                                                  gPARAMS02.SalarioMinimoDf)) * mDias
                '----------------------------------------
                'truncar los centavos de tope exento
                mPrevSocialLimiteExento = CDbl(System.Decimal.Truncate(mPrevSocialLimiteExento))
                '------------------------------------------------
                Dim mCONCEPTO As Object
                ' Each listed concept's Total is added onto the existing 49 Total rather than onto
                ' zero. Calling this function a second time adds the sums again, and EXEN and PGR1
                ' grow again as well.
                For Each mCONCEPTO In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(mCONCEPTO).Total
                Next
                '------------------------------------------------
                Dim mPartidaExenta As Double = CDbl(IIf(.Item("49").Total <= mPrevSocialLimiteExento, .Item("49").Total, mPrevSocialLimiteExento))
                .Item("EX49").Total = mPartidaExenta
                ' EXEN and PGR1 are incremented, not set, so they can collect exempt and taxable
                ' amounts from several concepts.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                ' The same split is also recorded on concept 49 itself, so that Exento + Gravado =
                ' Total.
                .Item("49").Exento = mPartidaExenta
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch XC As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + XC.Message)
        End Try
    End Function
    Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                    As Object
        ' A captured nonzero Cap1 sets the vacation days. A captured zero leaves Total unchanged.
        ' Without a capture, the worker's DiasVacaciones is used only when it is positive. c_DVIG
        ' subtracts this Total, so this function must run first.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDiasVacaciones As Integer
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        mDiasVacaciones = mTRABAJADOR.DiasVacaciones
                        If mDiasVacaciones > 0 Then
                            .Item("DVAC").Total = mDiasVacaciones
                        End If
                    End If
                End With
            End With

        Catch XC As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " + XC.Message)
        End Try
    End Function
    ' (CALC-98) 20/01/2022
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                           As Object

        ' A captured DPXP copies Cap1, including zero. Otherwise each row of type 'PP' for the
        ' worker inside the date window in gdtAUSENTISMOSc counts as one day, and the count is
        ' stored in both Cap1 and Total. Storing it in Cap1 means a later reader of Cap1 sees the
        ' computed count.
        Try
            With (mTRABAJADOR)
                With mCONCEPTOS
                    Dim nDiasPermisoPaternidadTot As Integer = 0
                    Dim mFechaInicio As Date
                    Dim mFechaFin As Date
                    Dim mCriterio As String

                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        ' TipoCorteAusentismo "A" selects the period's cutoff dates. Any other
                        ' value selects the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicio = mPERIODO.FechaCorteInicial
                            mFechaFin = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicio = mPERIODO.FechaInicial
                            mFechaFin = mPERIODO.FechaFinal
                        End If
                        ' A last-movement date inside the window moves the start forward, so
                        ' earlier rows are not counted. With a window from the 1st to the 15th and
                        ' a movement on the 10th, only the 10th–15th is searched.
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then mFechaInicio = mTRABAJADOR.FechaUltimoMov
                        ' The filter text for DataTable.Select doubles any single quote in the
                        ' worker key so the string literal stays well formed. Both bounds are
                        ' inclusive, and dates are written as dd/MM/yyyy text.
                        mCriterio = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" &
                                    " and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "'" & " and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "')" &
                                    " and (tipo ='PP')"

                        ' Select returns the matching rows, and its Length is taken directly as
                        ' the day count.
                        nDiasPermisoPaternidadTot = gdtAUSENTISMOSc.Select(mCriterio).Length

                        .Item("DPXP").Cap1 = nDiasPermisoPaternidadTot
                        .Item("DPXP").Total = nDiasPermisoPaternidadTot
                    End If
                End With
            End With
        Catch XC As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + XC.Message)
        End Try
    End Function

    Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                    As Object

        ' The worker reference is declared outside the Try so the Catch can put the worker's key
        ' in the error message.
        Dim myTRABAJADOR As CLS_TRABAJADORc
        Try
            myTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' A captured nonzero Cap1 overrides the calculation. A captured zero keeps the
                ' previous Total, which the zero floor below still checks.
                If .Item("DVIG").Capturado Then
                    If .Item("DVIG").Cap1 <> 0 Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    End If
                Else
                    'Cambio en forma de calculo de dias laborados
                    .Item("DVIG").Total = myTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                End If
                ' The floor applies to captured and calculated values alike: 15 − (10 + 7) = −2
                ' becomes 0.
                If .Item("DVIG").Total < 0 Then
                    .Item("DVIG").Total = 0
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + myTRABAJADOR.Clave.Trim + "): " + XC.Message)
        End Try
    End Function

    Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                              As Object
        ' DAUS is the number of gdtFALTAS rows for the worker from a start date through the
        ' period's final cutoff date. Types F, S and P are counted first, then O and R. The two
        ' type sets do not overlap, so no row is counted twice. No captured value overrides this
        ' result.
        Try
            With (mTRABAJADOR)
                With (mCONCEPTOS)
                    Dim nDiasAusentismo As Integer = 0
                    Dim nDiasAusentismoOtros As Integer = 0
                    Dim mCriterio As String
                    Dim mFechaInicio As Date
                    ' The last-movement date becomes the start only when it falls within
                    ' FechaInicial..FechaFinal of the period. Otherwise the start is
                    ' FechaCorteInicial. The end is always FechaCorteFinal.
                    If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                        mFechaInicio = mTRABAJADOR.FechaUltimoMov
                    Else
                        mFechaInicio = mPERIODO.FechaCorteInicial
                    End If

                    ' The key's quotes are doubled and both date bounds are inclusive, as in the
                    ' paternity filter.
                    mCriterio = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" & _
                        " and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "'" &
                        " and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo='F' or tipo='S' or tipo='P')"

                    nDiasAusentismo = gdtFALTAS.Select(mCriterio).Length

                    mCriterio = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')" & _
                        " and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "'" &
                        " and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')" & _
                        " and (tipo='O' or tipo='R')"
                    nDiasAusentismoOtros = gdtFALTAS.Select(mCriterio).Length

                    ' DAUS is overwritten with the sum of both counts: 2 F/S/P rows plus 1 O/R row
                    ' give 3.
                    .Item("DAUS").Total = nDiasAusentismo + nDiasAusentismoOtros
                End With
            End With
        Catch XC As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + XC.Message)
        End Try
    End Function

    Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                  As Object
        Try
            ' The worker's DiasDescanso is copied directly, with no captured override and no
            ' floor.
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch XC As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + XC.Message)
        End Try
    End Function
    ' (CALC-98)
    Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                     As Object
        ' A nonzero Cap1 or a set Capturado flag makes Cap1 the incapacity days. Those days are
        ' also subtracted from DVIG, so this must run after c_DVIG. With DVIG 12 and Cap1 3, DVIG
        ' becomes 9. No zero floor is applied here: DVIG 2 with Cap1 3 gives −1.
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total = .Item("DVIG").Total - .Item("DINCAP").Cap1
                Else
                    ' Without a capture, the worker's DiasIncapacidad is taken and DVIG is left
                    ' unchanged.
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch XC As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " + XC.Message)
        End Try
    End Function
#End Region
End Class
