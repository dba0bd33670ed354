' Computes payroll deduction concepts 58 through 78 for one worker and one period, each method
' writing the Total of its own entry in the shared mCONCEPTOS collection. Most methods share one
' shape: a captured concept takes Cap1 as its Total; otherwise a rule keyed on the worker's
' company code, branch, category factor and worker type sets it, or the prior Total is left alone.
' Some rules read totals that must already be computed (DNOM, DVAC, DPEND, 40, 41, 56), month and
' bimester flags from mPERIODO, and accumulations in mANUALES that cap monthly or bimonthly
' charges. Each method catches its own exceptions and shows a message box prefixed with its name,
' leaving that concept's Total as it stood, and none assigns a return value.
Imports System.Windows.Forms
Imports PROCNOM
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_UTILERIAS

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 58 takes the first matching case: a captured amount, then the flat
    ''' CuotaSindicalMonto for the listed company conditions, then per-company rules for category S
    ''' workers in the Else branch.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UMA_DF As Double
                ' Chooses the daily UMA parameter when the concept's AplicaUma flag is "SI",
                ' otherwise the daily minimum wage; IIf evaluates both arguments and returns
                ' Object, converted here to Double, and only the company 012 rule reads it.
                UMA_DF = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("58").Capturado = True Then
                    ' A captured amount overrides every rule below.
                    .Item("58").Total = .Item("58").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or _
                        (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    ' Because And binds tighter than Or, this flat amount applies either to
                    ' category S workers outside companies 001, 002, 003, 004, 006 and 012 when
                    ' the parameter is non-zero, or to any company 005 worker outside branch 005
                    ' regardless of category or parameter.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                Else
                    ' Each company test below is an independent If; companies not listed leave
                    ' Total unchanged, and the two company 004 tests assign the same amount, so
                    ' overlap between them does not change the result.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ''responsabilidad patronal, compañía 001
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            ' Worker types whose trimmed first two characters are SM are excluded
                            ' here; d_77 charges them for companies 001 and 002. Example: daily
                            ' wage 300 and DNOM 15 give 300 * 0.03 * 15 = 135.
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                        End If

                        ''responsabilidad patronal, compañía 002
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            ' Same base as company 001 at 2%: daily wage 300 and DNOM 15 give 90.
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                        End If

                        ''responsabilidad patronal,  Empacadora
                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                            ' The day base adds DVAC and DPEND to DNOM, so those totals must be
                            ' computed first; wage 300 with 12, 2 and 1 days gives 300 * 0.03 * 15
                            ' = 135.
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        End If

                        ''responsabilidad patronal,  Broilleras
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                            ' The exclusion here compares the whole trimmed type with "SMA", not a
                            ' two-character prefix as for companies 001 and 002.
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' At month end the flat amount is charged only when the monthly
                        ' accumulation for 58 is still zero, so a month already charged is not
                        ' charged again here.
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ''responsabilidad patronal, compañía 005 sucursal 005
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                            ' Company 005, branch 005 is charged only in the period that closes
                            ' the month.
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ''responsabilidad patronal, Restaurante
                        If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                            ' Same formula as company 002: 2% of the daily wage times DNOM.
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                        End If

                        ''responsabilidad patronal, compañía 012
                        If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                            ' Half the daily base chosen above; a UMA_DF of 100 gives 50.
                            .Item("58").Total = UMA_DF / 2
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The message names the method; the caller gets no exception and Total keeps whatever
            ' value it had.
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A applies only to category S workers of companies 009 and 012 and works toward a
    ''' monthly total of 69, using the month's accumulation in mANUALES.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' A captured amount replaces the monthly schedule entirely.
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' At month end the charge is whatever is missing from 69: with 34.5
                            ' already accumulated it charges 34.5, with nothing accumulated it
                            ' charges the full 69.
                            If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69.0 - mANUALES.Item("58A").AcumuladoMensual
                            ElseIf mPERIODO.IsMesFin Then
                                ' Month end with 69 or more already accumulated charges nothing.
                                .Item("58A").Total = 0
                            Else
                                ' Every period other than month end charges a fixed 34.5, half of
                                ' 69.
                                .Item("58A").Total = 69.0 / 2.0
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors are shown to the user and Total keeps its prior value.
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 58B mirrors 58A for the same companies and category, with a monthly total of 5
    ''' instead of 69.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            ' Month end tops up to 5: an accumulation of 2.5 gives 2.5 here, an
                            ' accumulation of 0 gives 5.
                            If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                .Item("58B").Total = 5.0 - mANUALES.Item("58B").AcumuladoMensual
                            ElseIf mPERIODO.IsMesFin Then
                                .Item("58B").Total = 0
                            Else
                                ' Periods other than month end charge 2.5; month end with 5 or
                                ' more accumulated charges 0 through the branch above.
                                .Item("58B").Total = 5.0 / 2.0
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 59 is reset first, so a worker matching no case below ends with 0 rather than a
    ''' leftover Total.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim UMA_DF As Double
                UMA_DF = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("59").Total = 0
                ' Among captured values, Cap1 is an amount and wins if non-zero; otherwise Cap2 is
                ' multiplied by the Alimentos parameter, e.g. Cap2 3 with Alimentos 40 gives 120.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = (.Item("59").Cap2 * gPARAMS02.Alimentos)
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Uncaptured category C workers are charged the sum of concepts 40 and 41, so
                    ' those totals must be computed before this method runs.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 60A is reset to 0, then takes the captured Cap1 or, for category S workers of
    ''' company 005 branch 005, the SeguroVidaSindicato parameter; everyone else stays at 0.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ''Sindicalizados compañía 005 sucursal 005
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 61 ignores the Capturado flag: Cap1 multiplies the daily wage and Cap2 is added, so
    ''' wage 300, Cap1 2 and Cap2 100 give 700, and zero captures give 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception

            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 63 only copies a captured Cap1; when not captured its Total is left untouched, not
    ''' reset.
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

    ''' <summary>
    ''' Concept 65 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Concept 65A takes a captured Cap1; otherwise category S workers of company 001 whose trimmed
    ''' type is not exactly "SMA" are charged a fixed 5, and others keep their prior Total.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And _
                       mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 65B has no computed rule; only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Concept 65C is set from a captured Cap1 only; otherwise the existing Total stays.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Concept 65F is set from a captured Cap1 only; otherwise the existing Total stays.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Concept 66 is charged only when concept 56 has a non-zero Total, so 56 must be computed
    ''' first; otherwise it is forced to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        ' A capture uses the first non-zero of Cap1, Cap2 and Cap3; with all three
                        ' zero it falls back to Cap1, which gives 0.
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
                            ' Without a capture the PolizaSeguroInfonavit amount is spread over
                            ' the bimester: while the bimester's accumulation is below it,
                            ' ordinary periods charge an equal share and the closing period
                            ' charges the remainder.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Then
                                    ' Example: a policy of 30 with 22.5 already accumulated
                                    ' charges 7.5 in the period that closes the bimester.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    ' Example: a policy of 30 over 4 periods in the bimester
                                    ' charges 7.5 per period.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                ' Once the bimester's accumulation reaches the policy amount
                                ' nothing more is charged.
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
    ''' Concept 67 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Concept 68 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 68A copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 69 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 70 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' Concept 71D copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Concept 72 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 73 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Concept 74 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Concept 75 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


    ''' <summary>
    ''' Concept 77 covers the worker types starting with SM that the 58 rules for companies 001 and
    ''' 002 exclude; other types and companies keep their prior Total unless captured.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                Else
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then
                            ' Companies 001 and 002 charge 5% of the daily wage per DNOM day: wage
                            ' 300 and DNOM 15 give 225.
                            .Item("77").Total = (mTRABAJADOR.SueldoDiario * 0.05) * .Item("DNOM").Total
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                            ' Company 004 charges a fixed 284 each period, with no month flag or
                            ' accumulation check.
                            .Item("77").Total = 284
                        End If
                    End If
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 78 copies a captured Cap1 and otherwise leaves Total unchanged.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

End Class
