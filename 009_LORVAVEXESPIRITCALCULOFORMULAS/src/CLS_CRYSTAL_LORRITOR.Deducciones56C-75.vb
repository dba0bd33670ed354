' Computes payroll deduction totals for concept codes 56C through 75 by writing the Total field of
' entries in the concept collection passed in. Each function reads the concept's captured values
' (Capturado, Cap1 to Cap3), the worker's company, branch, category and type codes, period flags,
' and monthly or bimonthly accumulations from the annual collection. Shared amounts come from
' gPARAMS02. Some rules read totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those
' must already hold their values for the period when these functions run. No function sets a
' return value, and each catches its own exceptions and shows them in a message box instead of
' propagating them.
Imports Minetra.CLS_SQL
Imports MinetraCore.Procesos
Imports Procnasa.Procesos
Imports Espirit_INVERT.NEGOCIO
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.METODOS
Imports MinetraCore.CLS_SQL


Partial Public Class CLS_CRYSTAL_LORRITOR
    Implements I_FORMULARIO

#Region " DESCUENTOS/APORTACIONES "


    ''' <summary>
    ''' Sets 56C from the first nonzero of Cap1, Cap2 and Cap3, in that order. For example, Cap1 =
    ''' 0, Cap2 = 120 and Cap3 = 80 give a Total of 120. When all three are zero, Total is not
    ''' written and keeps whatever it held before.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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


    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Daily UMA when the concept is flagged "SI" for UMA, otherwise the minimum wage
                ' parameter; only the company 012 rule below reads it.
                Dim UMA_Nomina As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' A captured value overrides every company rule and ends the calculation.
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                    Exit Function
                End If
                ' In VB, And binds tighter than Or, so this reads as (category S and a nonzero
                ' flat amount and company outside the listed codes) or (company 005 on a branch
                ' other than 005). The second half applies regardless of category and of whether
                ' the flat amount is zero. And does not short-circuit, so every Trim here runs.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And
                    gPARAMS02.CuotaSindicalMonto <> 0 And
                    (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") _
                    Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    ' Mid(..., 1, 2) takes the first two characters of the worker type, so every
                    ' type beginning with "SM" is excluded. Example: daily salary 400 and a DNOM
                    ' total of 7 give 400 * 0.03 * 7 = 84.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                    End If

                    ' Same base as company 001 at 2%: 400 * 0.02 * 7 = 56.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If

                    ' Counts DVAC and DPEND days along with DNOM and applies no worker-type
                    ' filter. Example: 400 * 0.03 * (7 + 2 + 1) = 120.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    End If

                    ' Company 004 charges the flat amount in the period flagged as the start of
                    ' the month.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    ' At month end the flat amount is charged only when 58 has no monthly
                    ' accumulation, so a month that has already accumulated a charge is not
                    ' charged again here.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And
                        mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And
                        mANUALES.Item("58").AcumuladoMensual = 0 And
                        mPERIODO.IsMesFin Then _
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    ' Company 005 on branch 005 falls through the first condition and is charged
                    ' the flat amount only in the month-end period.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And
                        mTRABAJADOR.ClaveSucursal.Trim = "005" And
                        mPERIODO.IsMesFin Then _
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If

                    ' Half of the daily UMA or minimum wage chosen above. For example, a daily
                    ' value of 100 gives 50.
                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                        .Item("58").Total = UMA_Nomina / 2
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to category S workers in companies 009 and 012; for anyone else, Total is left
    ''' untouched.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' A captured Cap1 wins over the per-period schedule.
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                        ElseIf mPERIODO.IsMesFin Then
                            .Item("58A").Total = 0
                        Else
                            ' Every period that is not month end charges half the monthly amount.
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
    ''' Same scheme as 58A with a monthly amount of 5 and 2.5 per period that is not month end,
    ''' limited to category S workers in companies 009 and 012.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                            ' Exit Function keeps the schedule below from overwriting the captured
                            ' amount.
                            Exit Function
                        End If
                        ' Month-end top-up. An accumulation of 2.5 gives 2.5, and an accumulation
                        ' of 0 gives the full 5.
                        If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                        ElseIf mPERIODO.IsMesFin Then
                            .Item("58B").Total = 0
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

    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UMA_Nomina As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Starting from zero means an uncaptured worker who is not in category C ends with
                ' 0 instead of a stale Total.
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    ' Cap1 is taken as an amount and has priority. Cap2 is used only when Cap1 is
                    ' zero and is multiplied by the food parameter. For example, Cap2 = 10 with a
                    ' parameter of 25 gives 250.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                    ' Category C workers are charged the sum of the current totals of concepts 40
                    ' and 41, so those must be computed before this runs.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset first, so a worker who is not captured and does not qualify below ends
                ' with 0.
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Always computed, with no Capturado check: daily salary times Cap1 plus the
                    ' amount in Cap2. For example, salary 400, Cap1 = 3 and Cap2 = 100 give 1300.
                    ' The leading dots refer to the inner With, mCONCEPTOS.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Pure pass-through of Cap1. When the concept is not captured, Total keeps its
                ' prior value instead of being zeroed.
                If .Item("63").Capturado Then _
                    .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same pass-through rule: Total changes only when the concept is captured.
                If .Item("65").Capturado Then _
                    .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured value wins; otherwise category S workers of company 001 whose type is
                ' not exactly "SMA" are charged a flat 5 per period.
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
    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through; no default amount applies.
                If .Item("65B").Capturado Then _
                    .Item("65B").Total = .Item("65B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1 only.
                If .Item("65C").Capturado Then _
                    .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1 only.
                If .Item("65F").Capturado Then _
                    .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' Concept 66 is charged only when concept 56 already has a nonzero total
                        ' for the period, so 56 must be computed first; otherwise it is forced to
                        ' 0.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("66").Capturado Then
                                ' Takes the first nonzero of Cap1, Cap2 and Cap3. When all are
                                ' zero, the final branch assigns Cap1, which is then 0.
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
                                ' Inside With mANUALES, .Item("66") here reads the annual
                                ' collection, not mCONCEPTOS, so the check is against what the
                                ' bimester has already accumulated.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' Spreads the policy over the bimester and charges the
                                    ' remainder in its last period. For example, a policy of 30
                                    ' over 4 periods gives 7.5 in each earlier period; with 22.5
                                    ' accumulated at bimester end, the last charge is 30 - 22.5 =
                                    ' 7.5.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    Else
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    ' Once the bimester has accumulated the full policy amount,
                                    ' nothing more is charged.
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
    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through; Total is not reset when the concept is not captured.
                If .Item("67").Capturado Then _
                    .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1.
                If .Item("68").Capturado Then _
                    .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1.
                If .Item("68A").Capturado Then _
                    .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1.
                If .Item("69").Capturado Then _
                    .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1.
                If .Item("70").Capturado Then _
                    .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1.
                If .Item("71D").Capturado Then _
                    .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1.
                If .Item("72").Capturado Then _
                    .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function


    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Captured pass-through of Cap1; without a capture, Total keeps its earlier value.
                If .Item("73").Capturado Then _
                    .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function


    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1.
                If .Item("74").Capturado Then _
                    .Item("74").Total = .Item("74").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function


    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured pass-through of Cap1; unlike 59, there is no category-based default.
                If .Item("75").Capturado Then _
                    .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
