' Computes payroll deduction concepts for one worker and period, each method writing the Total of
' a single concept in mCONCEPTOS. Most methods only copy the captured amount Cap1 when the concept
' is flagged Capturado. The rest derive amounts from the worker's company, branch, category and
' type, from global values in gPARAMS02, from totals of other concepts already in mCONCEPTOS
' (DNOM, DVAC, DPEND, 40, 41, 56), and from monthly or bimonthly accumulations in mANUALES, so
' those concepts must be calculated first. Every method catches any exception and shows it in a
' message box instead of propagating it, leaving Total as it stood when the failure happened.
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3 in that order. If all
    ''' three are zero, Total is never assigned and keeps whatever value it already had.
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
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' mUMAC is the daily UMA when the concept's AplicaUma is "SI", and the DF minimum
                ' wage otherwise. Only company 012 uses it. IIf evaluates both parameters before
                ' choosing, so both must be readable.
                Dim mUMAC As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' A captured concept always wins: Cap1 is copied even when it is zero, and none of
                ' the company rules below run.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so this reads as (category S, nonzero flat
                    ' amount, company outside the listed seven) Or (company 005 with a branch
                    ' other than 005). The second group gets the flat amount whatever its
                    ' category, even when that amount is zero.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or ((mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005")) Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Inside the category S branch the company tests are separate Ifs, and
                        ' each one checks its own company key. Only company 004 can match two of
                        ' them, and both of those set the same flat amount. A worker whose company
                        ' matches none of them leaves Total unassigned. Companies 001 and 002 skip
                        ' worker types whose first two letters are "SM".
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            ' Charges 3% of the daily wage for each day in DNOM. For example, a
                            ' daily wage of 300 with DNOM 15 gives 300 × 0.03 × 15 = 135.
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total)
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * (.Item("DNOM").Total)
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' Company 003 also counts the DVAC and DPEND days. For example, a
                            ' daily wage of 200 with 14 + 1 + 0 days gives 200 × 0.03 × 15 = 90.
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        End If
                        ' For company 004, excluding type "SMA", the flat amount is charged in the
                        ' period that opens the month. The next test also charges it at month end,
                        ' but only if nothing has accumulated for concept 58 this month.
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        ' Company 005 branch 005 pays the flat amount only in the month-end
                        ' period. The other branches of company 005 are handled by the first
                        ' condition above.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * (.Item("DNOM").Total)
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                            ' Company 012 charges half of mUMAC in every period, with no
                            ' month-start or month-end test.
                            .Item("58").Total = mUMAC / 2
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to companies 009 and 012 with category S. For any other worker the Total is
    ''' left untouched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        ' The monthly cap is 69, charged as 34.5 per period, and the month-end
                        ' period tops it up. With 34.5 already taken it charges 34.5; with
                        ' nothing taken it charges 69. Other periods charge at most what is
                        ' left below 69, and nothing at 69 or more.
                        If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - (mANUALES.Item("58A").AcumuladoMensual)
                        Else
                            .Item("58A").Total = Max(0, Min(34.5, 69 - mANUALES.Item("58A").AcumuladoMensual))
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same scheme as 58A, with a monthly cap of 5 charged as 2.5 per period, and
    ''' applies to the same companies and category.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        ' At month end this charges whatever is still missing. With 2.5 already
                        ' taken it charges 2.5, and with nothing taken it charges 5.
                        If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - (mANUALES.Item("58B").AcumuladoMensual)
                        Else
                            ' Outside month end the charge is limited by what is left under the
                            ' cap. With 4 accumulated it charges Min(2.5, 1) = 1. With 5 or more,
                            ' Max clamps the result to 0 instead of producing a negative.
                            .Item("58B").Total = Max(0, Min(2.5, 5 - mANUALES.Item("58B").AcumuladoMensual))
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets Total to 0 first, so a worker who is neither captured nor category C ends with 0
    ''' rather than an earlier value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUMAC As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is multiplied by the Alimentos parameter. For example, Cap2 10 with
                        ' Alimentos 25 gives 250. Cap1 takes priority whenever it is nonzero.
                        .Item("59").Total = (.Item("59").Cap2 * gPARAMS02.Alimentos)
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' For category C workers the deduction mirrors the sum of the concept 40 and
                    ' 41 totals, so those must be calculated before this method.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is cleared first. After that, a captured Cap1 wins, and otherwise only category S
    ''' workers of company 005 branch 005 get the SeguroVidaSindicato amount in each period.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs without checking Capturado, so it always overwrites Total. Cap1 is multiplied by the
    ''' daily wage and Cap2 is added. For example, Cap1 3 with a daily wage of 250 and Cap2 100
    ''' gives 850, and zero captures give 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only concept: the Total is set from Cap1 when Capturado is true and is left as it
    ''' was otherwise. Concepts 65, 65B, 65C, 65F and 67 through 75 below follow the same rule.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 wins. Otherwise category S workers of company 001 get a flat 5 per period.
    ''' This test excludes only the exact type "SMA", not every type starting with "SM" as concept
    ''' 58 does.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    .Item("65A").Total = 5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Of the nested With blocks, the innermost is mANUALES, so every leading-dot .Item in this
    ''' method reads the annual accumulations. The period concepts are always named explicitly
    ''' through mCONCEPTOS.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' The charge applies only while concept 56 has a nonzero total in this
                        ' run, so 56 must be calculated before 66. Otherwise Total is forced to 0.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("66").Capturado Then
                                ' A capture takes the first nonzero of Cap1, Cap2 and Cap3. When
                                ' all three are zero, the final branch assigns Cap1, which gives
                                ' 0.
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            ' Without a capture, the policy amount is spread across the bimester
                            ' until the bimonthly accumulation reaches it, after which Total is 0.
                            ElseIf .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Then
                                    ' The last period of the bimester charges the exact remainder.
                                    ' For example, with a policy of 300 and 225 accumulated it
                                    ' charges 75, and with only 150 accumulated it charges 150.
                                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - (.Item("66").AcumuladoBimestral)
                                Else
                                    ' Each other period charges an equal share. For example, a
                                    ' policy of 300 over 4 periods gives 75.
                                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                mCONCEPTOS.Item("66").Total = 0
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
    ''' <summary>
    ''' Capture-only, like concept 63: when Capturado is false, the Total from before the call is
    ''' kept.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only: Cap1 becomes the Total when captured, and nothing is written otherwise.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' As with the other capture-only concepts, a concept that is not captured keeps whatever Total
    ''' it already had when this method is called.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
End Class
