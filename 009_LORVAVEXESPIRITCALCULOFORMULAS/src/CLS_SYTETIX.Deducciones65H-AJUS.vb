' Computes the Total of individual payroll deduction concepts for one worker. Each method reads
' the capture fields Cap1, Cap2 and Cap3 and the Capturado flag of one keyed entry in the concept
' collection, then writes the result back into that entry's Total. Most methods take the first
' nonzero capture; a few derive the amount from other concepts, annual or monthly accumulations,
' or the worker's daily salary. Results travel only through the shared collection objects, so a
' method that reads another concept's Total, such as 68 reading 45, depends on that concept having
' been computed earlier in the same run. Every method catches its own exceptions and shows them in
' a message box, so one failing concept does not stop the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO.NOMINAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero capture in the order Cap1, Cap2, Cap3 and stores it as the 65H
    ''' Total, without checking Capturado. For example, Cap1 = 0, Cap2 = 150, Cap3 = 80 gives 150.
    ''' When all three are zero, no branch runs and Total keeps whatever value it already held.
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
            ' An exception from a lookup or assignment is reported in a message box and swallowed,
            ' so the caller continues with the 65H Total as it stood before the failure.
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 65I is marked Capturado: Total becomes Cap1, or 0 when Cap1 is zero, so Cap2
    ''' and Cap3 are never consulted. When the entry is not captured, the method writes nothing and
    ''' Total is left as it was.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        ' Explicit reset: a captured entry with Cap1 = 0 yields a Total of 0
                        ' rather than keeping an earlier amount.
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only rule as 65I, applied to entry 65J. Captured with Cap1 = 120 gives Total
    ''' 120, captured with Cap1 = 0 gives 0, and not captured leaves Total untouched.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    ''' The Total for 66 comes only from Cap1 of a captured entry. Cap2 and Cap3 play no part, and
    ''' an uncaptured entry keeps its previous Total.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'Si es FUNCIONARIO el concepto capturable no tendra valor, 
            'Si es EMPLEADO , si tendra valor el concepto capturable y el resultado sera el valor capturado.
            With mCONCEPTOS
                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        .Item("66").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-nonzero cascade over Cap1, Cap2, Cap3 for 66A, regardless of Capturado; when all three
    ''' are zero, Total is unchanged.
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
    ''' Same cascade for 66B; the keyed entry read and written is the only difference from 66A.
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
    ''' Same cascade for 67. A negative capture counts as nonzero, so Cap1 = -50 becomes the Total
    ''' ahead of any positive Cap2.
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
    ''' Two paths for 68. A captured entry takes the first nonzero of Cap1, Cap2, Cap3, falling back
    ''' to 0, while an uncaptured entry copies the Total of concept 45 when that Total is positive.
    ''' The With block binds the 68 entry once, so every unqualified member below refers to it.
    ''' </summary>
    Public Function d_68_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("68")
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        ' Captured but all three fields are zero: Total is forced to 0, unlike the
                        ' uncaptured path, which may leave it as it was.
                        .Total = 0.0
                    End If
                Else
                    'Sumar el ValesDeDespensa de CxC
                    If mCONCEPTOS("45").Total > 0.0# Then
                        ' Concept 45 must already hold its Total for this pass. If that Total is
                        ' zero or negative, the 68 Total is left as it was; for example, 45 = 0
                        ' keeps the earlier 68 value.
                        .Total = mCONCEPTOS("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_ValesDespensa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same entry 68 as d_68_ValesDespensa, but with the unconditional cascade, ignoring
    ''' Capturado and concept 45. Whichever of the two runs later determines the final 68 Total.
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
    ''' Cascade for 69: Cap1 wins whenever it is nonzero, then Cap2, then Cap3. With Cap1 = 0, Cap2
    ''' = 0, Cap3 = 40, the Total is 40.
    ''' </summary>
    Public Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_69_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured entries for 70 take the first nonzero capture, or 0 when all are zero; uncaptured
    ''' entries keep their Total.
    ''' </summary>
    Public Function d_70_CXC_EMPLEADOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("70")
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
                ' Exento and Gravado are zeroed on every call, captured or not, so both are 0
                ' after a normal return, whatever Total holds.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_CXC_EMPLEADOS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the capture when one exists; otherwise it derives the amount from annual accumulations
    ''' held in mACUMULADOS rather than from the current-period collection.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry takes Cap1 even when it is zero, so Cap2 and Cap3 are consulted
                ' only for an uncaptured entry whose Cap1 is 0.
                If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                    .Item("71").Total = .Item("71").Cap1
                ElseIf .Item("71").Cap2 <> 0 Then
                    .Item("71").Total = .Item("71").Cap2
                ElseIf .Item("71").Cap3 <> 0 Then
                    .Item("71").Total = .Item("71").Cap3
                Else
                    ' Fallback: twice the annual accumulation of 54, less the annual accumulations
                    ' of 71, 44 and 44A. Example: 54 = 1000, 71 = 300, 44 = 500, 44A = 200 gives
                    ' 2000 - 300 - 500 - 200 = 1000. No floor is applied, so the result can be
                    ' negative.
                    .Item("71").Total = (mACUMULADOS.Item("54").AcumuladoAnual * 2) - mACUMULADOS.Item("71").AcumuladoAnual - mACUMULADOS.Item("44").AcumuladoAnual - mACUMULADOS.Item("44A").AcumuladoAnual
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 72 takes Cap1 as is. Otherwise, when CategoriaFactor is "S" and the current DVIG
    ''' Total is positive, Total is a fixed factor times a day balance built from current Totals
    ''' plus AcumuladoMensual values in mANUALES. Every other case gets 0.
    ''' </summary>
    Public Function d_72_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor = "S" And .Item("DVIG").Total > 0 Then
                    ' The multiplier is a fixed constant here; it is not read from the worker, the
                    ' period or the collections.
                    Dim FactorTransporte As Double = 22.4
                    Dim FactorSuma As Double = 0
                    Dim FactorResta As Double = 0
                    ' Each count adds the current-period Total to the AcumuladoMensual of the same
                    ' key in mANUALES, so the balance includes both.
                    FactorSuma = .Item("DVIG").Total + mANUALES.Item("DVIG").AcumuladoMensual
                    FactorResta = .Item("DAUS").Total + mANUALES.Item("DAUS").AcumuladoMensual
                    FactorResta += .Item("DIPE").Total + mANUALES.Item("DIPE").AcumuladoMensual
                    FactorResta += .Item("DIAST").Total + mANUALES.Item("DIAST").AcumuladoMensual
                    FactorResta += .Item("DINCAP").Total + mANUALES.Item("DINCAP").AcumuladoMensual

                    ' Balance = DVIG minus DAUS, DIPE, DIAST and DINCAP. Example: DVIG 7 + 8 = 15,
                    ' DAUS 1 + 0 = 1, others 0 gives 14, and 22.4 * 14 = 313.6. Nothing clamps the
                    ' balance, so larger subtractions yield a negative Total.
                    FactorSuma = FactorSuma - FactorResta

                    .Item("72").Total = FactorTransporte * FactorSuma
                Else
                    ' Neither captured nor eligible: Total is reset to 0.
                    .Item("72").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_TRANSPORTE() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 73 is computed. A nonzero Cap1 is multiplied by the worker's SueldoDiario;
    ''' for example, Cap1 = 2 and SueldoDiario = 350 give 700. Otherwise a nonzero Cap2 is used
    ''' directly as an amount. Cap3 is not consulted, and when both Cap1 and Cap2 are zero or the
    ''' entry is uncaptured, Total is unchanged.
    ''' </summary>
    Public Function d_73_SUELDOPAGADODEMAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("73").Capturado Then
                    If .Item("73").Cap1 <> 0.0# Then
                        .Item("73").Total = .Item("73").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("73").Cap2 <> 0.0# Then
                        .Item("73").Total = .Item("73").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_SUELDOPAGADODEMAS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured AJUS takes Cap1 verbatim, including zero or a negative value; an uncaptured one
    ''' is left alone.
    ''' </summary>
    Public Function d_AJUS_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("AJUS").Capturado Then
                    .Item("AJUS").Total = .Item("AJUS").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 81 over Cap1, Cap2, Cap3, independent of Capturado; when all three are zero,
    ''' Total is unchanged.
    ''' </summary>
    Public Function d_81_DESCUENTO_GAFFETE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Cap1 <> 0 Then
                    .Item("81").Total = .Item("81").Cap1
                ElseIf .Item("81").Cap2 <> 0 Then
                    .Item("81").Total = .Item("81").Cap2
                ElseIf .Item("81").Cap3 <> 0 Then
                    .Item("81").Total = .Item("81").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_DESCUENTO_GAFFETE() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 81A, identical in order and fallthrough to the one for 81.
    ''' </summary>
    Public Function d_81A_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81A").Cap1 <> 0 Then
                    .Item("81A").Total = .Item("81A").Cap1
                ElseIf .Item("81A").Cap2 <> 0 Then
                    .Item("81A").Total = .Item("81A").Cap2
                ElseIf .Item("81A").Cap3 <> 0 Then
                    .Item("81A").Total = .Item("81A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81A_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only cascade for 81B with a 0 fallback, the same shape as the 70 method.
    ''' </summary>
    Public Function d_81B_AnticipoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("81B")
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
                ' Exento and Gravado are cleared on each call, even when nothing is captured.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_81B_AnticipoNomina : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule for 82: captured entries get the first nonzero capture or 0, and Exento and
    ''' Gravado are zeroed afterwards in every case.
    ''' </summary>
    Public Function d_82_Responsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("82")
                If .Capturado Then
                    If .Cap1 <> 0.0# Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0.0# Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0# Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_Responsabilidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82A. Entries 82A through 82K each have their own method with the same Cap1,
    ''' Cap2, Cap3 precedence, and none of them checks Capturado.
    ''' </summary>
    Public Function d_82A_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82A").Cap1 <> 0 Then
                    .Item("82A").Total = .Item("82A").Cap1
                ElseIf .Item("82A").Cap2 <> 0 Then
                    .Item("82A").Total = .Item("82A").Cap2
                ElseIf .Item("82A").Cap3 <> 0 Then
                    .Item("82A").Total = .Item("82A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82A_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82B. A Cap1 of 0 hands precedence to Cap2, even when Cap3 is larger.
    ''' </summary>
    Public Function d_82B_GORROS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82B").Cap1 <> 0 Then
                    .Item("82B").Total = .Item("82B").Cap1
                ElseIf .Item("82B").Cap2 <> 0 Then
                    .Item("82B").Total = .Item("82B").Cap2
                ElseIf .Item("82B").Cap3 <> 0 Then
                    .Item("82B").Total = .Item("82B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82B_GORROS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82C, ignoring Capturado like the other lettered 82 methods.
    ''' </summary>
    Public Function d_82C_EPO_TRAB(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82C").Cap1 <> 0 Then
                    .Item("82C").Total = .Item("82C").Cap1
                ElseIf .Item("82C").Cap2 <> 0 Then
                    .Item("82C").Total = .Item("82C").Cap2
                ElseIf .Item("82C").Cap3 <> 0 Then
                    .Item("82C").Total = .Item("82C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82C_GORROS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82D. A failed lookup or assignment is reported and swallowed, leaving the 82D
    ''' Total as it was.
    ''' </summary>
    Public Function d_82D_CUCHILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82D").Cap1 <> 0 Then
                    .Item("82D").Total = .Item("82D").Cap1
                ElseIf .Item("82D").Cap2 <> 0 Then
                    .Item("82D").Total = .Item("82D").Cap2
                ElseIf .Item("82D").Cap3 <> 0 Then
                    .Item("82D").Total = .Item("82D").Cap3
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_82D_CUCHILLO() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82E. Values are compared with 0 exactly, so any nonzero amount, such as 0.01,
    ''' takes precedence over later fields.
    ''' </summary>
    Public Function d_82E_TERMOMETR0S(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82E").Cap1 <> 0 Then
                    .Item("82E").Total = .Item("82E").Cap1
                ElseIf .Item("82E").Cap2 <> 0 Then
                    .Item("82E").Total = .Item("82E").Cap2
                ElseIf .Item("82E").Cap3 <> 0 Then
                    .Item("82E").Total = .Item("82E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82E_TERMOMETR0S() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82F over Cap1, Cap2, Cap3.
    ''' </summary>
    Public Function d_82F_VASOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82F").Cap1 <> 0 Then
                    .Item("82F").Total = .Item("82F").Cap1
                ElseIf .Item("82F").Cap2 <> 0 Then
                    .Item("82F").Total = .Item("82F").Cap2
                ElseIf .Item("82F").Cap3 <> 0 Then
                    .Item("82F").Total = .Item("82F").Cap3
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_82F_VASOS() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82G. If all three captures are zero, the entry keeps its previous Total.
    ''' </summary>
    Public Function d_82G_JALADOR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82G").Cap1 <> 0 Then
                    .Item("82G").Total = .Item("82G").Cap1
                ElseIf .Item("82G").Cap2 <> 0 Then
                    .Item("82G").Total = .Item("82G").Cap2
                ElseIf .Item("82G").Cap3 <> 0 Then
                    .Item("82G").Total = .Item("82G").Cap3
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_82G_JALADOR() : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82H with the same precedence and fallthrough.
    ''' </summary>
    Public Function d_82H_MISCELANEO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82H").Cap1 <> 0 Then
                    .Item("82H").Total = .Item("82H").Cap1
                ElseIf .Item("82H").Cap2 <> 0 Then
                    .Item("82H").Total = .Item("82H").Cap2
                ElseIf .Item("82H").Cap3 <> 0 Then
                    .Item("82H").Total = .Item("82H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82H_MISCELANEO() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82I with the same precedence and fallthrough.
    ''' </summary>
    Public Function d_82I_GAFETE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82I").Cap1 <> 0 Then
                    .Item("82I").Total = .Item("82I").Cap1
                ElseIf .Item("82I").Cap2 <> 0 Then
                    .Item("82I").Total = .Item("82I").Cap2
                ElseIf .Item("82I").Cap3 <> 0 Then
                    .Item("82I").Total = .Item("82I").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82I_GAFETE() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82J with the same precedence and fallthrough.
    ''' </summary>
    Public Function d_82J_CANDADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82J").Cap1 <> 0 Then
                    .Item("82J").Total = .Item("82J").Cap1
                ElseIf .Item("82J").Cap2 <> 0 Then
                    .Item("82J").Total = .Item("82J").Cap2
                ElseIf .Item("82J").Cap3 <> 0 Then
                    .Item("82J").Total = .Item("82J").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82J_CANDADO() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cascade for 82K. Like its siblings, it writes only the 82K Total and leaves Capturado,
    ''' Exento and Gravado untouched.
    ''' </summary>
    Public Function d_82K_ALCOHOLIMETRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82K").Cap1 <> 0 Then
                    .Item("82K").Total = .Item("82K").Cap1
                ElseIf .Item("82K").Cap2 <> 0 Then
                    .Item("82K").Total = .Item("82K").Cap2
                ElseIf .Item("82K").Cap3 <> 0 Then
                    .Item("82K").Total = .Item("82K").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82K_ALCOHOLIMETRO() : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
