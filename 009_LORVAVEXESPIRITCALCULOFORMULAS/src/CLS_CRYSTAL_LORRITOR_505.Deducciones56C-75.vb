' Computes payroll deductions for one worker in one period, one concept per method. Each method
' looks up entries in the concepts collection by code and writes that code's Total. The amount
' comes from captured amounts (Cap1, Cap2, Cap3), from global parameters in gPARAMS02, from worker
' fields such as company, branch, category and type, or from period flags. Several methods read
' the Totals of other codes (DNOM, DVAC, DPEND, 40, 41, 56), so those codes must be calculated
' first; others read month or bimester accumulations from the annual collection to top up or stop
' the period amount. Each method catches any exception and shows it in a message box, so a failure
' leaves the Total as far as it had been set.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Convert
Imports System.Math
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.dml
Imports LORVAVEX.ESPIRIT.CLS_CALCULOS_VARIOS
Imports Espirit_INVERT.MOD_TABLAS
Imports Espirit_INVERT.MOD_CONSTANTES

Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero captured amount in the order Cap1, Cap2, Cap3; for example Cap1 = 0,
    ''' Cap2 = 150, Cap3 = 200 gives 150. When all three are zero the Total is not touched and keeps
    ''' whatever value it already had.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Union dues: a captured amount wins; otherwise a flat parameter amount or a percentage of
    ''' daily salary is chosen by company, branch, worker type and period position. A worker who
    ''' matches no rule keeps the Total already in the collection.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' IIf evaluates both arguments and returns Object, converted here to Double; the
                ' value is read only by the company 012 rule below.
                Dim ValorUMA As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A captured entry uses Cap1 as is, even when Cap1 is zero.
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                    (mTRABAJADOR.ClaveCompania.Trim <> "001" And
                    mTRABAJADOR.ClaveCompania.Trim <> "002" And
                    mTRABAJADOR.ClaveCompania.Trim <> "003" And
                    mTRABAJADOR.ClaveCompania.Trim <> "004" And
                    mTRABAJADOR.ClaveCompania.Trim <> "005" And
                    mTRABAJADOR.ClaveCompania.Trim <> "006" And
                    mTRABAJADOR.ClaveCompania.Trim <> "012") Or mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005" Then

                    ' In VB, And binds tighter than Or, so this branch is taken when (category S,
                    ' nonzero flat amount and company outside the listed keys) or (company 005
                    ' with branch other than 005). The second group does not check category or
                    ' amount. Because And/Or do not short-circuit, every Trim call runs, and a
                    ' null field raises an exception that goes to the Catch.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    ' Within category S the If blocks below are independent, and each company key
                    ' matches at most a few of them, so the last matching block sets the Total.
                    ' Mid(...,1,2) compares the first two characters of the worker type. Example:
                    ' SueldoDiario 300, DNOM 15 gives 300 * 0.03 * 15 = 135.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total

                    End If

                    ' Same shape as company 001 but at 2%; with SueldoDiario 300 and DNOM 15 the
                    ' result is 90.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If

                    ' Adds vacation and pending days to the nominal days before applying 3%; with
                    ' 300 and days 12 + 2 + 1 the result is 300 * 0.03 * 15 = 135.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    End If

                    ' Company 004 charges the flat amount in the first period of the month.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    ' In the last period of the month, the flat amount is charged again only when
                    ' nothing was accumulated for this concept during the month, so at most one
                    ' charge falls in a month that has a start and an end period.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    ' A company 005 worker in branch 005 with category S fails both groups of the
                    ' first condition and arrives here, paying the flat amount only in the month's
                    ' closing period.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    ' Uses 2% of daily salary times nominal days, with no worker-type filter.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If

                    ' Half of the daily UMA or minimum wage picked above; with a value of 100 the
                    ' Total is 50.
                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                        .Item("58").Total = ValorUMA / 2
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Applies only to companies 009 and 012 in category S. A captured amount wins. In the month's
    ''' last period, when the month's accumulation is under 69, the Total is the difference to 69;
    ''' in every other period it is 34.5. Example: 34.5 already accumulated at month end gives 69 -
    ''' 34.5 = 34.5, and 50 accumulated gives 19.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado = True Then
                        .Item("58A").Total = .Item("58A").Cap1

                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                        .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual

                    Else
                        .Item("58A").Total = 34.5
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same rule as 58A with a monthly target of 5 and 2.5 per period; with 1 accumulated at month
    ''' end the Total is 4.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    If .Item("58B").Capturado = True Then
                        .Item("58B").Total = .Item("58B").Cap1

                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                        .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                    Else
                        .Item("58B").Total = 2.5

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' The Total is cleared first, so a stale value cannot survive when no branch sets it.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim ValorUMA As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1

                    ' With no direct amount, Cap2 is taken as a quantity priced by the meal
                    ' parameter; for example 3 with a parameter of 20 gives 60.
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos

                    Else
                        .Item("59").Total = 0

                    End If

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Category C workers pay back the sum of the Totals of concepts 40 and 41, so
                    ' those must be calculated before this method.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cleared first, then either the captured Cap1 or, for category S in company 005 branch 005,
    ''' the life insurance parameter. Anyone else ends at zero.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' Not gated by Capturado: the Total is always recalculated as Cap1 days of daily salary plus
    ''' the fixed amount in Cap2. Multiplication binds first, so SueldoDiario 300, Cap1 2, Cap2 100
    ''' gives 700. Both captures at zero give zero.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Pass-through rule shared by most methods below: when captured, Cap1 becomes the Total; when
    ''' not captured, the Total is not reset and keeps any earlier value.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Capturado is tested directly as a Boolean, which behaves the same as comparing
                ' it with True.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured amount wins; otherwise category S workers of company 001 whose type is not SMA
    ''' pay a fixed 5.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado = True Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1

                    ' Inside the inner With block a leading dot refers to the worker, not the
                    ' concepts, which is why the concept lookups here are written out in full.
                    ElseIf .CategoriaFactor.Trim = "S" And
                           .ClaveCompania.Trim = "001" And
                           mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then

                        mCONCEPTOS.Item("65A").Total = 5

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the Total; a worker with no capture keeps the earlier value.
    ''' </summary>
    Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Housing insurance is charged only when concept 56 has a nonzero Total in this run, so 56
    ''' must be calculated first; otherwise the Total is forced to zero.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then

                        ' A captured entry takes the first nonzero of Cap1, Cap2, Cap3, and falls
                        ' back to Cap1 (zero) when all are zero, so the Total is always
                        ' overwritten.
                        If mCONCEPTOS.Item("66").Capturado Then
                            If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                .Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                .Item("66").Total = mCONCEPTOS.Item("66").Cap2
                            ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                .Item("66").Total = mCONCEPTOS.Item("66").Cap3
                            Else
                                .Item("66").Total = mCONCEPTOS.Item("66").Cap1

                            End If
                        Else
                            ' Without a capture, the bimester's policy premium is spread over the
                            ' periods and stops once the accumulation reaches the premium, giving
                            ' zero.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Then
                                    ' The closing period charges the remainder, so rounding or
                                    ' missed periods are absorbed. Example: premium 30 with 22.5
                                    ' accumulated gives 7.5.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    ' Earlier periods charge an equal share; a premium of 30 over
                                    ' 4 periods gives 7.5 each.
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
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured Cap1 becomes the housing deduction; no other source is used.
    ''' </summary>
    Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Dental discount follows the same capture-only rule; uncaptured workers keep the prior Total.
    ''' </summary>
    Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Car insurance is never derived from parameters here; it comes only from Cap1 when captured.
    ''' </summary>
    Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Equipment replacement fee is taken from Cap1 only when captured.
    ''' </summary>
    Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Unlike concept 59, this canteen deduction does not clear its Total first, so an uncaptured
    ''' entry keeps any value set earlier.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
