' Computes payroll deduction amounts and stores each one as the Total of a concept in the concept
' collection, looked up by concept code. Each method first takes values typed in by hand
' (Capturado with Cap1 to Cap3) when they exist. Otherwise it applies a rule built from worker
' attributes (category, company, branch, worker type, daily salary), global parameters in
' gPARAMS02, period flags, and monthly or bimonthly accumulations from mANUALES. Some rules read
' the Totals of other concepts (DVIG, DPEND, DAUS, 40, 41, 56, DNOM), so those must be computed
' before the deductions that use them. Errors are caught inside each method and shown to the user,
' not raised to the caller.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO

#Region "Descuentos"
    ''' <summary>
    ''' Sets Total to the first nonzero of Cap1, Cap2 and Cap3, checked in that order, whether or
    ''' not the concept is marked Capturado. For example, Cap1 0, Cap2 150 and Cap3 80 give 150. If
    ''' all three are zero, Total is not assigned and keeps the value it had before the call.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With

        Catch ex As Exception
            ' Every method here follows this pattern: it shows the exception message in a message
            ' box and swallows it. The calculation then goes on with the concept's Total as it
            ' stood when the error happened.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues for concept 58, chosen in order: a captured amount, then a flat parameter amount,
    ''' then a percentage of daily salary times paid days. A worker who matches none of these, such
    ''' as one whose category is not S and who is outside company 005, keeps the previous Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SDIA = CDbl(IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' A captured Cap1 overrides both calculated rules, even when Cap1 is zero.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf (((mTRABAJADOR.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0)) And ((mTRABAJADOR.ClaveCompania.Trim <> "001") And (mTRABAJADOR.ClaveCompania.Trim <> "002") And (mTRABAJADOR.ClaveCompania.Trim <> "003") And (mTRABAJADOR.ClaveCompania.Trim <> "004") And (mTRABAJADOR.ClaveCompania.Trim <> "006") And (mTRABAJADOR.ClaveCompania.Trim <> "012"))) Or ((mTRABAJADOR.ClaveCompania.Trim = "005") And (mTRABAJADOR.ClaveSucursal.Trim <> "005")) Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    Dim BaseSindicato As Double
                    ' Day base is current days plus pending days minus absences, so DVIG, DPEND
                    ' and DAUS must already hold their Totals.
                    BaseSindicato = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                    ' Three percent of daily salary per base day. For example, salary 400 with
                    ' DVIG 15, DPEND 0 and DAUS 1 gives 400 × 0.03 × 14 = 168.
                    .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * BaseSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life-insurance deduction for concept 58A, only for category S workers in companies 009 or
    ''' 012. Others keep their previous Total. The amount is spread across the month: a fixed share
    ''' per period, then a month-end top-up that brings the month to 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        ' Inside this innermost With, a leading dot refers to the worker, which is
                        ' why the concept collections and the period are named in full below. The
                        ' outer With blocks add nothing to the members used.
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012") Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        If mPERIODO.IsMesFin Then
                                            ' Month-end period: charges whatever is missing to
                                            ' reach 69 this month. For example, an accumulation of
                                            ' 34.5 gives 34.5. An accumulation of 80 gives 0
                                            ' instead of −11 because of Math.Max.
                                            mCONCEPTOS.Item("58A").Total = Math.Max(0, 69 - mANUALES.Item("58A").AcumuladoMensual)
                                        Else
                                            ' Any period that does not end the month is charged
                                            ' half of the monthly 69.
                                            mCONCEPTOS.Item("58A").Total = 34.5
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same scheme as 58A for concept 58B: companies 009 or 012, category S only, monthly target 5,
    ''' with 2.5 per period and a month-end top-up.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012") Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        If mPERIODO.IsMesFin Then
                                            ' For example, 2.5 already accumulated this month
                                            ' gives 2.5 now. An accumulation of 5 or more gives 0.
                                            mCONCEPTOS.Item("58B").Total = Math.Max(0, 5 - mANUALES.Item("58B").AcumuladoMensual)
                                        Else
                                            mCONCEPTOS.Item("58B").Total = 2.5
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cafeteria deduction for concept 59. Total is cleared first, so a worker who has no capture
    ''' and is not category C ends at 0 rather than at an earlier value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SDIA = CDbl(IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    ' A captured Cap1 is a direct amount. If Cap1 is zero, Cap2 is treated as a
                    ' count priced at gPARAMS02.Alimentos; for example, Cap2 of 10 at 25 gives
                    ' 250.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Category C workers without a capture repay the sum of concepts 40 and 41.
                    ' Both must be computed before this method runs.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("59").Total = (.Item("40").Total + .Item("41").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life insurance for concept 60A. It is cleared to 0, then set from a capture or from
    ''' gPARAMS02.SeguroVidaSindicato for category S workers at company 005, branch 005.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado = True Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    ' All three conditions are required. AndAlso skips the company and branch
                    ' checks when the category is not S.
                    ElseIf .CategoriaFactor.Trim = "S" AndAlso (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005") Then
                        mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Salary advance for concept 61. It is recomputed on every call, with no Capturado check: Cap1
    ''' counts days at the daily salary and Cap2 adds a fixed amount. For example, salary 400 with
    ''' Cap1 3 and Cap2 100 gives 1300.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only concept: Cap1 is copied to Total when Capturado is set. Otherwise Total is
    ''' left untouched, so any earlier value remains. The methods for 65, 65B, 65C, 65F, 67, 68,
    ''' 68A, 69, 70, 71D, 72, 73, 74, 75, 78, 78A and 79 behave the same way.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Funeral-expense deduction for concept 65A. A capture wins; otherwise a flat 5 applies under
    ''' the condition below, and other workers keep their previous Total.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado = True Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Requires category S, company 001, and a worker type other than SMA. An
                        ' SMA worker in company 001 passes the "SM" prefix test in d_77 instead.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado = True Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado = True Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing-insurance deduction for concept 66. It applies only while concept 56 has a nonzero
    ''' Total, so 56 must be computed first; otherwise 66 is set to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("66").Capturado Then
                                ' The first nonzero capture is used. If all three are zero, the
                                ' final branch assigns Cap1, which is 0.
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' Without a capture, the policy amount
                                ' gPARAMS02.PolizaSeguroInfonavit is collected over the bimester
                                ' until the accumulation for 66 reaches it.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        ' The last period of the bimester charges the remainder.
                                        ' For example, a policy of 30 with 22.5 accumulated
                                        ' charges 7.5.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    Else
                                        ' Other periods charge an equal share. For example, a
                                        ' policy of 30 over 4 periods charges 7.5 each.
                                        mCONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit) / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    ' Once the accumulation has reached or passed the policy,
                                    ' nothing more is deducted this bimester.
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End If
                        Else
                            mCONCEPTOS.Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado = True Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado = True Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado = True Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado = True Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado = True Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado = True Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues for concept 77, for workers whose type starts with "SM". A capture wins;
    ''' otherwise the amount depends on the company. Workers outside companies 001, 002 and 004 keep
    ''' their previous Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado = True Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    ElseIf Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' Five percent of daily salary per paid day from DNOM, which must
                            ' already be computed. For example, 300 × 0.05 × 15 = 225.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If .ClaveCompania.Trim = "004" Then
                            ' Company 004 uses a fixed amount of 284 per period, independent of
                            ' salary or days.
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Parking deduction: taken only from the captured Cap1.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado = True Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union bonus deduction: taken only from the captured Cap1, with no calculated alternative.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado = True Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function


#End Region
End Class
