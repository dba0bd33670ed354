' Computes payroll deduction totals and absence counts for one worker in one period. Most methods
' read one concept's captured values (Cap1 to Cap3, Capturado) from the shared concept collection
' and write its Total back into that same collection; none of them sets a return value. Most
' deductions take the first nonzero captured amount, a few scale captured quantities by the
' worker's daily wage, and the three day-count methods fall back to counting rows of global
' absence tables within a date window. The rounding method rewrites the TOTA and DEDU totals, so
' it relies on those being computed before it runs. Every method catches any exception and shows
' its message in a dialog instead of passing it on.
Imports CONSTANTES.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftCore.Core.Extensions
Imports ConsoftLogic.Negocio
Imports ConsoftLogic.Datos
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO


#Region "DEDUCCIONES "
    ''' <summary>
    ''' Sets Total to the first nonzero of Cap1, Cap2, Cap3, in that order. For example, Cap1 = 0,
    ''' Cap2 = 150 and Cap3 = 80 gives 150. If all three are zero, Total is left as it was rather
    ''' than reset to zero, so any earlier value survives.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            ' The error is shown in a dialog and swallowed, so processing goes on with Total
            ' unchanged for this concept.
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same Cap1, then Cap2, then Cap3 cascade as 60A, on concept "60B"; all zeros leave
    ''' Total untouched.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero cascade on concept "61"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only Cap1 is used, and Capturado is not checked. Unlike the cascade methods, a zero Cap1
    ''' resets Total to 0, so no earlier value survives.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when the concept is marked Capturado: Total becomes Cap1, or 0 when Cap1 is zero.
    ''' When it is not captured, Total is not touched. Cap2 and Cap3 play no part.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try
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

    ''' <summary>
    ''' A captured concept takes Cap1, or 0 when Cap1 is zero. Otherwise the amount is derived from
    ''' the minimum wage, but only for workers with a non-blank Referencia. For example,
    ''' SalarioMinimoDf = 100 and Dias = 15 give 100 * 0.2 * 15 = 300.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    ' The minimum wage comes from the global gPARAMS02 parameters, so every worker
                    ' in a run uses the same value.
                    Dim SalMin = gPARAMS02.SalarioMinimoDf
                    ' With a blank Referencia the Total keeps whatever value it already had. A
                    ' Nothing Referencia makes Trim throw, which the handler below reports.
                    If mTRABAJADOR.Referencia.Trim <> "" Then .Item("65").Total = SalMin * 0.2 * mPERIODO.Dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the captured-only pattern of 64A: Cap1 or 0 when Capturado, no change otherwise.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Uses the first-nonzero cascade on concept "65B"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Cap1 is a day count priced at the worker's daily wage, while Cap2 and Cap3 are taken as
    ''' ready amounts. For example, Cap1 = 3 with SueldoDiario = 250 gives 750. A Cap2 is used only
    ''' when Cap1 is zero.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the first-nonzero cascade on concept "65D"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the first-nonzero cascade on concept "65E"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the first-nonzero cascade on concept "65F"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the first-nonzero cascade on concept "65G"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the first-nonzero cascade on concept "65H"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Follows the captured-only pattern: Cap1 or 0 when Capturado, no change otherwise.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Follows the captured-only pattern on concept "65J"; an uncaptured concept keeps its prior
    ''' Total.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Uses the first-nonzero cascade on concept "66A"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the first-nonzero cascade on concept "66B"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the first-nonzero cascade on concept "66C"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the first-nonzero cascade on concept "67", with no sign handling, so a negative
    ''' captured value passes straight through to Total.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' Uses the first-nonzero cascade on concept "68"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Uses the first-nonzero cascade on concept "69"; all zeros leave Total untouched.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Acts only when Capturado. Cap1 is a number of hours priced at one eighth of the daily wage
    ''' per hour. For example, SueldoDiario = 400 and Cap1 = 2 give 400 / 8 * 2 = 100. Otherwise
    ''' Cap2 is taken as an amount, and with both zero Total becomes 0.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("79")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap1
                    ElseIf .Cap2 <> 0 Then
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


    ''' <summary>
    ''' Applies only to workers whose trimmed, upper-cased TipoPago is EFECTIVO. It rounds the net
    ''' total TOTA to whole units, stores the cents removed as REDO and adds them to DEDU. For
    ''' example, a TOTA of 1234.56 becomes 1235, REDO is -0.44 and DEDU drops by 0.44, while a TOTA
    ''' of 1234.40 gives 1234 and REDO 0.40. A second run finds TOTA already whole, sets REDO to 0
    ''' and leaves DEDU as it is.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no rounding mode rounds halves to the even neighbour, so
                    ' 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    Dim mTOTALf As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim mREDOf As Double = .Item("TOTA").Total - mTOTALf
                    ' The difference is rounded to two decimals to remove binary floating-point
                    ' residue, such as -0.4399999, before it is stored.
                    mREDOf = Math.Round(mREDOf, 2)
                    .Item("REDO").Total = mREDOf
                    .Item("TOTA").Total = mTOTALf
                    ' This line reads REDO after it was written above, so the two assignments must
                    ' stay in this order.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value is used as entered. Otherwise the method counts unjustified-absence rows
    ''' (tipo F) in gdtFALTAS for this worker within the period's date window. The count is written
    ''' to both Cap1 and Total, so a later call sees the counted number in Cap1.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Valor = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    Dim Filtro As String
                    Dim dFechaInicialf As Date
                    Dim dFechaFinalf As Date

                    ' A TipoCorteAusentismo of "A" measures absences over the period's cut-off
                    ' dates. Any other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaInicialf = mPERIODO.FechaCorteInicial
                        dFechaFinalf = mPERIODO.FechaCorteFinal
                    Else
                        dFechaInicialf = mPERIODO.FechaInicial
                        dFechaFinalf = mPERIODO.FechaFinal
                    End If

                    ' When the worker's last movement date falls inside the window, the window
                    ' starts there instead. For example, a window of 01/03 to 15/03 with
                    ' FechaUltimoMov on 10/03 counts only 10/03 to 15/03, and absences before that
                    ' movement are ignored.
                    If mTRABAJADOR.FechaUltimoMov >= dFechaInicialf And mTRABAJADOR.FechaUltimoMov <= dFechaFinalf Then
                        dFechaInicialf = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Single quotes in the worker key are doubled so the key stays one string
                    ' literal inside the DataTable.Select expression. Both bounds are inclusive.
                    Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & _
                    Format(dFechaInicialf, "dd/MM/yyyy") & "' and fha194<='" & _
                    Format(dFechaFinalf, "dd/MM/yyyy") & "') and (tipo ='F')"
                    ' The result is the number of matching rows, not of distinct dates, so two
                    ' rows on the same day count twice. No match gives 0.
                    Valor = gdtFALTAS.Select(Filtro).Length

                    ' For workers whose ClaveTipoNomina is "1", the count is capped at 6. For
                    ' example, 8 matching rows are recorded as 6.
                    If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Valor > 6 Then Valor = 6
                    .Item("DIASF").Cap1 = Valor
                    .Item("DIASF").Total = Valor
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured-or-count logic as DIASF, with the same date window and
    ''' movement-date adjustment. It counts rows of tipo PP in gdtAUSENTISMOSc and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Valor = 0
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim Filtro As String
                    Dim dFechaInicialf As Date
                    Dim dFechaFinalf As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaInicialf = mPERIODO.FechaCorteInicial
                        dFechaFinalf = mPERIODO.FechaCorteFinal
                    Else
                        dFechaInicialf = mPERIODO.FechaInicial
                        dFechaFinalf = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= dFechaInicialf And mTRABAJADOR.FechaUltimoMov <= dFechaFinalf Then
                        dFechaInicialf = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' The key is escaped and the inclusive bounds are formatted exactly as in the
                    ' DIASF filter, so any change to the date format must be made in all three
                    ' methods together.
                    Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & _
                    Format(dFechaInicialf, "dd/MM/yyyy") & "' and fha194<='" & _
                    Format(dFechaFinalf, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    Valor = gdtAUSENTISMOSc.Select(Filtro).Length
                    .Item("DPXP").Cap1 = Valor
                    .Item("DPXP").Total = Valor
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured-or-count logic, counting tipo R rows in gdtAUSENTISMOSc with no
    ''' cap. Each matching row counts as one tardy.
    ''' </summary>
    Public Overridable Function c_RETA_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Valor = 0
                If .Item("RETA").Capturado Then
                    .Item("RETA").Total = .Item("RETA").Cap1
                Else
                    Dim Filtro As String
                    Dim dFechaInicialf As Date
                    Dim dFechaFinalf As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaInicialf = mPERIODO.FechaCorteInicial
                        dFechaFinalf = mPERIODO.FechaCorteFinal
                    Else
                        dFechaInicialf = mPERIODO.FechaInicial
                        dFechaFinalf = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= dFechaInicialf And mTRABAJADOR.FechaUltimoMov <= dFechaFinalf Then
                        dFechaInicialf = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' This shares the window rules of the two methods above, so the cut-off switch
                    ' and the movement-date start apply to tardies as well.
                    Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & _
                    Format(dFechaInicialf, "dd/MM/yyyy") & "' and fha194<='" & _
                    Format(dFechaFinalf, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Valor = gdtAUSENTISMOSc.Select(Filtro).Length
                    .Item("RETA").Cap1 = Valor
                    .Item("RETA").Total = Valor
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_RETA_Retardos : " & ex.Message)
        End Try
    End Function

#End Region

End Class
