' Computes deduction concepts 60 to 79, the rounding concept REDO and the day counts DAGU and DPTU
' for one worker in one period, inside a partial class that implements I_FORMULARIO. Each method
' reads captured inputs (Capturado, Cap1, Cap2, Cap3) from the concept collection, keyed by
' concept code, and writes its result into that concept's Total rather than returning it. Some
' formulas read the Totals of other concepts (DVIG, DVAC, DPEND, 56, TOTA, CHEQ, TARJ, DEDU), so
' those must be filled in before the dependent method runs. d_REDO_REDONDEO_ rewrites the net pay
' concept and DEDU, so it belongs after those totals are final. Every method catches its own
' exceptions and shows them in a message box.
Imports System.Math
Imports Procesos.ProcesosCalculo.Estructuras
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procesos.ProcesosCalculo
Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO



    ''' <summary>
    ''' Life insurance for concept 60. A captured Cap1 wins; otherwise only unionized workers
    ''' (CategoriaFactor "S") with some counted days get the fixed amount. In every other uncaptured
    ''' case Total keeps whatever value it already had.
    ''' </summary>
    Public Function d_60_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                ' The captured branch always ends with Total equal to Cap1, because a zero Cap1
                ' also yields 0.
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0
                    End If
                Else
                    ' aqui se calcula
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' The day concepts are only tested for a positive sum, and the amount is
                        ' not prorated. With DVIG 7, DVAC 0 and DPEND 0 the sum is 7, so the full
                        ' SeguroVidaSindicato is charged, the same as for 15 days.
                        If .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total > 0 Then
                            .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            ' An exception is shown with the method name in front and is not rethrown, so the
            ' method returns normally. Totals written before the failure stay as they are.
            MessageBox.Show("d_60_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-nonzero rule shared by many concepts below: Total takes Cap1, else Cap2, else Cap3.
    ''' With Cap1 0, Cap2 150 and Cap3 80 the result is 150. When all three are zero Total is not
    ''' reset and keeps its previous value.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as d_60A_SEG_VIDA_CONFI_, applied to concept 60B.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Concept 61 is always overwritten, with no Capturado check. Cap1 counts days at the worker's
    ''' daily salary and Cap2 adds a fixed amount on top.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' The inner With makes the leading dot refer to mCONCEPTOS, so the salary is
                    ' read explicitly from mTRABAJADOR. With SueldoDiario 300, Cap1 2 and Cap2 50:
                    ' 300 * 2 + 50 = 650.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a positive Cap1 is used. A zero or negative Cap1 gives 0, and Capturado is not
    ''' consulted.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try

            If mCONCEPTOS.Item("62").Cap1 > 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 64A changes only when captured, and then it takes Cap1. An uncaptured 64A keeps its
    ''' previous Total.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' A captured Cap1 overrides the formula. Otherwise the charge is 20% of a daily base times the
    ''' period's days, and it applies only to workers whose Referencia is not blank.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("65").Capturado = True Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    ' The base is UMA_Diario only when AplicaUma is exactly "SI"; any other text,
                    ' including lowercase, selects SalarioMinimoDf. IIf evaluates both arguments
                    ' and returns Object, which is converted to Double here.
                    Dim mBaseUMA As Double = IIf(.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        ' With a base of 100 and a 15-day period: 100 * 0.2 * 15 = 300. A blank
                        ' Referencia leaves Total unchanged.
                        .Item("65").Total = mBaseUMA * 0.2 * mPERIODO.Dias
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only rule as d_64A_CAJA_DE_AHORRO_DIC_, applied to concept 65A.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' First-nonzero rule over Cap1, Cap2 and Cap3 for concept 65B. Total is left untouched when
    ''' all three are zero.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Same day-times-salary-plus-amount formula as d_61_ANTICIPO_SUELDO_, applied to concept 65C.
    ''' It always overwrites Total.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' With Cap1 3, SueldoDiario 200 and Cap2 0: 3 * 200 + 0 = 600.
                    mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario + mCONCEPTOS.Item("65C").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-nonzero rule for concept 65D.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' First-nonzero rule for concept 65E.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' First-nonzero rule for concept 65F.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' First-nonzero rule for concept 65G.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' First-nonzero rule for concept 65H.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Captured-only rule for concept 65I: Cap1 when captured, otherwise the existing Total is
    ''' kept.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' Captured-only rule for concept 65J: Cap1 when captured, otherwise the existing Total is
    ''' kept.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' Depends on concept 56 having been computed first. A zero Total in 56 forces 66 to 0
    ''' regardless of capture. A nonzero 56 uses the captured values, or a fixed 13 when nothing was
    ''' captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Only the Total of 56 is tested, so a negative value also enables this deduction.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' This branch is reached only when Cap1, Cap2 and Cap3 are all zero,
                            ' so a captured but empty 66 yields 0 instead of the fixed amount.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' The fixed 13 does not depend on salary, period days or mANUALES.
                        .Item("66").Total = 13
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-nonzero rule for concept 66A.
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
    ''' First-nonzero rule for concept 66B.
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
    ''' First-nonzero rule for concept 66C.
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

    ''' <summary>
    ''' First-nonzero rule for concept 67. Because it assigns whatever is captured, a negative
    ''' captured value passes through unchanged.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' First-nonzero rule for concept 68.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' First-nonzero rule for concept 69.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Concept 79 is computed only when captured. Cap1 is read as a number of hours priced at an
    ''' eighth of the daily salary, Cap2 as a direct amount, and 0 when both are empty.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("79")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' With SueldoDiario 400 and Cap1 3: 400 / 8 * 3 = 150. Cap1 takes
                        ' precedence, so Cap2 is ignored whenever Cap1 is nonzero.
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
    ''' Rounds the worker's net pay to a whole amount in the concept that matches TipoPago (EFECTIVO
    ''' to TOTA, CHEQUE to CHEQ, TARJETA to TARJ). The leftover fraction is stored in REDO and added
    ''' to DEDU. TipoPago is trimmed and uppercased, and any other value leaves all three concepts
    ''' and REDO untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mEntero As Double
                Dim mDecimal As Double
                Dim miCONCEPTO As CLS_CONCEPTO


                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round with zero digits uses round-half-to-even by default, so 1234.5
                    ' becomes 1234 while 1235.5 becomes 1236.
                    mEntero = Math.Round(.Item("TOTA").Total, 0)

                    ' The residual is signed. TOTA 1234.38 rounds to 1234 with residual +0.38,
                    ' while 1234.56 rounds to 1235 with residual -0.44. Rounding to two decimals
                    ' removes floating-point noise from the subtraction.
                    mDecimal = .Item("TOTA").Total - mEntero
                    mDecimal = Math.Round(mDecimal, 2)

                    ' REDO must be taken before TOTA is overwritten on the next step; swapping
                    ' them would always yield a zero residual.
                    .Item("REDO").Total = mDecimal

                    .Item("TOTA").Total = mEntero

                    ' DEDU grows by a positive residual and shrinks by a negative one. A second
                    ' call finds TOTA already whole, so it sets REDO to 0 and leaves DEDU as the
                    ' first call adjusted it.
                    miCONCEPTO = .Item("DEDU")
                    miCONCEPTO.Total = miCONCEPTO.Total + .Item("REDO").Total


                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                    ' Same rounding as the EFECTIVO branch, but applied to CHEQ.
                    mEntero = Math.Round(.Item("CHEQ").Total, 0)

                    mDecimal = .Item("CHEQ").Total - mEntero
                    mDecimal = Math.Round(mDecimal, 2)

                    .Item("REDO").Total = mDecimal

                    .Item("CHEQ").Total = mEntero

                    miCONCEPTO = .Item("DEDU")
                    miCONCEPTO.Total = miCONCEPTO.Total + .Item("REDO").Total


                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then

                    ' Same rounding as the EFECTIVO branch, but applied to TARJ.
                    mEntero = Math.Round(.Item("TARJ").Total, 0)

                    mDecimal = .Item("TARJ").Total - mEntero
                    mDecimal = Math.Round(mDecimal, 2)

                    .Item("REDO").Total = mDecimal

                    .Item("TARJ").Total = mEntero

                    miCONCEPTO = .Item("DEDU")
                    miCONCEPTO.Total = miCONCEPTO.Total + .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo days come only from capture: Total is set to Cap1, even when that is zero. An
    ''' uncaptured DAGU keeps its previous Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' PTU days follow the same rule as DAGU: Total equals the captured Cap1, and an uncaptured
    ''' DPTU is left unchanged.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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


End Class
