' Computes payroll deductions for concepts 58 through 78 for one worker in one period. Each method
' writes its result into the Total of its own entry in the mCONCEPTOS collection. Every method
' first honours a captured value (Capturado with Cap1, and for some Cap2 or Cap3). Otherwise it
' applies rules keyed on ClaveCompania, ClaveSucursal, TipoTrabajador and CategoriaFactor, reading
' fixed amounts from the shared gPARAMS02 parameters. Some rules read Totals already stored in the
' same collection (DNOM, DVAC, DPEND, 40, 41, 56), so those concepts must be calculated before the
' methods that read them, and the mANUALES accumulations let month-end or bimester-end periods
' charge only what remains of a cap.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO

    ''' <summary>
    ''' Union dues deduction: a captured Cap1 wins, otherwise category "S" workers get either the
    ''' flat gPARAMS02 amount or a company-specific rule. Total is not reset here, so when no branch
    ''' matches it keeps the value it had on entry.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'mUMA solo entra para la compañia 12 PASA SOLO EN ESTA UNIDAD DE NEGOCIO
                Dim mUMA As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' A captured amount replaces every calculated rule for this concept.
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' Because And binds tighter than Or, this reads as (category "S" and a nonzero
                    ' CuotaSindicalMonto and a company outside 029, 002, 003, 004, 006, 012) Or
                    ' (company 005 with a branch other than 005). The second part therefore
                    ' matches without checking category or amount.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim() <> "029" And mTRABAJADOR.ClaveCompania.Trim() <> "002" And mTRABAJADOR.ClaveCompania.Trim() <> "003" And mTRABAJADOR.ClaveCompania.Trim() <> "004" And mTRABAJADOR.ClaveCompania.Trim() <> "006" And mTRABAJADOR.ClaveCompania.Trim() <> "012") Or (mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        ' Three percent of daily wage per paid day for company 029, skipped for
                        ' types starting with "SM", which are charged under concept 77 instead.
                        ' Example: SueldoDiario 400 and DNOM Total 7 give 400 * 0.03 * 7 = 84.
                        If mTRABAJADOR.ClaveCompania.Trim() = "029" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                        If mTRABAJADOR.ClaveCompania.Trim() = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                        ' Company 003 also counts the DVAC and DPEND days. Example: 300 * 0.03 *
                        ' (7 + 2 + 1) = 90.
                        If mTRABAJADOR.ClaveCompania.Trim() = "003" Then .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total))
                        ' Company 004 charges the flat amount in the period that opens a month,
                        ' for every type except "SMA".
                        If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio = True Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ' At month end company 004 charges the flat amount again only if the
                        ' monthly accumulation of 58 is still zero, so a month that already took
                        ' the month-start charge is not charged twice.
                        If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0.0 And mPERIODO.IsMesFin = True Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        'DESCUENTO POR MES
                        If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            ' For company 005 branch 005 the charge falls only on the period that
                            ' closes the month.
                            If mPERIODO.IsMesFin = True Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim() = "006" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                        ' Company 012 takes half of the daily value chosen above. Example: mUMA
                        ' 100 gives 50.
                        If mTRABAJADOR.ClaveCompania.Trim() = "012" Then .Item("58").Total = mUMA / 2
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so the calculation continues with Total as it
            ' stood when the exception was raised.
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance deduction for category "S" workers of companies 009 and 012, capped at 69 per
    ''' month. Other workers are left untouched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Era por año, Ahora es por mes
                If (mTRABAJADOR.ClaveCompania.Trim() = "009" Or mTRABAJADOR.ClaveCompania.Trim() = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                    If .Item("58A").Capturado = True Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        ' At month end only the remainder up to 69 is charged. Example: 34.5
                        ' already accumulated this month gives 69 - 34.5 = 34.5; 60 accumulated
                        ' gives 9.
                        If mPERIODO.IsMesFin = True And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                        Else
                            ' In every other case the fixed half amount 34.5 is charged.
                            .Item("58A").Total = 34.5
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same monthly-cap pattern as 58A with a cap of 5 and a per-period charge of 2.5, for the same
    ''' companies and category.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Era por año, Ahora es por mes
                If (mTRABAJADOR.ClaveCompania.Trim() = "009" Or mTRABAJADOR.ClaveCompania.Trim() = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                    If .Item("58B").Capturado = True Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        ' Example: 2.5 accumulated at month end gives 5 - 2.5 = 2.5; 4 accumulated
                        ' gives 1.
                        If mPERIODO.IsMesFin = True And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                        Else
                            .Item("58B").Total = 2.5
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dining deduction: Total is cleared first, then filled from captured values or, for category
    ''' "C", from concepts 40 and 41.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUMA As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    ' Cap1 is taken as a money amount and wins over Cap2; Cap2 is a count
                    ' multiplied by the gPARAMS02.Alimentos rate. Example: Cap2 10 with Alimentos
                    ' 15 gives 150.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                    ' Mirrors the combined Totals of concepts 40 and 41, which must already be
                    ' computed for this worker and period.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cleared to zero first, so a worker matching neither the capture nor the company 005 branch
    ''' 005 rule ends with no charge.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" Then .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance built from Cap1 days of daily wage plus a fixed Cap2 amount, applied whether
    ''' or not Capturado is set. Example: SueldoDiario 400, Cap1 2, Cap2 100 give 900.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Purely captured concept; when not captured, Total keeps the value it had on entry because
    ''' nothing clears it.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept, no calculated fallback.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 wins; otherwise category "S" workers of company 029, except type "SMA", pay a
    ''' fixed 5 per period. The mSALDOS parameter is not read.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    .Item("65A").Total = .Item("65A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "S" And mTRABAJADOR.ClaveCompania.Trim = "029" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    .Item("65A").Total = 5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado = True Then .Item("65B").Total = .Item("65B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept; without capture Total is left unchanged.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Captured-only concept; without capture Total is left unchanged.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Housing insurance deduction charged only while concept 56 has a nonzero Total, so 56 must be
    ''' calculated first; otherwise Total is forced to zero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        ' The first nonzero of Cap1, Cap2, Cap3 is used; when all are zero, Cap1
                        ' gives zero.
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
                        ' Nothing more is charged once the bimester accumulation reaches
                        ' PolizaSeguroInfonavit.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            ' The closing period charges the exact remainder, so rounding in
                            ' earlier periods is absorbed. Example: policy 30 over 4 periods
                            ' charges 7.5 each; at the close with 22.5 accumulated it charges 7.5.
                            If mPERIODO.IsBimestreFin = True Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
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
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado = True Then .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado = True Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado = True Then .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado = True Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado = True Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado = True Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado = True Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado = True Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues for worker types starting with "SM", the types that concept 58 skips for
    ''' companies 029 and 002.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("77").Capturado = True Then
                    .Item("77").Total = .Item("77").Cap1
                ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    ' Five percent of daily wage per DNOM day. Example: 400 * 0.05 * 7 = 140.
                    If mTRABAJADOR.ClaveCompania.Trim = "029" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then .Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total
                    ' Company 004 charges a fixed 284 per period for these types.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" Then .Item("77").Total = 284
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept; without capture Total keeps its incoming value.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado = True Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
