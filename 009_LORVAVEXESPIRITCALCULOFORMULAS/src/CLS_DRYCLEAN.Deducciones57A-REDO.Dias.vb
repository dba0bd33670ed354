' Payroll deductions and absence day counts for one worker, all computed on a concept collection
' keyed by code strings such as "58" or "TOTA". Most methods let a manual capture (Capturado, Cap1
' to Cap3) set a concept's Total; otherwise they derive it from worker, period and global
' parameters in gPARAMS02. Several methods read Totals that other code must already have filled
' in: 46A to 46D, the 01/02/20 family, 56, PERC, TOTA and DEDU. So the caller has to run those
' first, and d_REDO_REDONDEO_ after TOTA and DEDU are final. Each method catches its own
' exceptions and shows them in a message box, so a failure never stops the run.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
#Region "IMPORTACIONES"

Imports MINETRA_APP
Imports LORVAVEX.CLASES_CONCEPTOS
Imports LORVAVEX.ZALBENO.Procesos
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_CALCULOS


Imports LORVAVEX.ZALBENO.MOD_TABLAS


#End Region ' IMPORTACIONES

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_DRYCLEAN
        Implements I_FORMULARIO


        '57A'-----------------------------------------------------------------------------------------------------------
        Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Pass-through for 57A that also feeds PGR1. The Total is either the captured Cap1 or
            ' whatever value the concept already held.
            Try
                With mCONCEPTOS
                    ' When 57A is not captured its Total is not reset here, so the value comes
                    ' from earlier code or an earlier call.
                    If (.Item("57A").Capturado) Then
                        .Item("57A").Total = .Item("57A").Cap1
                    End If

                    ' PGR1 is accumulated, not assigned. Running this twice for the same worker
                    ' adds 57A twice, so PGR1 must hold only the sum built so far when this runs.
                    .Item("PGR1").Total += .Item("57A").Total
                    ' Exento is forced to zero, so Gravado equals the full Total. For example,
                    ' Cap1 150 gives Total 150, Exento 0, Gravado 150, and PGR1 grows by 150.
                    .Item("57A").Exento = 0
                    .Item("57A").Gravado = .Item("57A").Total - .Item("57A").Exento
                End With
            Catch ex As Exception
                ' The exception is not rethrown. Fields written before the failure keep their new
                ' values, for example 57A.Total already set while PGR1 is not yet increased.
                MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out the 58 amount from a capture, a percentage of a salary base, or a flat
        ''' parameter amount. Any worker who fails a condition ends with 0 because of the reset at
        ''' the start.
        ''' </summary>
        Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    With mPERIODO
                        ' Resetting first means a non-captured worker who misses any of the nested
                        ' conditions below is left at 0, not at a stale value.
                        mCONCEPTOS.Item("58").Total = 0

                        ' A captured 58 wins outright. A capture with Cap1 of 0 deliberately gives
                        ' a Total of 0 and skips the automatic calculation.
                        If (mCONCEPTOS.Item("58").Capturado) Then
                            If (mCONCEPTOS.Item("58").Cap1 <> 0) Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            Else : mCONCEPTOS.Item("58").Total = 0
                            End If

                            Exit Function
                        End If

                        ' Inside the nested With blocks, .Categoria binds to mPERIODO, the
                        ' innermost With, so this tests the period's category and not the
                        ' worker's.
                        If Mid(.Categoria, 1, 1) = "S" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                ' When any of 46A to 46D has a nonzero Total, no fee is computed
                                ' and 58 stays 0. Those four Totals must therefore be calculated
                                ' before this method.
                                If (mCONCEPTOS.Item("46A").Total + mCONCEPTOS.Item("46B").Total + mCONCEPTOS.Item("46C").Total + mCONCEPTOS.Item("46D").Total) = 0 Then
                                    ' A nonzero CuotaSindPuesto on the worker selects the
                                    ' percentage path. Zero falls back to the flat amount from the
                                    ' global parameters.
                                    If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                        ' The base is the sum of the Totals of 01, 02, 20 and 02A
                                        ' through 02K. All of them must already be computed,
                                        ' because missing ones count as whatever Total they
                                        ' currently hold.
                                        Dim mBaseCuota As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total + mCONCEPTOS.Item("20").Total
                                        mBaseCuota += mCONCEPTOS.Item("02A").Total + mCONCEPTOS.Item("02B").Total + mCONCEPTOS.Item("02C").Total
                                        mBaseCuota += mCONCEPTOS.Item("02D").Total + mCONCEPTOS.Item("02E").Total + mCONCEPTOS.Item("02F").Total
                                        mBaseCuota += mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02H").Total + mCONCEPTOS.Item("02I").Total
                                        mBaseCuota += mCONCEPTOS.Item("02J").Total + mCONCEPTOS.Item("02K").Total
                                        ' CuotaSindPuesto is used directly as a multiplier. For
                                        ' example, a base of 3000 with CuotaSindPuesto 0.02 gives
                                        ' 60.
                                        mCONCEPTOS.Item("58").Total = mBaseCuota * mTRABAJADOR.CuotaSindPuesto
                                    Else
                                        ' The flat amount is taken as is, with no link to the
                                        ' worker's earnings.
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With

            Catch ex As Exception
                MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets 58A from a capture, or charges InscripcionSindical once for category-S workers with
        ''' no annual PERC yet.
        ''' </summary>
        Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' A capture with Cap1 of 0 gives a Total of 0 and suppresses the automatic
                    ' charge.
                    If (.Item("58A").Capturado) Then
                        If (.Item("58A").Cap1 <> 0) Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else : .Item("58A").Total = 0
                        End If
                    Else
                        ' The charge applies only while the annual PERC accumulation is exactly 0.
                        ' Once PERC has accumulated anything, this branch leaves 58A.Total
                        ' untouched, with no reset. VB's And evaluates both operands, so
                        ' CategoriaFactor.Trim runs even when the PERC test is false.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                            .Item("58A").Total = gPARAMS02.InscripcionSindical
                        End If
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' 58B only ever comes from a capture. Non-captured workers end with 0.
        ''' </summary>
        Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' The reset makes the non-captured result 0 instead of a value left over from
                    ' an earlier worker or run.
                    .Item("58B").Total = 0

                    ' A captured Cap1 of 0 still yields 0. Exit Function only ends the method
                    ' early, since nothing follows it.
                    If (.Item("58B").Capturado) Then
                        If (.Item("58B").Cap1 <> 0) Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else : .Item("58B").Total = 0
                        End If
                        Exit Function
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets 59 from a capture, or as a percentage of SalarioMinimoDf, depending on the worker's
        ''' extra-data flag and CategoriaFactor.
        ''' </summary>
        Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        ' SalarioMinimoDf is read once and becomes the base for both percentage
                        ' rates below.
                        Dim mCursoArraySueldoMinimo As Double = gPARAMS02.SalarioMinimoDf
                        mCONCEPTOS.Item("59").Total = 0

                        ' A capture overrides everything. Cap1 of 0 gives 0 and skips the
                        ' automatic rate.
                        If (mCONCEPTOS.Item("59").Capturado) Then
                            If (mCONCEPTOS.Item("59").Cap1 <> 0) Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else : mCONCEPTOS.Item("59").Total = 0
                            End If

                            Exit Function
                        End If

                        ' As in d_58, any nonzero Total among 46A to 46D leaves 59 at 0, so those
                        ' concepts must be calculated before this one.
                        If (mCONCEPTOS.Item("46A").Total + mCONCEPTOS.Item("46B").Total + mCONCEPTOS.Item("46C").Total + mCONCEPTOS.Item("46D").Total) = 0 Then
                            Dim mUsoComedor As String = ""
                            Dim mCursoArray() As DataRow
                            ' Inside With mTRABAJADOR, .Clave is the worker key. Only the first
                            ' matching row of gdtDATOsEXTRAS is used, even if the key appears more
                            ' than once.
                            mCursoArray = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & .Clave.Trim & "'")
                            If mCursoArray.Length > 0 Then
                                ' A DBNull uso_comedor, or no row at all, leaves mUsoComedor
                                ' empty. An empty value does not start with "N", so the discount
                                ' still applies.
                                mUsoComedor = IIf(Not IsDBNull(mCursoArray(0)("uso_comedor")), mCursoArray(0)("uso_comedor"), "")
                            End If

                            ' Both the global DescuentoComedor switch and a uso_comedor value
                            ' whose first letter, after trimming and uppercasing, is not N are
                            ' needed. For example, "no" or "N" blocks the discount, while "SI" or
                            ' a blank value allows it.
                            If gPARAMS02.DescuentoComedor And Mid(mUsoComedor.Trim.ToUpper, 1, 1) <> "N" Then
                                ' CategoriaFactor starting with C selects 5 percent, anything else
                                ' 1 percent. With SalarioMinimoDf of 200 the Total is 10 or 2.
                                If Mid(.CategoriaFactor, 1, 1) = "C" Then
                                    mCONCEPTOS.Item("59").Total = mCursoArraySueldoMinimo * 0.05
                                Else
                                    mCONCEPTOS.Item("59").Total = mCursoArraySueldoMinimo * 0.01
                                End If
                            End If

                        End If

                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' 60A only comes from a capture. It is reset to 0 first, so a non-captured worker or a
        ''' Cap1 of 0 both give 0.
        ''' </summary>
        Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' Without this reset, a non-captured worker would keep whatever 60A.Total held
                    ' before.
                    .Item("60A").Total = 0

                    If (.Item("60A").Capturado) Then
                        If (.Item("60A").Cap1 <> 0) Then
                            .Item("60A").Total = .Item("60A").Cap1
                        Else : .Item("60A").Total = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Has no Capturado check, so the formula always runs and zero captures simply produce 0.
        ''' </summary>
        Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Cap1 is scaled by SueldoDiario and Cap2 is added as a fixed amount. For
                        ' example, SueldoDiario 400, Cap1 2 and Cap2 50 give 850.
                        .Item("61").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Takes the first nonzero capture field in the order Cap1, Cap2, Cap3. When all three are
        ''' 0, Total keeps its previous value.
        ''' </summary>
        Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' Cap1 has priority. With Cap1 0, Cap2 120 and Cap3 80, the Total is 120 and
                    ' Cap3 is ignored.
                    If (.Item("65").Cap1 <> 0) Then
                        .Item("65").Total = .Item("65").Cap1
                    ElseIf (.Item("65").Cap2 <> 0) Then
                        .Item("65").Total = .Item("65").Cap2
                    ElseIf (.Item("65").Cap3 <> 0) Then
                        .Item("65").Total = .Item("65").Cap3
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies a captured Cap1 into 65A. Without a capture, Total is not touched, and mSALDOS is
        ''' not read by this body.
        ''' </summary>
        Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                With mCONCEPTOS
                    ' A capture with Cap1 of 0 gives 0. It cannot leave an earlier Total in place.
                    If (.Item("65A").Capturado) Then
                        If (.Item("65A").Cap1 <> 0) Then
                            .Item("65A").Total = .Item("65A").Cap1
                        Else : .Item("65A").Total = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same shape as d_61_ANTICIPO_SUELDO_: Cap1 times SueldoDiario plus Cap2, with no capture
        ''' check.
        ''' </summary>
        Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' Example: SueldoDiario 300, Cap1 1.5 and Cap2 20 give 470. All-zero captures
                    ' give 0.
                    .Item("65B").Total = mCONCEPTOS.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + mCONCEPTOS.Item("65B").Cap2
                End With
            Catch ex As Exception
                MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Total mirrors Cap1 with no capture check, so a Cap1 of 0 wipes any earlier 65C Total.
        ''' </summary>
        Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("65C").Total = mCONCEPTOS.Item("65C").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same direct copy for 65F. Total equals Cap1 even when nothing was captured.
        ''' </summary>
        Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("65F").Total = mCONCEPTOS.Item("65F").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Charges 66 only for workers whose 56 Total is nonzero. The charge is a capture, or
        ''' enough to bring the bimester accumulation up to PolizaSeguroInfonavit.
        ''' </summary>
        Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            ' 56 has to be computed before this method. A zero 56 forces 66 to 0
                            ' and skips both the capture and the automatic path.
                            If mCONCEPTOS.Item("56").Total = 0 Then
                                mCONCEPTOS.Item("66").Total = 0
                                Exit Function
                            End If

                            ' Among the captures, the first nonzero of Cap1, Cap2, Cap3 wins. When
                            ' all three are 0, the final Else assigns Cap1, which is 0.
                            If (mCONCEPTOS.Item("66").Capturado) Then
                                If (mCONCEPTOS.Item("66").Cap1 <> 0) Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf (mCONCEPTOS.Item("66").Cap2 <> 0) Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf (mCONCEPTOS.Item("66").Cap3 <> 0) Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else : mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' In this nested With, .Item binds to mANUALES, the innermost
                                ' block. The accumulation read is therefore the annual
                                ' collection's AcumuladoBimestral, while the result goes into
                                ' mCONCEPTOS.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' With PolizaSeguroInfonavit 15 and 10 already accumulated, a
                                    ' bimester-end or middle period charges 5.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else : mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    End If

                                Else
                                    ' Once the accumulation reaches or passes the parameter,
                                    ' nothing more is charged, so the bimester total never exceeds
                                    ' it through this path.
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End If
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' 67A is a direct copy of Cap1, with no capture check.
        ''' </summary>
        Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("67A").Total = .Item("67A").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' 67B works the same way: Total equals Cap1, and 0 when nothing is entered.
        ''' </summary>
        Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("67B").Total = .Item("67B").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' 69 is a direct copy of Cap1, with no capture check.
        ''' </summary>
        Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("69").Total = .Item("69").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' 73 is a direct copy of Cap1, with no capture check.
        ''' </summary>
        Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("73").Total = .Item("73").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' 85 is a direct copy of Cap1, with no capture check.
        ''' </summary>
        Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("85").Total = .Item("85").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' 86 is a direct copy of Cap1, with no capture check.
        ''' </summary>
        Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    .Item("86").Total = .Item("86").Cap1
                End With
            Catch ex As Exception
                MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Fills 99 from CLS_CONCEPTO.GetSobreGiro and overwrites any captured Cap1.
        ''' </summary>
        Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        With mPERIODO
                            ' The worker key is qualified explicitly, while .SecuenciaActual and
                            ' .Clave bind to mPERIODO, the innermost With. Cap1 is replaced before
                            ' Total copies it, so a manual Cap1 for 99 does not survive.
                            mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                            mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Rounds cash-paid workers' TOTA to a whole amount and books the difference in REDO and
        ''' DEDU. Must run after TOTA and DEDU hold their final values.
        ''' </summary>
        Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' Only a TipoPago of EFECTIVO, ignoring case and surrounding spaces, is
                    ' rounded. For other workers, REDO.Total is left as it was.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        ' Math.Round with 0 digits uses banker's rounding, so 1234.5 becomes 1234
                        ' and 1235.5 becomes 1236.
                        Dim mTotalGral As Double = Math.Round(.Item("TOTA").Total, 0)
                        ' The difference is original minus rounded. For example, 1234.56 gives
                        ' -0.44, so REDO is negative when TOTA was rounded up.
                        Dim mTotalRedo As Double = .Item("TOTA").Total - mTotalGral
                        ' Rounding to 2 places removes floating-point residue, so 1234.56 - 1235
                        ' yields exactly -0.44 and not a long tail of digits.
                        mTotalRedo = Math.Round(mTotalRedo, 2)

                        .Item("REDO").Total = mTotalRedo
                        .Item("TOTA").Total = mTotalGral
                        ' DEDU grows by REDO. For example, 1234.40 gives TOTA 1234, REDO 0.40 and
                        ' DEDU up by 0.40; 1234.56 lowers DEDU by 0.44.
                        .Item("DEDU").Total += .Item("REDO").Total
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
            End Try
        End Function


