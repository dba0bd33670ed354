' Computes one worker's payroll deductions and absence day counts for one period. It writes the
' Total, and for the day counts also Cap1, of entries in the shared concepts collection, keyed by
' concept code. Most deductions take a captured amount, trying Cap1, then Cap2, then Cap3; a few
' scale a captured quantity by the worker's daily salary or by the global minimum wage. The
' rounding method reads the TOTA and DEDU entries, so those must already hold their values when it
' runs. The three day-count methods either use a captured Cap1 or count matching rows in the
' global absence tables within a date window derived from the period. Each method catches its own
' exceptions and reports them in a message box instead of passing them to the caller.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.FUNCIONES_PUBLICAS

Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 as the amount: Cap1 0, Cap2 150 and Cap3 80
    ''' give 150. When all three are zero, Total keeps whatever it held before and is not reset. The
    ''' worker and period arguments are not read.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller carries on and Total keeps the
            ' value it had when the failure occurred.
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 is read here, and a zero Cap1 forces Total to 0 whether or not the concept is
    ''' flagged Capturado. mSALDOS is received but not used.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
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
    ''' Acts only on a concept flagged Capturado: Total becomes Cap1, or 0 when Cap1 is zero. For a
    ''' concept that is not captured, Total is left untouched, so a value set elsewhere survives.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado = True Then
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

    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' A captured concept takes Cap1 as the amount, or 0 when Cap1 is zero, and
                        ' skips the derived charge below.
                        If mCONCEPTOS.Item("65").Capturado = True Then
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            ' Otherwise the amount is derived. .Dias binds to mPERIODO, the
                            ' innermost With target, so the charge is 20% of the global
                            ' SalarioMinimoDf for each period day. With a minimum of 100 and 15
                            ' days: 100 × 0.2 = 20, and 20 × 15 = 300.
                            Dim SalarioMin As Double = gPARAMS02.SalarioMinimoDf
                            ' Only workers whose trimmed Referencia is non-blank get the derived
                            ' charge. For a blank reference, Total keeps its previous value.
                            If mTRABAJADOR.Referencia.Trim <> "" Then mCONCEPTOS.Item("65").Total = (SalarioMin * 0.2) * .Dias
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only rule as concept 64A: Cap1, or 0, when captured, and no change otherwise.
    ''' mSALDOS is not read.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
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
    ''' Cap1, then Cap2, then Cap3 fallback, as for concept 61. Total is unchanged when all three
    ''' are zero.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Cap1 is a day count multiplied by SueldoDiario, which binds to mTRABAJADOR
                    ' through the inner With: 2 days at 250 gives 500. Cap2 and Cap3 are taken as
                    ' finished amounts with no multiplication.
                    If mCONCEPTOS.Item("65C").Cap1 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = (mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario)
                    ElseIf mCONCEPTOS.Item("65C").Cap2 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap2
                    ElseIf mCONCEPTOS.Item("65C").Cap3 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-only rule: Cap1, or 0, when Capturado is true; otherwise the existing Total stays.
    ''' mSALDOS is not read.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado = True Then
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
    ''' Captured-only rule: Cap1, or 0, when Capturado is true; otherwise the existing Total stays.
    ''' mSALDOS is not read.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado = True Then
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
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same Cap1, Cap2, Cap3 fallback as concept 61, and mSALDOS is not read. The captured value is
    ''' copied with no sign change, so a negative entry passes through as it is.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero of Cap1, Cap2 and Cap3. With all three zero, Total is not touched.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Takes annual concepts, balances and overtime collections, but reads only concept 79 and the
    ''' worker's daily salary.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Inside this block, .Capturado, .Cap1, .Cap2 and .Total all belong to concept 79
            ' itself.
            With mCONCEPTOS.Item("79")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Cap1 is a number of hours priced at an hourly rate of SueldoDiario / 8.
                        ' With SueldoDiario 400 and Cap1 3: 400 / 8 = 50, and 50 × 3 = 150.
                        .Total = (mTRABAJADOR.SueldoDiario / 8) * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 is used as a finished amount. When neither Cap1 nor Cap2 is set,
                        ' Total is reset to 0, but only for a captured concept; an uncaptured one
                        ' keeps its Total.
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function


    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Applies only to cash payment. TipoPago is trimmed and upper-cased first, so "
                ' efectivo " also matches. Other payment types leave TOTA, REDO and DEDU
                ' unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim Total, Redo As Double
                    ' Math.Round without a mode rounds halves to even: 1234.5 becomes 1234, while
                    ' 1235.5 becomes 1236.
                    Total = Math.Round(.Item("TOTA").Total, 0)
                    ' Redo is the part removed by rounding: 1234.56 rounds to 1235, giving -0.44,
                    ' and 1234.30 gives 0.30. Rounding Redo to 2 decimals clears floating-point
                    ' residue left by the subtraction.
                    Redo = (.Item("TOTA").Total - Total)
                    Redo = Math.Round(Redo, 2)
                    ' REDO is stored before DEDU reads it back on the next lines. TOTA is
                    ' overwritten only after its unrounded value has been used.
                    .Item("REDO").Total = Redo
                    .Item("TOTA").Total = Total
                    ' DEDU is incremented, not set, so it must already hold the deduction sum. A
                    ' second call finds TOTA already whole, so Redo is 0 and DEDU does not change
                    ' again.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDias As Integer = 0

                        ' A captured value wins: Cap1 becomes Total and the absence table is not
                        ' queried.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            Dim Where As String
                            Dim dtIni, dtFin As Date

                            ' TipoCorteAusentismo "A" counts absences between the period's cut-off
                            ' dates; any other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dtIni = .FechaCorteInicial
                                dtFin = .FechaCorteFinal
                            Else
                                dtIni = .FechaInicial
                                dtFin = .FechaFinal
                            End If
                            ' When the worker's last movement date falls inside the window,
                            ' counting starts from that date. For a window from the 1st to the
                            ' 15th and a last movement on the 8th, rows from the 8th to the 15th
                            ' are counted.
                            If mTRABAJADOR.FechaUltimoMov >= dtIni And mTRABAJADOR.FechaUltimoMov <= dtFin Then
                                dtIni = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Builds a DataTable.Select filter. Single quotes in the worker key
                            ' are doubled so the key stays one string literal. Dates are written
                            ' as dd/MM/yyyy text, both ends of the range are inclusive, and only
                            ' rows of type 'F' match.
                            Where = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                    "and " & _
                                    "(fha194>='" & Format(dtIni, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFin, "dd/MM/yyyy") & "') " & _
                                    "and (tipo ='F')"
                            ' Each matching row counts as one day, so two rows for the same date
                            ' count as two.
                            mDias = MOD_TABLAS.gdtFALTAS.Select(Where).Length

                            ' For payroll type "1" the count is capped at 6, so 8 matching rows
                            ' yield 6. Other payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDias > 6 Then mDias = 6

                            ' Both Cap1 and Total receive the computed count, while Capturado
                            ' stays as it was. A later run therefore recomputes the count instead
                            ' of treating Cap1 as a captured value.
                            mCONCEPTOS.Item("DIASF").Cap1 = mDias
                            mCONCEPTOS.Item("DIASF").Total = mDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDias As Integer = 0

                        ' Uses the same captured check, date window and last-movement adjustment
                        ' as DIASF, but counts 'PP' rows in gdtAUSENTISMOSc.
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim Where As String
                            Dim dtIni, dtFin As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dtIni = .FechaCorteInicial
                                dtFin = .FechaCorteFinal
                            Else
                                dtIni = .FechaInicial
                                dtFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= dtIni And mTRABAJADOR.FechaUltimoMov <= dtFin Then
                                dtIni = mTRABAJADOR.FechaUltimoMov
                            End If
                            Where = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                    "and " & _
                                    "(fha194>='" & Format(dtIni, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFin, "dd/MM/yyyy") & "') " & _
                                    "and (tipo ='PP')"
                            ' One day per matching row, with no upper limit for any payroll type.
                            mDias = MOD_TABLAS.gdtAUSENTISMOSc.Select(Where).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = mDias
                            mCONCEPTOS.Item("DPXP").Total = mDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_RETA_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDias As Integer = 0

                        ' Same flow as DPXP, but counting rows of type 'R' in gdtAUSENTISMOSc,
                        ' with no cap.
                        If mCONCEPTOS.Item("RETA").Capturado = True Then
                            mCONCEPTOS.Item("RETA").Total = mCONCEPTOS.Item("RETA").Cap1
                        Else
                            Dim Where As String
                            Dim dtIni, dtFin As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dtIni = .FechaCorteInicial
                                dtFin = .FechaCorteFinal
                            Else
                                dtIni = .FechaInicial
                                dtFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= dtIni And mTRABAJADOR.FechaUltimoMov <= dtFin Then
                                dtIni = mTRABAJADOR.FechaUltimoMov
                            End If
                            Where = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                    "and " & _
                                    "(fha194>='" & Format(dtIni, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFin, "dd/MM/yyyy") & "') " & _
                                    "and (tipo ='R')"
                            ' The number of matching rows is the result, and it is stored in both
                            ' Cap1 and Total below.
                            mDias = MOD_TABLAS.gdtAUSENTISMOSc.Select(Where).Length

                            mCONCEPTOS.Item("RETA").Cap1 = mDias
                            mCONCEPTOS.Item("RETA").Total = mDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_RETA_Retardos : " & ex.Message)
        End Try
    End Function
End Class
