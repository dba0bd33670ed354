' Computes one worker's payroll deduction concepts, with one method per concept key. Each method
' looks up its own entry in the concepts collection it is given and writes that entry's Total.
' When the entry is marked as captured, the Total usually comes from Cap1 (or Cap1..Cap3);
' otherwise it comes from rules based on company key, branch, category, worker type and period
' flags. Several methods read totals that other concepts already hold (DNOM, DVAC, DPEND, 40, 41,
' 56), so those concepts must be calculated first. Month-end and bimester-end periods use the
' annual collection's accumulations to top a charge up to a fixed figure. Each method catches its
' own exceptions, shows them in a message box and returns no value.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_VARIABLES_CALCULO

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first non-zero capture in the order Cap1, Cap2, Cap3. For example, Cap1=0,
    ''' Cap2=150, Cap3=80 gives a Total of 150. When all three are zero, Total is not assigned and
    ''' keeps whatever value it already had.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("56C").Cap1 <> 0 Then
                    mCONCEPTOS("56C").Total = mCONCEPTOS("56C").Cap1
                ElseIf mCONCEPTOS("56C").Cap2 <> 0 Then
                    mCONCEPTOS("56C").Total = mCONCEPTOS("56C").Cap2
                ElseIf mCONCEPTOS("56C").Cap3 <> 0 Then
                    mCONCEPTOS("56C").Total = mCONCEPTOS("56C").Cap3
                End If
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller's run goes on and the
            ' concept keeps any Total it held before the failure.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues for concept 58. A captured Cap1 wins outright. Otherwise a flat amount or a
    ''' per-company percentage rule applies. If no rule matches, Total is left untouched rather than
    ''' set to zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                'Seleccionando Concepto 58

                Dim UMA_Diario As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A captured value is copied as is, even when Cap1 is zero.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, and neither short-circuits. So the flat
                    ' CuotaSindicalMonto goes to category S workers outside companies 001-006 and
                    ' 012 when that amount is non-zero. It also goes to company 005 workers whose
                    ' branch is not 005, whatever their category and even when the amount is zero.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" _
                        And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" _
                                                                           And mTRABAJADOR.ClaveCompania.Trim <> "002" _
                                                                           And mTRABAJADOR.ClaveCompania.Trim <> "003" _
                                                                           And mTRABAJADOR.ClaveCompania.Trim <> "004" _
                                                                           And mTRABAJADOR.ClaveCompania.Trim <> "005" _
                                                                           And mTRABAJADOR.ClaveCompania.Trim <> "006" _
                                                                           And mTRABAJADOR.ClaveCompania.Trim <> "012") _
                        Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    Else

                        ' Reached by category S workers of the listed companies, and by company
                        ' 005 branch 005. At most one company block can match. When none does (for
                        ' example company 004 in a mid-month period), Total is not assigned.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                            ' 3% of the daily salary for each payroll day in DNOM, skipping worker
                            ' types whose first two letters are SM. For example, 400 × 0.03 × 15
                            ' days = 180.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then '! BASE VS SM 
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total

                            End If

                            ' Same formula as company 001 at 2%. For example, 400 × 0.02 × 15 =
                            ' 120.
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total

                            End If

                            ' Adds vacation and pending days to the payroll days, with no
                            ' worker-type exclusion. For example, 400 × 0.03 × (15 + 5 + 0) = 240.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)

                            End If

                            ' Company 004 charges the flat amount in the period that starts the
                            ' month.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                            End If

                            ' At month end, company 004 charges again only if nothing was
                            ' accumulated for 58 this month. This covers a month whose starting
                            ' period did not charge, so the worker is charged once per month.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                            End If

                            ' Company 005 branch 005 is kept out of the flat-rate branch above and
                            ' pays the flat amount only in the month-end period.
                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                            End If

                            ' Company 006 uses the 2% payroll-day formula with no worker-type
                            ' exclusion.
                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total

                            End If

                            ' Half of the daily UMA when concept 58 has AplicaUma set to SI,
                            ' otherwise half of the minimum wage. For example, a daily value of
                            ' 100 gives 50.
                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                .Item("58").Total = UMA_Diario / 2

                            End If

                        End If

                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Life-insurance union charge, applied only to category S workers of companies 009 and 012.
    ''' Other workers' Total is not touched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") _
                    AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        ' Normal periods charge 34.5. At month end, the charge becomes the
                        ' remainder needed to reach 69 for the month. For example, an accumulation
                        ' of 34.5 gives 34.5 and an accumulation of 0 gives 69. With an
                        ' accumulation of 69 or more, the else branch still charges 34.5.
                        If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                        Else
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
    ''' Follows the same pattern as 58A and applies to the same workers, but with 2.5 per period and
    ''' a monthly target of 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") _
                    AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        ' For example, at month end with 2.5 already accumulated the charge is
                        ' 2.5. With nothing accumulated it is the full 5.
                        If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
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
    ''' Canteen deduction. Total is reset first, so workers who are neither captured nor category C
    ''' end with zero.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim UMA_Diario As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("59").Total = 0

                ' Cap1 is taken as an amount. Cap2 is taken as a count multiplied by the Alimentos
                ' parameter; for example, 10 × Alimentos. A captured entry with both at zero gives
                ' zero.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Category C workers have the totals of concepts 40 and 41 deducted. Both must
                    ' be computed before this method runs, or the sum uses their earlier values.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reset to zero first, so only a capture or the company 005 branch 005 rule produces a charge.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("60A").Total = 0

                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" _
                  AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                    ' Category S workers of company 005 branch 005 get the SeguroVidaSindicato
                    ' parameter.
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputed on every call whether or not the entry is captured. Cap1 counts days of daily
    ''' salary and Cap2 adds a fixed amount. For example, 400 × 2 + 100 = 900. Zero captures give
    ''' zero.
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
    ''' Capture-only concept: Cap1 becomes Total when captured. Otherwise Total is not reset, so any
    ''' earlier value survives.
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
    ''' Same capture-only rule as concept 63.
    ''' </summary>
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
    ''' A captured Cap1 wins. Otherwise category S workers of company 001, except type SMA, are
    ''' charged a fixed 5 per period.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" _
                  And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    .Item("65A").Total = 5

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only, like 63. The uncaptured case leaves Total as it was.
    ''' </summary>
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

    ''' <summary>
    ''' Capture-only concept. The Total changes only when the entry is marked captured.
    ''' </summary>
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

    ''' <summary>
    ''' Capture-only, following the pattern of 63.
    ''' </summary>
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
    ''' Housing insurance, charged only when concept 56 already has a non-zero Total. So 56 must be
    ''' calculated before this method, and when it is zero this concept is forced to zero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            ' Takes the first non-zero of Cap1, Cap2 and Cap3. The final else
                            ' copies Cap1, which is zero at that point, so a captured entry with
                            ' all three at zero totals zero.
                            If .Item("66").Cap1 <> 0 Then   '1 BIMESTRE
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then   '2 BIMESTRE
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then   '3 BIMESTRE
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                .Item("66").Total = .Item("66").Cap1
                            End If

                        Else
                            ' Spreads the premium PolizaSeguroInfonavit across the periods of the
                            ' bimester. The bimester-end period charges whatever remains. For
                            ' example, a premium of 30 over 4 periods charges 7.5 per period; at
                            ' the end, with 20 accumulated, it charges 10.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then 'infonavit
                                If mPERIODO.IsBimestreFin Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral 'infonavit - acumulado
                                Else
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre  'infonavit
                                End If

                            Else
                                ' Once the bimester's accumulation has reached the premium,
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
    ''' Capture-only: Total comes from Cap1 only when the entry is marked captured.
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

    ''' <summary>
    ''' Capture-only concept, following the pattern of 63.
    ''' </summary>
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

    ''' <summary>
    ''' Capture-only. An uncaptured entry keeps its prior Total.
    ''' </summary>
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
    ''' Capture-only, following the pattern of 63.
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

    ''' <summary>
    ''' Capture-only concept. Cap1 is copied when the entry is captured.
    ''' </summary>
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

    ''' <summary>
    ''' Capture-only, following the pattern of 63.
    ''' </summary>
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

    ''' <summary>
    ''' Capture-only. The uncaptured case is left unchanged.
    ''' </summary>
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

    ''' <summary>
    ''' Capture-only concept, following the pattern of 63.
    ''' </summary>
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

    ''' <summary>
    ''' Capture-only: Cap1 is used when the entry is captured.
    ''' </summary>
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
    ''' Capture-only, following the pattern of 63. No automatic canteen charge is computed here,
    ''' unlike concept 59.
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
