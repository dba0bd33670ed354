' Calculates payroll deduction concepts 56C through 79 for one worker in one period. Each method
' looks up its concept by code in mCONCEPTOS and writes that concept's Total. A captured amount
' (Capturado with Cap1, or the first nonzero of several captures) usually takes precedence.
' Otherwise the method applies a formula built from the worker's category, company, branch and
' type, the global parameters in gPARAMS02, and the period's month-end or bimester-end flags. Some
' formulas read Totals of other concepts (DVIG, DPEND, DAUS, 40, 41, 56, DNOM), so those must
' already be computed for the worker, and some read monthly or bimonthly accumulations from
' mANUALES to cap a charge.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO
#Region "Descuentos"
    ''' <summary>
    ''' Takes the first nonzero capture, in the order Cap1, Cap2, Cap3, as the total, without
    ''' consulting Capturado. For example, Cap1 0, Cap2 120 and Cap3 80 gives 120. When all three
    ''' are zero, Total is not assigned here and keeps whatever value it already held.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Every method in this region handles errors the same way: an exception is shown in a
        ' message box with a routine label and is not rethrown. The caller then carries on, and
        ' the concept's Total keeps whatever was assigned before the failure.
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
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets the union fee in order of precedence: a captured Cap1, then the fixed
    ''' CuotaSindicalMonto for the workers selected by the second condition, then 3% of the daily
    ''' salary per payable day for category S. Any other worker's Total is left unassigned.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Inside this inner With, the leading dot refers to the worker rather than the
                ' concept collection, which is why concepts are reached through mCONCEPTOS by
                ' name.
                With mTRABAJADOR
                    Dim base As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Exit Function
                    End If

                    ' And binds tighter than Or, so this reads as (category S and a nonzero fixed
                    ' amount and a company outside 001, 002, 003, 004, 006, 012) or (company 005
                    ' and a branch other than 005). The second part checks neither category nor
                    ' amount, so a category C worker in company 005, branch 001, still receives
                    ' CuotaSindicalMonto. And and Or do not short-circuit, so every Trim call
                    ' runs.
                    If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And
                        .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012") Or .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005" Then
                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Exit Function
                    End If
                    If .CategoriaFactor.Trim = "S" Then
                        ' Payable days are DVIG plus DPEND minus DAUS, and those Totals must be
                        ' computed earlier in the run. Example: daily salary 400, DVIG 15, DPEND 0
                        ' and DAUS 2 give 13 days, so the fee is 400 * 0.03 * 13 = 156.
                        Dim DD As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * (DD)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Only companies 009 and 012 with category S are handled. For anyone
                            ' else, even a captured amount is not copied, because the Capturado
                            ' check sits inside these conditions, and Total stays unassigned.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                        Exit Function
                                    End If
                                    ' The life insurance is 69 a month. Each period charges 34.5,
                                    ' and the month-end period charges only what is still missing.
                                    ' For example, 34.5 already accumulated gives 69 - 34.5 =
                                    ' 34.5. At month end with 69 or more accumulated, nothing
                                    ' more is charged.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    ElseIf mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58A").Total = 0
                                    Else
                                        ' A period that is not the last of the month charges the
                                        ' flat half without reading the monthly accumulation.
                                        mCONCEPTOS.Item("58A").Total = 34.5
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
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Follows the same structure as concept 58A, with a monthly cap of 5
                            ' charged as 2.5 per period. At month end, 2.5 already accumulated
                            ' gives 5 - 2.5 = 2.5, and 5 or more gives 0.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                        Exit Function
                                    End If
                                    If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    ElseIf mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58B").Total = 0
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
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

    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim base As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Total is cleared first. A capture with both Cap1 and Cap2 at zero, or an
                ' uncaptured worker who is not category C, therefore ends with 0 rather than a
                ' leftover value.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then 'Monto fijo
                        .Item("59").Total = .Item("59").Cap1
                        Exit Function
                    ElseIf .Item("59").Cap2 <> 0 Then 'Cantidad de despensas
                        ' Cap2 is a count multiplied by the global Alimentos price. For example,
                        ' Cap2 3 with Alimentos 50 gives 150.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Exit Function
                    Else
                        .Item("59").Total = 0
                        Exit Function
                    End If
                End If
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Category C workers are charged the sum of concepts 40 and 41, so both Totals
                    ' must already be computed for this worker before this method runs.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Clearing to 0 means only a capture, or a category S worker in company 005
                    ' branch 005, ends with a nonzero amount. Concept 58 gives the fixed union fee
                    ' to company 005 outside branch 005, while branch 005 gets this life insurance
                    ' amount.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                        Exit Function
                    End If
                    If .CategoriaFactor.Trim = "S" Then
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' There is no Capturado check here. Cap1 counts days at the daily salary and
                    ' Cap2 is a fixed amount added on. For example, salary 300, Cap1 2 and Cap2
                    ' 100 give 300 * 2 + 100 = 700, and with both captures at zero the total is 0.
                    mCONCEPTOS.Item("61").Total = .SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies Cap1 only when the concept is captured. Otherwise Total is not touched
                ' and keeps the value the collection already held.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try

    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Uses the same captured-only copy as concept 63: nothing is calculated when there
                ' is no capture.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 overrides the fixed charge below, even for workers the fixed
                    ' rule would skip.
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                        Exit Function
                    End If
                    ' The fixed 5 applies to category S in company 001. The type comparison is
                    ' exact, so only the type "SMA" is excluded; unlike the two-character "SM"
                    ' prefix test for concept 77, a type such as "SMB" is still charged.
                    If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                        mCONCEPTOS.Item("65A").Total = 5
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; without a capture, Total keeps its prior
                ' value.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; without a capture, Total is left as it was.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; without a capture, Total is left as it was.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' Concept 66 depends on concept 56, so 56 must be computed first. When
                        ' 56's Total is zero, 66 is forced to 0 and even a capture is ignored.
                        If mCONCEPTOS.Item("56").Total = 0 Then
                            mCONCEPTOS.Item("66").Total = 0
                            Exit Function
                        End If
                        'Revisar si es por aplicar o por prorrear de acuerdo a bimestre
                        If mCONCEPTOS.Item("66").Capturado Then
                            ' Takes the first nonzero of Cap1, Cap2 and Cap3. The final Else
                            ' copies Cap1, which is zero at that point, so a capture with all
                            ' three at zero gives 0.
                            If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                            ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                            Else
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            End If
                        ' The innermost With is mANUALES, so this .Item reads the bimonthly
                        ' accumulation from the annual collection, while mCONCEPTOS is named
                        ' explicitly. Once the accumulation reaches the policy amount, the Else
                        ' below charges 0.
                        ElseIf .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            ' Example: a policy of 30 over 4 periods charges 7.5 per period. At
                            ' bimester end, 22.5 accumulated gives 7.5 and 20 accumulated gives
                            ' 10, so the bimester totals exactly the policy.
                            If mPERIODO.IsBimestreFin Then
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral 'En el caso del fin de bimestre se debe ajustar acumulado para no descontar mas.
                            Else
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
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
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try

    End Function
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try

    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try

    End Function
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 takes precedence over both company formulas below.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                        Exit Function
                    End If
                    ' Mid is 1-based, so this tests the first two characters of the trimmed type:
                    ' "SM" itself and any type starting with it, such as "SMA", match.
                    If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' Charges 5% of the daily salary per DNOM day, and DNOM must be
                            ' computed earlier. For example, 500 * 0.05 * 15 = 375. Companies
                            ' other than 001, 002 and 004 leave Total unassigned.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If .ClaveCompania.Trim = "004" Then
                            ' Company 004 pays a flat 284 per period, whatever the number of days
                            ' worked.
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function
    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, no value is calculated.
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Moves a captured Cap1 into Total; with no capture, Total keeps its prior value.
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
