' These methods fill in payroll deduction amounts, each writing the Total of one concept in the
' CLS_COLLECTION_CONCEPTOS keyed by its code. Most use one of two shapes. In the captured-override
' shape, a set Capturado flag makes Cap1 (or 0) the Total and the method returns. In the cascade
' shape, the first non-zero of Cap1, Cap2 and Cap3 wins. A few derive amounts from worker fields,
' period days, global parameters in gPARAMS02 or other concepts' totals (DVIG, DPEND, TOTA, DEDU),
' so those concepts must already hold their values. Each method catches its own exceptions and
' shows them in a message box, so the rest of the calculation continues.
Imports System.Data.SqlClient
Imports CLASES_DE_DATOS.ClasesNegocio_COMUN
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS
Imports LORVAVEX.WinForm.MOD_FUNCIONES.class_funciones

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

#Region "Deducciones del empleado Sindicato"


    ''' <summary>
    ''' Union dues: a captured value wins; otherwise a worker whose trimmed CategoriaFactor is
    ''' exactly "S" gets the flat gPARAMS02.CuotaSindicalMonto. In every other case Total is left as
    ''' it was, not reset to zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' A captured concept with Cap1 = 0 forces Total to 0 instead of falling through to
                ' the automatic amount, so capturing a zero suppresses the charge.
                If .Item("58").Capturado = True Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                    Exit Function
                End If

                ' Both tests are evaluated because VB's And does not short-circuit. A zero
                ' configured amount skips the assignment, so a previously set Total survives.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With

        Catch ex As Exception
            ' The exception text is prefixed with the method name. Any assignment made before the
            ' failure stays in the concept, and control returns to the caller normally.
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Registration fee: with no capture, it is charged only to workers whose last movement is "A",
    ''' whose type is SA or SB, and who either moved inside this period or have pending days.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-override rule as concept 58: Cap1 or zero, then stop without
                ' evaluating eligibility.
                If .Item("58A").Capturado = True Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                    Exit Function
                End If
                ' And binds tighter than Or, so the last group reads (date within
                ' FechaInicial..FechaFinal inclusive) Or (DPEND > 0). For example, a movement
                ' dated before FechaInicial with DPEND = 2 still pays the fee. AndAlso guards
                ' ToUpper against a Nothing movement, and ToUpper makes "a" match too.
                If (Not mTRABAJADOR.UltimoMovimiento Is Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or .Item("DPEND").Total > 0) Then
                    ' The amount is the flat gPARAMS02.InscripcionSindical. When the conditions
                    ' fail, Total keeps its prior value.
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Food deduction: for workers earning above a cap, charges 20% of the daily base per counted
    ''' day, but only when the canteen-discount parameter is on.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                ' AplicaUma "SI" selects the daily UMA as the base; any other value, including a
                ' different case, selects SalarioMinimoDf. IIf evaluates both arguments before
                ' choosing.
                Dim iAplicaUma As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap is 2.4 times the base. With a base of 100 the cap is 240, so only a
                ' SueldoDiario above 240 is charged.
                Dim varSueldoTope As Double = iAplicaUma * 2 * 1.2

                ' The captured check comes after the base and cap are computed, but those values
                ' are not used on this path.
                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                    Exit Function
                End If
                ' The comparison is strict: a SueldoDiario exactly equal to the cap is not
                ' charged.
                If lTRABAJADOR.SueldoDiario > varSueldoTope Then
                    If gPARAMS02.DescuentoComedor Then
                        ' Days are DVIG plus DPEND, both read as totals already computed for this
                        ' period. Assigning the Double sum to Integer rounds half to even, so 7.5
                        ' becomes 8 and 6.5 becomes 6.
                        Dim varNumDias As Integer = .Item("DVIG").Total + .Item("DPEND").Total
                        ' With a base of 100 and 7 days, Total = 100 × 0.2 × 7 = 140. When the
                        ' canteen flag is off, Total is left untouched.
                        .Item("59").Total = iAplicaUma * 0.2 * varNumDias
                    Else
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cascade rule: the first non-zero of Cap1, Cap2 and Cap3 becomes Total. Negative values count
    ''' as non-zero. If all three are zero, Total is not changed. Capturado is never consulted.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If .Item("60A").Cap2 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap2
                    Else
                        If .Item("60A").Cap3 <> 0 Then
                            .Item("60A").Total = .Item("60A").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero cascade over Cap1..Cap3 for concept 60B. Cap1 = 0, Cap2 = 50 gives Total
    ''' 50.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                Else
                    If .Item("60B").Cap2 <> 0 Then
                        .Item("60B").Total = .Item("60B").Cap2
                    Else
                        If .Item("60B").Cap3 <> 0 Then
                            .Item("60B").Total = .Item("60B").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Salary advance uses the same cascade. A non-zero Cap1 hides Cap2 and Cap3 entirely.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                Else
                    If .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    Else
                        If .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the captured-override methods, this one always overwrites Total whatever Capturado
    ''' says: Cap1 when non-zero, otherwise 0. A prior Total never survives.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' The check reads Cap1 of concept 62, and the amount assigned comes from the same
                ' concept.
                If .Item("62").Cap1 <> 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only the captured path writes anything. An uncaptured 64A keeps whatever Total it already
    ''' had.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado = True Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                    Exit Function
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing deduction: a captured value wins. Otherwise any worker with a non-blank Referencia
    ''' is charged 20% of the daily base for every day of the period.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("65").Capturado = True Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                    Exit Function
                End If
                ' Same base selection as concept 59, read from this concept's own AplicaUma flag.
                Dim iAplicaUma As Double = IIf(.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Trim makes a Referencia of only spaces count as blank, so such workers are not
                ' charged.
                If Not lTRABAJADOR.Referencia.Trim = "" Then
                    ' This uses the period's calendar days, not worked days. With a base of 100
                    ' and Dias = 15, Total = 300.
                    .Item("65").Total = iAplicaUma * 0.2 * lPERIODO.Dias
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-override only: with no capture, concept 65A is left untouched.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65A").Capturado = True Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                    Exit Function
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First-non-zero cascade over Cap1..Cap3 for concept 65B.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                Else
                    If .Item("65B").Cap2 <> 0 Then
                        .Item("65B").Total = .Item("65B").Cap2
                    Else
                        If .Item("65B").Cap3 <> 0 Then
                            .Item("65B").Total = .Item("65B").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Here Cap1 is a day count multiplied by the worker's daily salary, while Cap2 and Cap3 are
    ''' taken as ready amounts.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("65C").Cap1 <> 0 Then
                    ' With Cap1 = 2 and SueldoDiario = 350, Total = 700. A non-zero Cap1 hides
                    ' Cap2 and Cap3.
                    .Item("65C").Total = .Item("65C").Cap1 * lTRABAJADOR.SueldoDiario
                Else
                    If .Item("65C").Cap2 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap2
                    Else
                        If .Item("65C").Cap3 <> 0 Then
                            .Item("65C").Total = .Item("65C").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First-non-zero cascade over Cap1..Cap3; all zero leaves Total as it was.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                Else
                    If .Item("65D").Cap2 <> 0 Then
                        .Item("65D").Total = .Item("65D").Cap2
                    Else
                        If .Item("65D").Cap3 <> 0 Then
                            .Item("65D").Total = .Item("65D").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same cascade for concept 65E. The Capturado flag plays no part.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                Else
                    If .Item("65E").Cap2 <> 0 Then
                        .Item("65E").Total = .Item("65E").Cap2
                    Else
                        If .Item("65E").Cap3 <> 0 Then
                            .Item("65E").Total = .Item("65E").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same cascade for concept 65F.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                Else
                    If .Item("65F").Cap2 <> 0 Then
                        .Item("65F").Total = .Item("65F").Cap2
                    Else
                        If .Item("65F").Cap3 <> 0 Then
                            .Item("65F").Total = .Item("65F").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same cascade for concept 65G.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                Else
                    If .Item("65G").Cap2 <> 0 Then
                        .Item("65G").Total = .Item("65G").Cap2
                    Else
                        If .Item("65G").Cap3 <> 0 Then
                            .Item("65G").Total = .Item("65G").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same cascade for concept 65H.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                Else
                    If .Item("65H").Cap2 <> 0 Then
                        .Item("65H").Total = .Item("65H").Cap2
                    Else
                        If .Item("65H").Cap3 <> 0 Then
                            .Item("65H").Total = .Item("65H").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-override only, as in 65A. An uncaptured concept keeps its prior Total.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65I").Capturado = True Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                    Exit Function
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-override only for concept 65J.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65J").Capturado = True Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                    Exit Function
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First-non-zero cascade over Cap1..Cap3 for concept 66A.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                Else
                    If .Item("66A").Cap2 <> 0 Then
                        .Item("66A").Total = .Item("66A").Cap2
                    Else
                        If .Item("66A").Cap3 <> 0 Then
                            .Item("66A").Total = .Item("66A").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same cascade for concept 66B.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                Else
                    If .Item("66B").Cap2 <> 0 Then
                        .Item("66B").Total = .Item("66B").Cap2
                    Else
                        If .Item("66B").Cap3 <> 0 Then
                            .Item("66B").Total = .Item("66B").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same cascade for concept 66C.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                Else
                    If .Item("66C").Cap2 <> 0 Then
                        .Item("66C").Total = .Item("66C").Cap2
                    Else
                        If .Item("66C").Cap3 <> 0 Then
                            .Item("66C").Total = .Item("66C").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same cascade for concept 67. Only Cap1..Cap3 of concept 67 are read.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                Else
                    If .Item("67").Cap2 <> 0 Then
                        .Item("67").Total = .Item("67").Cap2
                    Else
                        If .Item("67").Cap3 <> 0 Then
                            .Item("67").Total = .Item("67").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same cascade for concept 68.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                Else
                    If .Item("68").Cap2 <> 0 Then
                        .Item("68").Total = .Item("68").Cap2
                    Else
                        If .Item("68").Cap3 <> 0 Then
                            .Item("68").Total = .Item("68").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same cascade for concept 69.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                Else
                    If .Item("69").Cap2 <> 0 Then
                        .Item("69").Total = .Item("69").Cap2
                    Else
                        If .Item("69").Cap3 <> 0 Then
                            .Item("69").Total = .Item("69").Cap3
                        Else
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unworked hours: acts only when concept 79 is captured. Cap1 is hours priced at one eighth of
    ''' the daily salary, Cap2 is a fixed amount, and with both zero Total becomes 0.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("79")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' An 8-hour day is assumed. With SueldoDiario = 400 and Cap1 = 3, Total =
                        ' 400 / 8 × 3 = 150.
                        .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            .Total = 0
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cash rounding: for workers paid "EFECTIVO", TOTA is rounded to a whole unit, the removed
    ''' fraction is stored in REDO and added to DEDU. This must run after TOTA and DEDU hold their
    ''' final values.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' UCase and Trim make the match ignore case and surrounding spaces. Any other
                ' payment type leaves all three concepts untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds half to even: 1234.50 becomes 1234 and
                    ' 1235.50 becomes 1236.
                    Dim varConSinRedondeo As Double = Math.Round(.Item("TOTA").Total, 0)

                    ' REDO is positive when TOTA was rounded down and negative when rounded up.
                    ' TOTA 1234.40 gives REDO 0.40, while TOTA 1234.56 gives 1235 and REDO -0.44.
                    Dim varRedondeo As Double = .Item("TOTA").Total - varConSinRedondeo
                    ' Rounding to cents removes floating-point residue from the subtraction, such
                    ' as 0.4399999.
                    varRedondeo = Math.Round(varRedondeo, 2)
                    .Item("REDO").Total = varRedondeo
                    .Item("TOTA").Total = varConSinRedondeo
                    ' DEDU changes by REDO, so a downward rounding of TOTA is recorded as an extra
                    ' deduction. A second call finds TOTA already whole, sets REDO to 0 and leaves
                    ' DEDU alone.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Christmas-bonus days: when captured, Total becomes Cap1 even if it is zero. Otherwise the
    ''' concept is not touched here.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                    Exit Function
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
