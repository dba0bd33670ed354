' Computes the deduction and day concepts of the payroll calculation, from concept 60 through the
' REDO rounding and the DAGU and DPTU day counts. Each method reads the captured inputs Cap1, Cap2
' and Cap3, the Capturado flag, and other concepts' Totals from the shared concept collection. It
' writes its result into that concept's Total rather than returning it, so the caller must run the
' methods in an order where the concepts they read are already final. Any exception is shown in a
' message box and swallowed, so the calculation goes on with whatever Totals were already written.
' d_REDO_REDONDEO_ rewrites the net pay and DEDU Totals, so it is meant to run after every
' deduction has been added in.
Imports MinetraCore.v5._2._5._2
Imports MinetraLogic.v5._2._5._2
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.ENTIDADES
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_REEF28
    Implements I_FORMULARIO
    ''' <summary>
    ''' Works out the concept 60 Total, which is either a captured amount or a fixed amount for
    ''' category "S" workers. The Trim call assumes CategoriaFactor is not Nothing; if it is, the
    ''' exception ends up in the message box.
    ''' </summary>
    Public Function d_60_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' A capture always wins, even a zero one: Capturado with Cap1 = 0 forces the Total
                ' to 0 rather than leaving the automatic amount in place.
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0
                    End If
                Else
                    ' With no capture, only category "S" workers get the automatic amount. For any
                    ' other category the Total keeps whatever it held before.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' DVIG, DVAC and DPEND must already be totalled, because the amount
                        ' applies only when their sum is positive. For example, 0 + 0 + 0 leaves
                        ' the Total unchanged, while 15 + 0 + 0 assigns the parameter value.
                        If (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) > 0 Then
                            .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the first non-zero capture in the order Cap1, Cap2, Cap3. For example, Cap1 = 0, Cap2 =
    ''' 150 and Cap3 = 200 gives 150. A negative capture counts as non-zero and is used as it
    ''' stands. When all three are zero the Total is not touched, so any earlier value survives.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Uses the same first-non-zero-capture rule as 60A: the first of Cap1, Cap2 or Cap3 that is
    ''' not zero becomes the Total, and all zeros leave the Total as it was.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Charges Cap1 days at the daily salary plus a fixed amount from Cap2. For example,
    ''' SueldoDiario = 400, Cap1 = 3 and Cap2 = 50 gives 400 * 3 + 50 = 1250. It ignores Capturado,
    ''' so the Total is rewritten on every run, and it becomes 0 when both captures are zero.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    ' The inner With makes .Item resolve against mCONCEPTOS. The salary is read
                    ' through the explicit mTRABAJADOR reference, not through the outer With.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a positive Cap1 becomes the Total. Zero or a negative value sets it to 0. This happens
    ''' whether or not the concept is marked Capturado.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' Acts only when the concept is captured. Then a non-zero Cap1 becomes the Total, and a zero
    ''' Cap1 clears the Total to 0. Without a capture the Total keeps its previous value.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' Either a captured amount, or 20% of a daily minimum-type base multiplied by the period's
    ''' days. The nested With blocks are not relied on, because every access is fully qualified.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' A capture overrides the formula, and a zero Cap1 forces 0.
                        If mCONCEPTOS.Item("65").Capturado Then
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            ' AplicaUma must equal "SI" exactly to choose the UMA_Diario base; any
                            ' other value falls back to SalarioMinimoDf. IIf evaluates both
                            ' arguments and returns Object, which is converted to Double here.
                            Dim mSM As Double = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The formula applies only when Referencia is not blank. For example,
                            ' mSM = 100 and Dias = 15 gives 100 * 0.2 * 15 = 300. A blank
                            ' Referencia leaves the Total unchanged.
                            If mTRABAJADOR.Referencia.Trim <> "" Then
                                mCONCEPTOS.Item("65").Total = mSM * 0.2 * mPERIODO.Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 becomes the Total, and a zero capture clears it to 0. When the concept is not
    ''' captured, nothing changes.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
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
    ''' Uses the first non-zero of Cap1, Cap2 or Cap3 as the Total. When all three are zero the
    ''' previous Total is left in place.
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
    ''' Values Cap1 days at the worker's daily salary and adds the amount in Cap2. For example, 2
    ''' days at 350 plus 0 gives 700. It runs regardless of Capturado, so zero captures yield a
    ''' Total of 0.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap1 * .SueldoDiario + mCONCEPTOS.Item("65C").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the first non-zero capture in the order Cap1, Cap2, Cap3. With all three zero the Total
    ''' is left unchanged.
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
    ''' Uses the same cascade as the other plain deductions: the first non-zero of Cap1, Cap2 or
    ''' Cap3 wins.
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
    ''' Uses the first non-zero capture in the order Cap1, Cap2, Cap3. With all three zero the
    ''' previous Total is kept.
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
    ''' Uses the first non-zero of Cap1, Cap2 or Cap3 as the Total. With all three zero the Total is
    ''' left unchanged.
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
    ''' Uses the first non-zero capture in the order Cap1, Cap2, Cap3. With all three zero the
    ''' previous Total is kept.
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
    ''' Acts only when the concept is captured: Cap1 becomes the Total, and a zero Cap1 sets the
    ''' Total to 0.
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
    ''' Acts only when the concept is captured: Cap1 becomes the Total, and a zero Cap1 sets the
    ''' Total to 0. Without a capture the Total keeps its previous value.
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
    ''' <summary>
    ''' Depends on concept 56 already holding its final Total for this run. When that Total is zero,
    ''' this deduction is forced to 0 whatever was captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    ' When captured, the first non-zero of Cap1, Cap2 or Cap3 is used. If all
                    ' three are zero the last branch assigns Cap1, which is 0 at that point.
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Without a capture, a fixed amount of 13 is charged whenever concept 56
                        ' is non-zero.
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
    ''' Uses the first non-zero capture in the order Cap1, Cap2, Cap3. With all three zero the Total
    ''' stays as it was.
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
    ''' Uses the first non-zero of Cap1, Cap2 or Cap3 as the Total. When none is set, the Total is
    ''' not touched.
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
    ''' Uses the first non-zero capture in the order Cap1, Cap2, Cap3. With all three zero the
    ''' previous Total is kept.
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
    ''' Uses the first non-zero of Cap1, Cap2 or Cap3. A negative capture is taken as it stands, so
    ''' the sign of the adjustment comes straight from the input.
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
    ''' Uses the first non-zero capture in the order Cap1, Cap2, Cap3. With all three zero the Total
    ''' is left unchanged.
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
    ''' Uses the first non-zero of Cap1, Cap2 or Cap3 as the Total. With all three zero the previous
    ''' Total remains.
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
    ''' Acts only when the concept is captured. Cap1 is a number of hours charged at one eighth of
    ''' the daily salary, and Cap2 is a direct amount used only when Cap1 is zero.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("79")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Divides the daily salary by 8 to get an hourly rate. For example,
                        ' SueldoDiario = 400 and Cap1 = 3 gives 400 / 8 * 3 = 150.
                        .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        ' When the concept is captured but both inputs are zero, the Total is
                        ' cleared explicitly rather than kept.
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net amount of the worker's payment type to whole units. It moves the removed
    ''' cents into REDO and adds the same amount to DEDU, so the new net plus REDO still equals the
    ''' old net.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mCONCEPTOS
                Dim mTo As Double
                Dim mDecimales As Double
                Dim mConcep As CLS_CONCEPTO
                ' The payment type is trimmed and upper-cased before comparing, so " efectivo "
                ' matches. Any type other than the three listed changes nothing and leaves REDO as
                ' it was. A Nothing TipoPago raises an exception that ends up in the message box.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with 0 digits uses banker's rounding by default, so an exact .5
                    ' goes to the even neighbour. For example, 1234.5 becomes 1234 and 1235.5
                    ' becomes 1236.
                    mTo = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the original amount minus the rounded amount. For example,
                    ' 1234.56 gives 1234.56 - 1235 = -0.44, and 1234.40 gives +0.40.
                    mDecimales = .Item("TOTA").Total - mTo
                    ' Rounding to two decimals removes floating-point noise from the subtraction,
                    ' so REDO holds a clean cents value.
                    mDecimales = Math.Round(mDecimales, 2)
                    .Item("REDO").Total = mDecimales
                    .Item("TOTA").Total = mTo
                    mConcep = .Item("DEDU")
                    ' DEDU absorbs the rounding difference. In the example above, DEDU drops by
                    ' 0.44 while TOTA rises by 0.44. A second call finds a whole amount, sets REDO
                    ' to 0 and adds nothing more to DEDU.
                    mConcep.Total = mConcep.Total + .Item("REDO").Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    ' The cheque branch applies the same rounding and transfer steps to CHEQ
                    ' instead of TOTA.
                    mTo = Math.Round(.Item("CHEQ").Total, 0)
                    mDecimales = .Item("CHEQ").Total - mTo
                    mDecimales = Math.Round(mDecimales, 2)
                    .Item("REDO").Total = mDecimales
                    .Item("CHEQ").Total = mTo
                    mConcep = .Item("DEDU")
                    mConcep.Total = mConcep.Total + .Item("REDO").Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    ' The card branch applies the same rounding and transfer steps to TARJ.
                    mTo = Math.Round(.Item("TARJ").Total, 0)
                    mDecimales = .Item("TARJ").Total - mTo
                    mDecimales = Math.Round(mDecimales, 2)
                    .Item("REDO").Total = mDecimales
                    .Item("TARJ").Total = mTo
                    mConcep = .Item("DEDU")
                    mConcep.Total = mConcep.Total + .Item("REDO").Total
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured day count straight into the Total, including a zero capture. When the
    ''' concept is not captured, the Total keeps its previous value.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Copies the captured day count into the Total only when the concept is captured. Otherwise
    ''' the existing Total is left untouched.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
End Class
