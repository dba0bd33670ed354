' Computes deduction concept totals for one worker in one payroll period, writing each result into
' the matching concept's Total in mCONCEPTOS. Each method reads captured values (Capturado, Cap1
' to Cap3) and other concepts' totals from mCONCEPTOS, plus worker keys, period flags and
' accumulations in mANUALES. Shared parameters come from gPARAMS02, such as the daily UMA, the
' minimum wage, the union fee amount and insurance amounts. Some methods read totals computed
' elsewhere (58 reads DNOM, DVAC and DPEND, 59 reads 40 and 41, 66 reads 56), so those concepts
' must be calculated first. Every method catches its own exceptions and shows them in a message
' box, and none returns a value.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3, in that order, as the total; for example
    ''' Cap1 0 and Cap2 150 give 150. If all three are zero, Total is not assigned and keeps its
    ''' previous value. The worker, period, annual, balance and overtime arguments are not read.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' A captured amount always wins. Otherwise the union fee depends on the worker's category
    ''' factor, company key and branch key, and on period flags, through the rules below.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Chooses the daily UMA when concept 58 is marked AplicaUma "SI", and the Mexico
                ' City minimum wage otherwise. Only the company 012 rule below uses it. IIf
                ' evaluates both parameters before choosing.
                Dim UnidadMonetaria As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else

                    ' Uses the flat CuotaSindicalMonto for "S" workers when that amount is nonzero
                    ' and the company is not one with its own rule (001, 002, 003, 004, 006, 012).
                    ' The Or clause also gives company 005 workers outside branch 005 the flat
                    ' amount, whatever their category or the amount. And and Or do not
                    ' short-circuit, so every Trim call runs.
                    If (mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012")) Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                        ' Mid takes the first two characters of the trimmed worker type, so any
                        ' type beginning with "SM" is excluded. Example: daily salary 300 and 7
                        ' DNOM days give 300 × 0.03 × 7 = 63.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total)
                        End If

                        ' Same rule at 2%: daily salary 300 and 7 days give 42.
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total)
                        End If

                        ' Company 003 charges 3% on nominal, vacation and pending days together,
                        ' and has no worker-type exclusion. Example: 5 + 2 + 0 days at 300 give
                        ' 63.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total))
                        End If


                        ' Company 004 compares the whole trimmed type to "SMA", not a prefix, and
                        ' charges the flat amount in the period that starts a month.
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' At month end, company 004 also charges the flat amount when nothing was
                        ' accumulated for 58 in the month. This covers a month whose start period
                        ' did not charge it. If the month already holds an amount, this rule
                        ' assigns nothing.
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If


                        ' Company 005 branch 005 "S" workers are charged the flat amount only in
                        ' the month-end period.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total)
                        End If
                        ' Company 012 pays half the unit chosen above; a daily UMA of 100 gives
                        ' 50.
                        If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                            .Item("58").Total = UnidadMonetaria / 2
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to "S" workers of companies 009 and 012; for anyone else Total is not assigned.
    ''' A captured Cap1 wins. Otherwise each non-month-end period charges 34.5, and the month-end
    ''' period charges whatever is still needed to reach 69 for the month.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' Example: 34.5 accumulated at month end gives 69 − 34.5 = 34.5, and
                            ' 20 accumulated gives 49. At 69 or more the next branch sets zero, so
                            ' the month never exceeds 69 through this rule.
                            If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            ElseIf mPERIODO.IsMesFin Then
                                .Item("58A").Total = 0
                            Else
                                .Item("58A").Total = 34.5
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same scheme as 58A for companies 009 and 012 "S" workers, with a monthly target of 5 and 2.5
    ''' per non-final period. For example, 2.5 accumulated at month end gives 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            ElseIf mPERIODO.IsMesFin Then
                                .Item("58B").Total = 0
                            Else
                                .Item("58B").Total = 2.5
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UnidadMonetaria As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The total is reset first, so a worker who matches no branch ends with zero
                ' instead of a previous value.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' When captured, Cap1 is a direct amount and takes precedence. Cap2 counts
                    ' units priced at gPARAMS02.Alimentos, so 10 × 25 gives 250. Both zero gives
                    ' 0.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Uncaptured "C" workers are charged the sum of concepts 40 and 41, which must
                    ' already be calculated in this run. Other categories stay at zero.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset to zero, so only the two cases below produce an amount.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    ' AndAlso skips the company and branch checks for non-"S" workers. Only "S"
                    ' workers of company 005 branch 005 get the union life insurance parameter.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' There is no Capturado check, so the total is always recomputed as Cap1 days of
                ' daily salary plus a fixed Cap2 amount. Example: 300 × 2 + 100 = 700. Both
                ' captures zero give 0.
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured amount only; when not captured, Total keeps its previous value.
                ' Concepts 65, 65B, 65C, 65F, 67 to 75 follow the same rule.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies the captured Cap1 for concept 65; no calculated fallback exists.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The balances collection is passed but not read.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' Uncaptured, a fixed 5 is charged only to "S" workers of company 001 whose
                    ' trimmed type is not exactly "SMA". Others keep their prior total.
                    If (mTRABAJADOR.CategoriaFactor.Trim = "S") And (mTRABAJADOR.ClaveCompania.Trim = "001") And (mTRABAJADOR.TipoTrabajador.Trim <> "SMA") Then
                        .Item("65A").Total = 5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured Cap1 is copied for concept 65B; otherwise Total is not touched.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-only copy for concept 65C.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-only copy for concept 65F.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The With block is on the period, so .IsBimestreFin and .PeriodosBimestre refer to
            ' mPERIODO. CC and CA are shorter names for the current and annual concept
            ' collections.
            With mPERIODO
                Dim CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim CA As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' Housing insurance is charged only when concept 56 has a nonzero total this
                ' period, so 56 must be calculated first. Otherwise 66 is zero.
                If CC.Item("56").Total <> 0 Then
                    If CC.Item("66").Capturado Then
                        ' Takes the first nonzero capture in the order Cap1, Cap2, Cap3. The final
                        ' Else assigns Cap1, which is zero there, so a captured all-zero entry
                        ' yields zero.
                        If (CC.Item("66").Cap1 <> 0) Then
                            CC.Item("66").Total = CC.Item("66").Cap1
                        ElseIf (CC.Item("66").Cap2 <> 0) Then
                            CC.Item("66").Total = CC.Item("66").Cap2
                        ElseIf (CC.Item("66").Cap3 <> 0) Then
                            CC.Item("66").Total = CC.Item("66").Cap3
                        Else
                            CC.Item("66").Total = CC.Item("66").Cap1
                        End If
                    Else
                        ' Uncaptured, the policy is spread over the bimester. Example: a policy of
                        ' 120 over 4 periods charges 30 each, and at bimester end it charges 120
                        ' minus the accumulation, so 90 accumulated gives 30. Once the
                        ' accumulation reaches the policy, the charge is zero.
                        If CA.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If .IsBimestreFin Then
                                CC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - CA.Item("66").AcumuladoBimestral
                            Else
                                CC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / .PeriodosBimestre
                            End If
                        Else
                            CC.Item("66").Total = 0
                        End If
                    End If
                Else
                    CC.Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 67; the worker and period are not read.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 68.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 68A.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 69.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 70.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 71D.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 72.
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 73.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 74.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for concept 75. As in the others, an exception is shown to
                ' the user and not rethrown, so the calculation carries on.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

End Class