#Region "BOLETINES"

        ''' <summary>
        ''' Counts unjustified absence days ("F" rows in gdtFALTAS) for the worker inside the cut or
        ''' period window, starting from the last movement date if that falls inside the window.
        ''' </summary>
        Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO
                            Dim mTotal As Integer = 0

                            ' A capture is taken as is, with no cap of 6 and no PagoVigencia test.
                            If mCONCEPTOS.Item("DIASF").Capturado Then
                                mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                            Else
                                ' When PagoVigencia is anything other than NO, uncaptured DIASF is
                                ' left untouched rather than reset.
                                If gPARAMS02.PagoVigencia = "NO" Then
                                    Dim mFILTRO As String

                                    Dim mFechaIni As DateTime
                                    Dim mFechaFin As DateTime

                                    ' TipoCorteAusentismo "A" counts over the period's cut dates.
                                    ' Any other value uses the period's own start and end dates.
                                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                                        mFechaIni = .FechaCorteInicial
                                        mFechaFin = .FechaCorteFinal
                                    Else
                                        mFechaIni = .FechaInicial
                                        mFechaFin = .FechaFinal
                                    End If

                                    ' A last-movement date inside the window moves the start up to
                                    ' it. For example, a window from the 1st to the 15th with a
                                    ' movement on the 10th counts only absences from the 10th to
                                    ' the 15th.
                                    If mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then
                                        mFechaIni = mTRABAJADOR.FechaUltimoMov
                                    End If

                                    ' The worker key and both dates are written into the filter as
                                    ' text, with the dates as dd/MM/yyyy, and only rows of type F
                                    ' match.
                                    mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                    ' Every matching row counts as one day, so two rows on the
                                    ' same date count as two.
                                    mTotal = gdtFALTAS.Select(mFILTRO).Length

                                    ' .Categoria binds to mPERIODO here. Periods whose category
                                    ' starts with S cap the count at 6, so 8 rows give 6.
                                    If Mid(.Categoria, 1, 1) = "S" And mTotal > 6 Then
                                        mTotal = 6
                                    End If

                                    ' Both Cap1 and Total receive the computed count, so later
                                    ' code reading Cap1 sees the same value as a manual capture
                                    ' would provide.
                                    mCONCEPTOS.Item("DIASF").Cap1 = mTotal
                                    mCONCEPTOS.Item("DIASF").Total = mTotal
                                End If
                            End If
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Counts paternity permission days ("PP" rows in gdtAUSENTISMOSc) in the same window as
        ''' DIASF. Unlike DIASF, it is not gated by PagoVigencia and has no cap.
        ''' </summary>
        Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO
                            Dim mTotal As Integer = 0

                            ' A capture is copied unchanged into Total.
                            If mCONCEPTOS.Item("DPXP").Capturado Then
                                mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Else
                                Dim mFILTRO As String
                                Dim mFechaIni As DateTime
                                Dim mFechaFin As DateTime
                                ' The window rules match c_DIASF_DiasFaltaInjustificada: cut dates
                                ' for type A, period dates otherwise, with the start moved to a
                                ' last movement that falls inside.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaIni = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaIni = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then
                                    mFechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                'Permiso Paternidad
                                mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                                ' Reads gdtAUSENTISMOSc rather than gdtFALTAS, and counts each
                                ' matching row as one day.
                                mTotal = MOD_TABLAS.gdtAUSENTISMOSc.Select(mFILTRO).Length

                                mCONCEPTOS.Item("DPXP").Cap1 = mTotal
                                mCONCEPTOS.Item("DPXP").Total = mTotal
                            End If
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Counts justified absence days ("J" rows in gdtFALTAS), following exactly the gating,
        ''' window and cap rules of c_DIASF_DiasFaltaInjustificada.
        ''' </summary>
        Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO
                            Dim mTotal As Integer = 0

                            If mCONCEPTOS.Item("DIASJ").Capturado Then
                                mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1
                            Else
                                ' With PagoVigencia not NO, an uncaptured DIASJ keeps its previous
                                ' values.
                                If gPARAMS02.PagoVigencia = "NO" Then
                                    Dim mFILTRO As String

                                    Dim mFechaIni As DateTime
                                    Dim mFechaFin As DateTime

                                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                                        mFechaIni = .FechaCorteInicial
                                        mFechaFin = .FechaCorteFinal
                                    Else
                                        mFechaIni = .FechaInicial
                                        mFechaFin = .FechaFinal
                                    End If

                                    If mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin Then
                                        mFechaIni = mTRABAJADOR.FechaUltimoMov
                                    End If

                                    ' The filter differs from the DIASF one only in requiring type
                                    ' J.
                                    mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='J')"
                                    mTotal = gdtFALTAS.Select(mFILTRO).Length

                                    ' The same cap as DIASF: 6 at most when the period category
                                    ' starts with S.
                                    If Mid(.Categoria, 1, 1) = "S" And mTotal > 6 Then
                                        mTotal = 6
                                    End If

                                    mCONCEPTOS.Item("DIASJ").Cap1 = mTotal
                                    mCONCEPTOS.Item("DIASJ").Total = mTotal
                                End If
                            End If
                        End With
                    End With
                End With
            Catch ex As Exception
                ' On error, DIASJ keeps whatever was written before the failure, and the message
                ' names this method.
                MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
            End Try
        End Function


#End Region ' BOLETINES




    End Class
End Namespace
