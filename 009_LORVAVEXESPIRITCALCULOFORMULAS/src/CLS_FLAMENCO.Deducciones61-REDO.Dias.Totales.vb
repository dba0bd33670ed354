' Payroll deduction formulas and a few day-count and exemption formulas for this payroll class.
' Each function looks up concepts by code in the concept collection and writes its result into
' that concept's Total; none of them sets a return value. Most take the analyst's captured values
' (Capturado, Cap1 to Cap3). Others derive the amount from global parameters in gPARAMS02, from
' loan balances in the saldos collection, or from other concepts' totals (TOTA, CHEQ, DEDU, EXEN,
' PGR1), so those concepts must already hold their final values before these functions run. Any
' exception is caught and shown in a MessageBox with the function name, and any Total already
' assigned keeps its value.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports MINETRA.CALCULO_PLANTILLA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

#Region "CODIGO DEL MINETRA"

    ''' <summary>
    ''' Takes the first nonzero capture in the order Cap1, Cap2, Cap3. For example, Cap1=0, Cap2=150
    ''' and Cap3=80 give a Total of 150. If all three are zero, Total is not reset and keeps its
    ''' previous value.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            ' Catches any exception, including one raised by the concept lookup. The message is
            ' shown and the function ends without rethrowing, so the payroll run goes on.
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores the Capturado flag and Cap2/Cap3. Unlike the first-nonzero functions, it always
    ''' assigns Total, writing 0 when Cap1 is zero.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' A captured value wins outright. Otherwise the deduction is built from the outstanding
    ''' balances of concept 63 in the saldos collection.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("63").Capturado Then                 'si es capturado
                If mCONCEPTOS.Item("63").Cap1 <> 0 Then              'se recupera la captura
                    mCONCEPTOS.Item("63").Total = mCONCEPTOS.Item("63").Cap1
                Else
                    mCONCEPTOS.Item("63").Total = 0
                End If
            Else
                ' Resets Total before accumulating, so repeated calls do not add the installments
                ' twice; with no saldos the deduction stays at 0.
                mCONCEPTOS.Item("63").Total = 0
                If Not mSALDOS Is Nothing Then
                    For Each mSALDO As CLS_SALDOS In mSALDOS
                        If mSALDO.ClaveConcepto = "63" Then
                            ' Balance left after this period's scheduled installment; it can be
                            ' negative when the installment exceeds what is still owed.
                            Dim mSAL As Double = mSALDO.Saldo - mSALDO.Descuento     'obtener saldo
                            ' Charges the full installment while something remains, otherwise only
                            ' the remaining balance, so no more than is owed is ever deducted. For
                            ' example, Saldo 500 and Descuento 200 give mSAL 300, adding 200.
                            ' Saldo 150 and Descuento 200 give mSAL -50, adding 150.
                            mCONCEPTOS.Item("63").Total += IIf(mSAL > 0, mSALDO.Descuento, mSALDO.Saldo)
                            ' Stores the remaining balance, floored at 0 (300 and 0 in the
                            ' examples above). Each matching record overwrites it, so with several
                            ' concept 63 saldos the Total sums all of them but Saldo reflects only
                            ' the last one.
                            mCONCEPTOS.Item("63").Saldo = IIf(mSAL > 0, mSAL, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when the concept is captured, giving Cap1 or 0. When it is not captured, Total is
    ''' left exactly as it was.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("64").Capturado Then                 'si es capturado
                If mCONCEPTOS.Item("64").Cap1 <> 0 Then              'se recupera la captura
                    mCONCEPTOS.Item("64").Total = mCONCEPTOS.Item("64").Cap1
                Else
                    mCONCEPTOS.Item("64").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only rule as d_64_CAJA_DE_AHORRO_, applied to concept 64A.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then                 'si es capturado
                    If .Item("64A").Cap1 <> 0 Then              'se recupera la captura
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
    ''' A captured value takes precedence (Cap1, or 0 when Cap1 is zero). Otherwise the amount is
    ''' derived from a daily rate and the period's days.
    ''' </summary>
    Public Function d_65_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then                           'la capturo el analista
                        .Item("65").Total = .Item("65").Cap1
                    Else                                                    'lo repite el analista
                        .Item("65").Total = 0
                    End If
                Else
                    ' The daily rate is the UMA only when AplicaUma is exactly "SI"; this
                    ' comparison is case-sensitive. Any other value selects the minimum wage.
                    Dim mUMA As Double = IIf(.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' A blank Referencia leaves Total untouched. A Nothing Referencia would raise
                    ' on Trim and end in the Catch.
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        ' 20% of the daily rate per period day. For example, a rate of 100 over 15
                        ' days gives 100 × 0.2 × 15 = 300.
                        .Item("65").Total = mUMA * 0.2 * mPERIODO.Dias                 'dias trabajados
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only rule: Cap1 or 0 when captured; otherwise the existing Total is kept.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then                           'la capturo el analista
                        .Item("65A").Total = .Item("65A").Cap1
                    Else                                                    'lo repite el analista
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero capture among Cap1, Cap2 and Cap3, as in d_61_ANTICIPO_SUELDO_; Total is
    ''' unchanged when all three are zero.
    ''' </summary>
    Public Function d_65B_GAFETES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Cap1 is treated as a number of days priced at the worker's daily salary, while Cap2 and Cap3
    ''' are taken as amounts. For example, Cap1=3 with SueldoDiario 250 gives 750, whereas Cap2=3
    ''' alone gives 3.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured-only rule: Cap1 or 0 when captured; otherwise the existing Total is kept.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then                           'la capturo el analista
                        .Item("65I").Total = .Item("65I").Cap1
                    Else                                                    'lo repite el analista
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured-only rule: Cap1 or 0 when captured; otherwise the existing Total is kept.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then                           'la capturo el analista
                        .Item("65J").Total = .Item("65J").Cap1
                    Else                                                    'lo repite el analista
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; a negative capture is nonzero and is used
    ''' as is.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' First nonzero capture in Cap1, Cap2, Cap3 order; all zero keeps the prior Total.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Rounds the net pay to whole units and records the signed fraction removed as REDO. A
    ''' captured REDO is copied from Cap1 as is, even when it is zero, and TOTA, CHEQ and DEDU are
    ''' then left untouched. This must run after TOTA or CHEQ and DEDU hold their final values.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("REDO").Capturado Then
                    .Item("REDO").Total = .Item("REDO").Cap1
                Else
                    Dim mEntero As Double                                       'Cambio por redodeno
                    Dim mDecimal As Double
                    ' TipoPago is trimmed and upper-cased, so " efectivo " also counts as cash and
                    ' rounds TOTA. Any other payment type rounds CHEQ instead.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then       'Cambio por redodeno
                        ' Math.Round with no mode rounds midpoints to the even integer, so 1234.50
                        ' becomes 1234 while 1235.50 becomes 1236.
                        mEntero = Math.Round(.Item("TOTA").Total)
                        mDecimal = .Item("TOTA").Total - mEntero
                        ' The subtraction leaves binary floating-point noise, so the fraction is
                        ' rounded to cents. For example, 1234.56 − 1235 is stored as −0.44.
                        mDecimal = Math.Round(mDecimal, 2)
                        .Item("REDO").Total = mDecimal
                        .Item("TOTA").Total = mEntero
                        ' DEDU changes by the same signed fraction removed from TOTA. In the
                        ' example it drops by 0.44, and a TOTA of 1234.40 would instead add 0.40.
                        ' A second call finds TOTA already whole, so REDO becomes 0 and DEDU is
                        ' unchanged.
                        .Item("DEDU").Total += .Item("REDO").Total              'Cambio por redodeno
                    Else                                                        'Cambio por redodeno
                        ' Same rounding as the cash branch, applied to CHEQ.
                        mEntero = Math.Round(.Item("CHEQ").Total)
                        mDecimal = .Item("CHEQ").Total - mEntero
                        mDecimal = Math.Round(mDecimal, 2)
                        .Item("REDO").Total = mDecimal
                        .Item("CHEQ").Total = mEntero
                        .Item("DEDU").Total += .Item("REDO").Total             'Cambio por redodeno
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured DAGU is set, copying Cap1; otherwise Total is kept.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Only a captured DPTU is set, copying Cap1; otherwise Total is kept.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Splits social-welfare income into an exempt part, capped at a daily rate times the days
    ''' worked, and a taxable remainder. The exempt part is added to EXEN and the taxable part to
    ''' PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mExento As Double
                ' Untyped, so it holds whatever keys gPARAMS02.ConceptosPrevisionSocial yields;
                ' each key is passed straight to Item.
                Dim mConcepto
                Dim mTotal As Double                                             'valor dias * UMA 
                ' The four day totals are summed as Double and narrowed to Integer, which rounds
                ' to nearest even. For example, 14.5 days becomes 14 and 15.5 becomes 16.
                Dim mDias As Integer = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total + .Item("DPXP").Total
                ' Cap = daily rate × days, using the UMA only when AplicaUma is "SI". For example,
                ' a rate of 108.57 over 15 days gives 1628.55.
                mTotal = CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDias                   'mcalculo del dias * UMA
                ' Drops the cents from the cap, so 1628.55 becomes 1628.
                mTotal = Decimal.Truncate(mTotal)                               'mcalculo del dias * UMA

                For Each mConcepto In gPARAMS02.ConceptosPrevisionSocial        'conceptos a tomar en cuenta
                    ' Adds onto the existing 49 Total instead of assigning it. The concept
                    ' therefore has to start at 0, and a second call would count every listed
                    ' concept twice.
                    .Item("49").Total += .Item(mConcepto).Total                 'suma los conceptos
                Next
                ' Exempt amount = the smaller of the summed total and the cap. For example, a
                ' total of 2000 against a cap of 1628 gives 1628 exempt and 372 taxable, while a
                ' total of 900 is fully exempt.
                mExento = IIf(.Item("49").Total <= mTotal, .Item("49").Total, mTotal)   'la previsión social exenta: lo que suman los conceptos hasta el tope de dias * UMA

                .Item("EX49").Total = mExento
                ' EXEN and PGR1 are running totals, so this function must run exactly once per
                ' worker and after any earlier contributions to them.
                .Item("EXEN").Total += .Item("EX49").Total                      'suma la previsión social exenta al total de excentos
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total  'suma la diferencia  de previsión social no exenta al total de gravados
                ' The same split is also kept on concept 49 itself, so that its Exento + Gravado =
                ' Total.
                .Item("49").Exento = mExento
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
