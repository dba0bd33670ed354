' Computes one worker's payroll deductions from concept 63 through 69, the cash rounding
' adjustment, the vacation and working day counts, and the exempt and taxed split of concept 49.
' Every method reads and writes entries of the mCONCEPTOS collection, looked up by concept code;
' they return no value of their own. Most deductions copy a captured amount into Total. When 63
' and 65C are not captured, their amounts come from the pending balance records in mSALDOS
' instead. DVAC must be set before DVIG, and both, with DPEND, before c_49 reads them.
' d_REDO_REDONDEO_ needs TOTA or CHEQ already totalled, and it also changes DEDU. Every method
' catches any exception, shows it in a message box and does not rethrow it.
Imports LORVAVEX.ESPIRIT.FORMULAS.ERRORES
Imports LORVAVEX.ESPIRIT.CONSTANTES_CONCEPTOS

'************************************************************************************************
    ' Conceptos grabados
Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO

#Region " CALCULOS concepto DEFINITIVOS "
    '---------------------------------------------------------------------------------------------------
    Public Function d_63_PRESTAMO_EMPRESA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '- PRESTAMO A LA EMPRESA
        Dim Diferencia As Double
        Dim Saldos As CLS_SALDOS

        ' A captured entry sets concept 63 directly. Otherwise its amount is built from the
        ' balance records whose key is 63.
        Try


            ' The captured path reads only Cap1, ignores Cap2 and Cap3, and leaves Saldo as it
            ' came in.
            If mCONCEPTOS("63").Capturado Then
                If mCONCEPTOS("63").Cap1 <> 0 Then
                    mCONCEPTOS("63").Total = mCONCEPTOS("63").Cap1
                Else
                    ' A captured entry whose Cap1 is zero forces Total to zero instead of keeping
                    ' an earlier value, so capturing zero removes the deduction for this run.
                    mCONCEPTOS("63").Total = 0
                End If
            Else
                ' Reset to zero first because the loop below adds to Total and Saldo with +=.
                ' Without it, a value left from an earlier run would be charged again.
                mCONCEPTOS("63").Total = 0
                mCONCEPTOS("63").Saldo = 0

                ' With no balance collection, Total and Saldo both stay at the zeros set just
                ' above.
                If Not mSALDOS Is Nothing Then

                    ' Records are matched on an exact string equality of ClaveConcepto. Records
                    ' for any other concept are skipped.
                    For Each oReg As CLS_SALDOS In mSALDOS
                        ' REVISAR SI HAY SALDOS PENDIENTES
                        If oReg.ClaveConcepto = "63" Then
                            ' Diferencia is the balance left after the scheduled Descuento. Saldo
                            ' 1000 and Descuento 300 give 700, so 300 is charged and 700 kept.
                            ' Saldo 200 and Descuento 300 give -100, so only the remaining 200 is
                            ' charged and 0 is kept. At exactly 0 the whole Saldo is charged,
                            ' which equals the Descuento. The charge therefore never exceeds the
                            ' balance.
                            Diferencia = oReg.Saldo - oReg.Descuento
                            'tambien solo funciona con un solo prestamo
                            mCONCEPTOS("63").Total += IIf(Diferencia > 0, oReg.Descuento, oReg.Saldo)
                            ' Total and Saldo both add up every matching record, so with several
                            ' 63 records each record's remainder is kept.
                            mCONCEPTOS("63").Saldo += IIf(Diferencia > 0, Diferencia, 0)

                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' The exception is shown and swallowed, so the run continues with whatever Total and
            ' Saldo held when it was thrown.
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' - CAJA DE AHORRO
        Dim Diferencia As Double
        Dim Saldos As CLS_SALDOS

        ' Only a captured 64 is changed: Total becomes Cap1 when Cap1 is nonzero, or zero
        ' otherwise. When the entry is not captured, Total keeps its incoming value.
        Try
            'AQUI TAMBIEN

            If mCONCEPTOS("64").Capturado Then
                If mCONCEPTOS("64").Cap1 <> 0 Then
                    mCONCEPTOS("64").Total = mCONCEPTOS("64").Cap1
                Else
                    mCONCEPTOS("64").Total = 0
                End If

            End If

        Catch ex As Exception
            ' Showing the error and returning leaves concept 64 exactly as it was before the call.
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' - CAJA DE AHORRO - DICIEMBRE
        Try
            ' This applies the same captured-only rule as concept 64, under key 64A: Cap1 when
            ' nonzero, zero when Cap1 is zero, unchanged when not captured.
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        '- OTRAS DEDUCCIONES
        Try
            ' Concept 65 follows the captured-only rule. Cap2 and Cap3 never affect it, and an
            ' uncaptured entry keeps its incoming Total.
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function d_65A_GAFFETES_BOTONES_TARJETAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '- GAFFETES, BOTONES Y TARJETAS.
        Try
            ' Concept 65A uses the same captured-only rule. Only Cap1 is read.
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
            MessageBox.Show("d_65A_GAFFETES_BOTONES_TARJETAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado test here. The first nonzero of Cap1, Cap2 and Cap3 becomes Total, so
    ''' Cap1 0, Cap2 150 and Cap3 90 give 150. A negative capture counts as nonzero and is taken as
    ''' it is. When all three are zero, Total keeps its incoming value instead of being reset.
    ''' </summary>
    Public Function d_65B_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        '- 65B	CALZADO	
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then '30/07/2014
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then '30/07/2014
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_CALZADO_() : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function d_65C_CXC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '-	CC Ventas Caidas	
        Dim Diferencia As Double
        Dim Saldos As CLS_SALDOS
        Try
            ' When captured, Total is the first nonzero of Cap1 to Cap3, and it is left unchanged
            ' if all three are zero. When not captured, Total is rebuilt from the 65C balance
            ' records, the same way as concept 63.
            With mCONCEPTOS
                If .Item("65C").Capturado Then  '04/03/2014
                    If .Item("65C").Cap1 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap1

                    ElseIf .Item("65C").Cap2 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap2
                    ElseIf .Item("65C").Cap3 <> 0 Then
                        .Item("65C").Total = .Item("65C").Cap3

                    End If

                Else
                    ' Only Total is cleared on this path. Saldo is not reset here, so when no 65C
                    ' record exists it keeps its incoming value.
                    .Item("65C").Total = 0

                    If Not mSALDOS Is Nothing Then

                        For Each oReg As CLS_SALDOS In mSALDOS
                            ' REVISAR SI HAY SALDOS PENDIENTES
                            If oReg.ClaveConcepto = "65C" Then
                                ' This uses the same split as concept 63: Descuento is charged
                                ' while Saldo exceeds it, otherwise the whole remaining Saldo.
                                Diferencia = oReg.Saldo - oReg.Descuento
                                'tambien solo funciona con un solo prestamo
                                .Item("65C").Total += IIf(Diferencia > 0, oReg.Descuento, oReg.Saldo)
                                ' Saldo is assigned rather than added, so it ends as the remainder
                                ' of the last matching record in collection order, while Total
                                ' sums every record. Records of (Saldo 500, Descuento 200) and
                                ' (100, 200) give Total 200 + 100 = 300 and Saldo 0.
                                .Item("65C").Saldo = IIf(Diferencia > 0, Diferencia, 0)
                            End If
                        Next
                    End If
                End If
            End With

        Catch ex As Exception
            ' A failure partway through the loop leaves Total holding only the records summed
            ' before the exception.
            MessageBox.Show("d_65C_CXC_() : " & ex.Message)
        End Try

    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        '-	LIBROS DE INGLÉS
        Try
            ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3, whether or not the
            ' entry is marked captured. If all three are zero, Total is unchanged. The same rule
            ' is used for 65B, 65E, 65F, 65G, 65H, 66A, 66B, 66C, 67, 68 and 69.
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


    '---------------------------------------------------------------------------------------------------
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        '- ABONOS
        Try
            ' This writes only entry 65E. Concept 65 is set separately, by d_65_OTRAS_DEDUCCIONES_
            ' and its captured-only rule.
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

    '---------------------------------------------------------------------------------------------------
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' A nonzero Cap value takes effect even when 65F is not flagged Capturado, because the
        ' flag is not checked.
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

    '---------------------------------------------------------------------------------------------------
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-- UNIFORMES
        Try
            ' For concept 65G, Cap1 30, Cap2 0 and Cap3 45 give 30, because a later slot is only
            ' read when every earlier one is zero.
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

    '---------------------------------------------------------------------------------------------------
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Concept 65H takes its Total from the first nonzero slot. With all three slots at zero,
        ' the value it came in with remains.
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

    '---------------------------------------------------------------------------------------------------
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim Diferencia As Double
        Dim Saldos As CLS_SALDOS
        Try
            ' This is captured-only like concept 63's captured path: Cap1 when nonzero, zero when
            ' Cap1 is zero. An uncaptured entry is left unchanged, and Cap2 and Cap3 play no part.
            With mCONCEPTOS
                If .Item("65I").Capturado Then  '17/02/2014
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

    '---------------------------------------------------------------------------------------------------
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' A captured 65J with Cap1 zero becomes zero. An uncaptured 65J keeps whatever Total
            ' it already had.
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        ' si existe el concepto por escrutura manual o automatica
                        ' donde se toma en ceunta el dia de alta del empleado.
                        .Item("65J").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try

    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Concept 66 follows the captured-only rule on Cap1. It has no fallback to Cap2, Cap3
            ' or balance records.
            With mCONCEPTOS
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        ' si existe el concepto por escrutura manual o automatica
                        ' donde se toma en ceunta el dia de alta del empleado.
                        .Item("66").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try

    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 17/09/2013
        Try
            ' For concept 66A, the first nonzero of Cap1, Cap2 and Cap3 becomes Total, and a Total
            ' already present survives when all three are zero.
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

    '---------------------------------------------------------------------------------------------------
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        '  11/09/2013
        Try
            ' Concept 66B works the same way. The flag Capturado is not consulted, so the capture
            ' values alone decide.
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

    '---------------------------------------------------------------------------------------------------
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '  11/09/2013
        '-	DESC CALZADO 1RA QNA	
        Try
            ' For concept 66C, Cap2 is only read when Cap1 is zero, and Cap3 only when both
            ' earlier slots are zero.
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

    '---------------------------------------------------------------------------------------------------
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' Concept 67 uses the same first-nonzero order. A negative value in any slot is taken
            ' as it is, so this total can reduce as well as add.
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

    '---------------------------------------------------------------------------------------------------
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' 23/10/2013 
        'nuevo
        ' Descuento de ventas de uniformes a los empleados 

        ' AQUI TAMBIEN
        Try
            ' For concept 68, an entry with Cap1 0, Cap2 0 and Cap3 120 yields 120.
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
    '---------------------------------------------------------------------------------------------------
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Concept 69 takes the first nonzero slot. When no slot holds a value, Total is not
            ' cleared.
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

    '---------------------------------------------------------------------------------------------------
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only the pay type decides which total is rounded. Cash workers round TOTA and
            ' everyone else rounds CHEQ. Either way the removed cents go to REDO and DEDU.
            With mCONCEPTOS
                Dim iTOTA As Double
                Dim iREDO As Double
                Dim oCONCEPTO As CLS_CONCEPTO

                ' TipoPago is trimmed and upper-cased, so " efectivo " also matches. Any other
                ' value takes the CHEQ branch. If TipoPago is Nothing, Trim throws and the handler
                ' below reports it.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode given rounds half to even, so 1234.50 becomes 1234
                    ' and 1235.50 becomes 1236.
                    iTOTA = System.Math.Round(.Item("TOTA").Total, 0)
                    ' REDO is the amount cut from the total. 1234.56 rounds to 1235, leaving
                    ' 1234.56 - 1235 = -0.44. 1234.40 leaves +0.40.
                    iREDO = .Item("TOTA").Total - iTOTA
                    ' Rounding to two places removes floating-point residue from the subtraction,
                    ' so a raw -0.4399999 is stored as -0.44.
                    iREDO = System.Math.Round(iREDO, 2)
                    .Item("REDO").Total = iREDO
                    .Item("TOTA").Total = iTOTA
                    ' 14.12.2010 Acumula los centavos en los descuentos para ajustar
                    .Item("DEDU").Total += .Item("REDO").Total

                Else
                    ' The non-cash path rounds CHEQ and leaves TOTA unrounded. CHEQ 980.30 becomes
                    ' 980, REDO becomes 0.30 and DEDU grows by 0.30. If CHEQ is already whole,
                    ' REDO is 0 and DEDU is unchanged.
                    iTOTA = System.Math.Round(.Item("CHEQ").Total, 0)
                    iREDO = .Item("CHEQ").Total - iTOTA
                    iREDO = System.Math.Round(iREDO, 2)
                    .Item("REDO").Total = iREDO
                    .Item("CHEQ").Total = iTOTA
                    ' 14.12.2010 Acumula los centavos en los descuentos para ajustar
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            ' An exception thrown after REDO is written but before DEDU is updated leaves the two
            ' out of step for this run.
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try


    End Function

#End Region

#Region "CALCULOS concepto TABLAS"

#End Region

#Region " CALCULO concepto AUXILIARES"

    '------------------------------------------------------------------------------------------
    ' CALCULOS PARA PREVISION SOCIAL
    '------------------------------------------------------------------------------------------
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' DEVIENE EN
        '-	Exento Pc		sumatoria  PG1	Box(Pc; min/dia *dia)		Pc	
        Dim iDVIG As Integer
        Dim Clave As Object
        Dim Minimo As Double
        Dim PrestStd As Double
        Try
            With mCONCEPTOS
                ' The day base adds the DVIG, DVAC and DPEND totals, so those must already be set
                ' for this period. Assigning the sum to an Integer rounds half to even, so 14.5
                ' becomes 14.
                iDVIG = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)


                ' The cap is the daily minimum, converted with CDbl, times the day base. For
                ' example, 88.36 × 15 = 1325.4, which the next step truncates toward zero to 1325.
                Minimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * iDVIG
                ' Redondeo para eliminar los decimales
                Minimo = Decimal.Truncate(Minimo)

                'actualizado octubre 2013
                For Each Clave In gPARAMS02.ConceptosPrevisionSocial
                    ' Each concept listed in gPARAMS02.ConceptosPrevisionSocial has its Total
                    ' added into 49 with +=. 49 is not cleared first, so any amount it already
                    ' held is part of the sum.
                    .Item("49").Total += .Item(Clave).Total
                Next

                ' The exempt amount is the smaller of the sum and the cap. A sum of 1500 with cap
                ' 1325 gives 1325; a sum of 800 gives 800.
                PrestStd = IIf(.Item("49").Total <= Minimo, .Item("49").Total, Minimo)

                ' PG10	Exento Pc		sumatoria  PG1	Potencial	Pc	
                .Item("EX49").Total = PrestStd
                ' EX49 is overwritten, but EXEN and PGR1 accumulate, so they collect the parts of
                ' several concepts over the run. With a sum of 1500 and a cap of 1325, EXEN gains
                ' 1325 and PGR1 gains 175.
                .Item("EXEN").Total += .Item("EX49").Total

                ' PG1	Gravado Pc		sumatoria 205-Pc	sumatoria  PG1, PG10	Pc	
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                ' Concept 49 stores the same split itself: Exento 1325 and Gravado 175 in the
                ' example. Gravado cannot go negative because the exempt amount is never more than
                ' Total.
                .Item("49").Exento = PrestStd
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                ' 31/08/2013 - CALCULAR GRAV-EXEN
            End With

        Catch ex As Exception
            ' A failure before the loop finishes leaves 49 partly summed and EXEN and PGR1
            ' unchanged.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try


    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim diasvac As Integer 'Cambio 20/04/2013
        ' Busca si hay dias aplicados como falta manual u inasistencia automatica
        ' Busca si hay dias aplicados como dias pendientes
        ' resta los dias vacaciones y suma a sueldo vigente

        'CRUCE DE INFORMACION ENTRE DIAS DE LA NOMINA VS ASISTENCIA
        Try
            ' The inner With on mCONCEPTOS governs every dotted call, so each .Item refers to a
            ' concept. The worker is read directly through mTRABAJADOR.
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured DVAC with nonzero Cap1 sets the days. A captured DVAC with Cap1
                    ' zero keeps its incoming Total, unlike the deduction methods, which set it to
                    ' zero.
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1

                        End If
                    Else

                        'Cambio 20/04/2013
                        diasvac = mTRABAJADOR.DiasVacaciones
                        ' Only a positive DiasVacaciones is written, after conversion to Integer.
                        ' Zero or a negative value leaves DVAC.Total untouched, because this
                        ' method never resets it.
                        If diasvac > 0 Then
                            .Item("DVAC").Total = diasvac


                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            ' A failure here leaves DVAC as it came in, and c_DVIG_ and c_49 then read that value.
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO REALIZADO

        '    COMENTARIO DE LOGICA
        '    De momento se calcula con lo estipulado de 15 días de vacación.
        '    Recordar que dias_vac se obtiene del portal de RH. Este ya tiene la lógica.
        '   Vigentes
        '       conAvisos
        '                DIAS_NOMI = 10
        '                DIAS_VAC = 5
        '                EN 15
        '                FV = 15 - 5  (es como lo hace oracle)
        '                Puede ser que oracle maneje un campo de dias_vigentes, etc.
        '                estamos midendo los dias vigentes
        '            sinAvisos
        '                DIAS_NOMI = 10
        '                DIAS_VAC = 5
        '                EN 15
        '                Vigente no aplica
        '        NOTA: si son 10 dias de faltas, se calcula en automático
        '                DIAS_NOMI = 5        
        '                DIAS_VAC = 5
        '                EN 15
        '                no importa que hayan 10 dias de inasistencia    
        Dim TRAB As CLS_TRABAJADORc

        Try
            ' TRAB is assigned as the first step inside the Try so the handler can name the
            ' worker's Clave.
            TRAB = mTRABAJADOR

            With mCONCEPTOS
                ' The order of priority is a manual Cap1, then the fixed 15-day rule when concept
                ' 50 is captured, then the days worked. The last two branches subtract DVAC.Total,
                ' so c_DVAC_ must have run first.
                If .Item("DVIG").Cap1 <> 0 Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf .Item("50").Capturado Then
                    ' For example, DVAC 5 gives 15 - 5 = 10, no matter how many days the worker
                    ' actually worked.
                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                Else
                    ' For example, DiasTrabajados 12 and DVAC 5 give 7. A DVAC larger than the
                    ' days worked makes DVIG negative, which then lowers the day base in c_49.
                    .Item("DVIG").Total = TRAB.DiasTrabajados - .Item("DVAC").Total
                End If


            End With

        Catch ex As Exception
            ' The message adds the trimmed worker Clave, so a failure can be traced to the worker
            ' being processed.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRAB.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

#End Region

End Class
'************************************************************************************************
