' Implements the payroll formulas for deduction concepts 61 through 69, the cash/cheque rounding
' concept REDO, the captured-day concepts DAGU and DPTU, and the social-welfare exemption split of
' concept 49. Every function reads captured values (Cap1, Cap2, Cap3, Capturado) from one keyed
' item of the shared concept collection. It passes its result only by writing Total, Saldo, Exento
' or Gravado back onto items in that collection. Several formulas read totals that other formulas
' produce: REDO needs TOTA, CHEQ and DEDU, and 49 needs the day concepts and every concept listed
' in gPARAMS02.ConceptosPrevisionSocial, so those must be computed first. Each function catches
' its own exceptions, shows them in a message box and lets the run continue.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.DALE.FORMULAS2019

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first non-zero captured value in the order Cap1, Cap2, Cap3. For example, Cap1=0,
    ''' Cap2=150 and Cap3=200 give a Total of 150. When all three are zero, Total is not reset and
    ''' keeps whatever it held before.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Any exception, such as a missing "61" key, only produces a message box, so the payroll
        ' run continues with this Total unchanged.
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
    ''' Only Cap1 counts here, and Total is forced to 0 when Cap1 is zero, so no earlier value
    ''' survives. The saldo collection is accepted but not read.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' Works in one of two modes. A captured value, when present, overrides everything. Otherwise
    ''' the deduction is rebuilt from the pending balance records of concept 63.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        Try


            If mCONCEPTOS.Item("63").Capturado = True Then
                If mCONCEPTOS.Item("63").Cap1 <> 0 Then
                    mCONCEPTOS.Item("63").Total = mCONCEPTOS.Item("63").Cap1
                Else
                    mCONCEPTOS.Item("63").Total = 0
                End If
            Else
                ' Total is reset before the loop because the loop accumulates with +=; without
                ' this reset, a repeated run would stack discounts.
                mCONCEPTOS.Item("63").Total = 0
                ' When no balance collection is passed, the deduction stays at 0.
                If mSALDOS IsNot Nothing Then
                    Dim Saldo As CLS_SALDOS
                    Dim SaldoActual As Double
                    For Each Saldo In mSALDOS
                        If Saldo.ClaveConcepto = "63" Then
                            ' Examples: Saldo 1000 with Descuento 300 gives SaldoActual 700, so
                            ' 300 is deducted and 700 remains. Saldo 200 with Descuento 300 gives
                            ' -100, so only the remaining 200 is deducted and 0 remains. When the
                            ' two are equal, SaldoActual is 0 and the Saldo branch deducts the
                            ' same amount.
                            SaldoActual = Saldo.Saldo - Saldo.Descuento
                            mCONCEPTOS.Item("63").Total += IIf(SaldoActual > 0, Saldo.Descuento, Saldo.Saldo)
                            ' If several balance records carry key "63", Total adds all of their
                            ' discounts, but Saldo is assigned rather than added, so it ends with
                            ' the last record's remainder.
                            mCONCEPTOS.Item("63").Saldo = IIf(SaldoActual > 0, SaldoActual, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when the value was captured; otherwise Total is left as it was. mSALDOS and
    ''' mANUALES are accepted but not read.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            If mCONCEPTOS.Item("64").Capturado = True Then
                If mCONCEPTOS.Item("64").Cap1 <> 0 Then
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
    ''' Same captured-only rule as concept 64: Cap1 becomes Total, zero resets it, and an uncaptured
    ''' item is left untouched.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise the charge is computed as 20% of a daily base multiplied by
    ''' the days in the period.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    ' Only the exact string "SI" selects the daily UMA. Any other value, including
                    ' lowercase or padded text, selects SalarioMinimoDf.
                    Dim xHabiMedia As Double = IIf(.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Only workers with a non-blank Referencia receive the computed charge; for
                    ' the rest, Total keeps its previous value. Example: a base of 100 over 15
                    ' days gives 100 * 0.2 * 15 = 300.
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        .Item("65").Total = xHabiMedia * 0.2 * mPERIODO.Dias
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only pattern as concept 64; the saldo collection is not consulted.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' First non-zero of Cap1, Cap2, Cap3 becomes Total; all zero leaves Total as it was.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' Cap1 is read as a count of days and priced at the worker's daily salary, while Cap2 and Cap3
    ''' are taken as amounts. Example: Cap1=3 with SueldoDiario 250 gives 750. Cap1=0 with Cap2=400
    ''' gives 400.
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
    ''' Uses the same Cap1 then Cap2 then Cap3 precedence as concept 61; no reset when all are zero.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero captured slot; a later slot is ignored whenever an earlier one is
    ''' non-zero.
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
    ''' Same captured-slot precedence; Total stays untouched when nothing was captured.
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
    ''' First non-zero of the three captured slots is copied to Total.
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
    ''' Same three-slot precedence as concept 61, with no fallback calculation.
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
    ''' <summary>
    ''' Captured-only: Cap1 or 0 when Capturado is true, otherwise no change. mSALDOS is not read.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' Same captured-only rule as concept 65I; balances are not consulted.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' First non-zero of Cap1, Cap2, Cap3 wins.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Same three-slot precedence; nothing is computed when all slots are zero.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Copies the first non-zero captured slot into Total.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' The balance collection is accepted but not read; only the captured slots decide Total, in
    ''' Cap1, Cap2, Cap3 order.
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
    ''' Same captured-slot precedence as concept 61.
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

    ''' <summary>
    ''' First non-zero captured slot becomes Total; otherwise Total is left unchanged.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' When captured, Cap1 is used as the rounding amount even if it is zero. Otherwise net pay is
    ''' rounded to a whole unit, and the removed fraction is stored in REDO and added to DEDU. This
    ''' must run after TOTA, CHEQ and DEDU are final, or a later formula would overwrite the rounded
    ''' values.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("REDO").Capturado = True Then
                    .Item("REDO").Total = .Item("REDO").Cap1
                Else
                    ' A payment type of EFECTIVO, compared case-insensitively after trimming,
                    ' rounds TOTA; every other payment type rounds CHEQ instead.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                        ' Math.Round rounds midpoints to even, so 2.5 becomes 2. Example: TOTA
                        ' 1234.56 rounds to 1235, REDO becomes -0.44 and DEDU drops by 0.44. TOTA
                        ' 1234.40 gives 1234, REDO 0.40 and DEDU rises by 0.40. REDO can therefore
                        ' be negative.
                        Dim xEntero As Double = Math.Round(.Item("TOTA").Total, 0)
                        Dim xDecimales As Double = .Item("TOTA").Total - xEntero
                        ' Rounding to two places removes binary floating-point residue left by the
                        ' subtraction, so REDO holds a clean cent amount.
                        xDecimales = Math.Round(xDecimales, 2)
                        .Item("REDO").Total = xDecimales
                        .Item("TOTA").Total = xEntero
                        .Item("DEDU").Total += .Item("REDO").Total
                    Else
                        ' Same split applied to the cheque amount. CHEQ becomes the whole part,
                        ' and the fraction moves to REDO and into DEDU.
                        Dim xEntero As Double = Math.Round(.Item("CHEQ").Total, 0)
                        Dim xDecimales As Double = .Item("CHEQ").Total - xEntero
                        xDecimales = Math.Round(xDecimales, 2)
                        .Item("REDO").Total = xDecimales
                        .Item("CHEQ").Total = xEntero
                        .Item("DEDU").Total += .Item("REDO").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days are set only from a captured Cap1; when nothing was captured, Total keeps its earlier
    ''' value.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only copy as DAGU, for the profit-sharing day count.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of the configured social-welfare concepts into concept 49. The exempt part
    ''' is capped at a daily base times the worked days, and the exempt and taxed parts are pushed
    ''' into the EXEN and PGR1 accumulators.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                Dim xTOP As Double
                Dim xControl As Object

                ' Days are the sum of the four day concepts. CInt rounds a fractional sum to the
                ' nearest even integer, so 14.5 becomes 14.
                Dim xDias As Integer = CInt(.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total + .Item("DPXP").Total)
                '                           HAY QUE TOMAR COMO BASE LOS DIAS REALES PARQUE DESDE AQUI SE USAN LOS DIAS DE GASTOS TAMBIEN
                xTOP = CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * xDias

                ' The cap keeps only its whole part. Example: a base of 108.57 over 15 days gives
                ' 1628.55, which is truncated to 1628.
                xTOP = Convert.ToDouble(Decimal.Truncate(xTOP))

                ' Concept 49 is accumulated with += and never reset here, so it must start at zero
                ' before the call. Running the formula twice would double the sum. Every listed
                ' key must exist, or the exception ends the formula early.
                For Each xControl In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(xControl).Total
                Next

                ' Example with a cap of 1628: a total of 2000 gives 1628 exempt and 372 taxed. A
                ' total of 1000 is fully exempt.
                Dim xEXENTO_49 As Double = IIf(.Item("49").Total <= xTOP, .Item("49").Total, xTOP)

                .Item("EX49").Total = xEXENTO_49
                ' EXEN and PGR1 are shared accumulators that also use +=, so they inherit the same
                ' run-once requirement.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)

                .Item("49").Exento = xEXENTO_49
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

End Class
