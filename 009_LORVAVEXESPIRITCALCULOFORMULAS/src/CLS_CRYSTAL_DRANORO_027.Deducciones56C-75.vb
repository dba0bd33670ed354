' Computes payroll deduction amounts, with one method per deduction concept code, and each method
' writes the Total of its concept in the worker's concept collection for the current period. Most
' concepts copy a manually captured amount when Capturado is set. The rest derive the amount from
' the worker's company code, branch, category and worker type, from global parameters in
' gPARAMS02, and from period flags such as month end or bimester end. Several methods read the
' Totals of other concepts in the same collection (DNOM, DVAC, DPEND, 40, 41, 56), so those
' concepts need their values for this run first. The annual collection supplies monthly or
' bimonthly accumulations that let a period-end charge top up to a fixed amount. Each method
' catches any exception and shows it in a message box naming the method, then returns, so
' processing goes on with whatever Total was already written.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO


    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3, in that order, as the Total for 56C. For
    ''' example, Cap1 = 0, Cap2 = 120 and Cap3 = 80 gives 120. When all three are zero, the Total is
    ''' left as it was rather than reset, and no Capturado check is made.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                        mSALDOS As CLS_SALDOS_COLLECTION,
                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Union dues for concept 58. A capture wins; otherwise the result is a flat parameter amount
    ''' or a percentage of daily wage, chosen by company code, branch, worker type and period flags.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim fPase_Lista As Double

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' The base is the daily UMA value when the concept marks AplicaUma as
                        ' "SI", otherwise the minimum-wage parameter. Only the company 012 rule
                        ' below uses it, at half, so a base of 100 yields 50.
                        fPase_Lista = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' A capture overrides every rule, and only Cap1 is read.
                        If .Item("58").Capturado = True Then
                            .Item("58").Total = .Item("58").Cap1
                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And
                            gPARAMS02.CuotaSindicalMonto <> 0 And
                           (mTRABAJADOR.ClaveCompania.Trim <> "001" And
                            mTRABAJADOR.ClaveCompania.Trim <> "002" And
                            mTRABAJADOR.ClaveCompania.Trim <> "003" And
                            mTRABAJADOR.ClaveCompania.Trim <> "004" And
                            mTRABAJADOR.ClaveCompania.Trim <> "006" And
                            mTRABAJADOR.ClaveCompania.Trim <> "012") Or
                           (mTRABAJADOR.ClaveCompania.Trim = "005" And
                            mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                            ' And binds tighter than Or, so two groups reach this branch. The
                            ' first is a category S worker with a nonzero CuotaSindicalMonto whose
                            ' company is not 001, 002, 003, 004, 006 or 012. The second is any
                            ' worker of company 005 outside branch 005, whatever the category or
                            ' amount. Both groups get the flat CuotaSindicalMonto.
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else

                            ' Remaining category S workers are handled per company below, and
                            ' company 005 branch 005 also lands here. A worker who matches none of
                            ' these rules, or is not category S, keeps the Total already stored in
                            ' the concept.
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                                ' Company 001 charges 3% of daily wage per nominal day, skipping
                                ' worker types whose first two characters are "SM". For example, a
                                ' daily wage of 400 and a DNOM total of 7 give 400 × 0.03 × 7 =
                                ' 84.
                                If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                                End If

                                ' Company 002 uses the same formula at 2%, with the same "SM"
                                ' prefix exclusion.
                                If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                                End If

                                If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                    ' Company 003 applies 3% over nominal, vacation and DPEND days
                                    ' together, with no worker type exclusion. For example, 300 ×
                                    ' 0.03 × (5 + 2 + 0) = 63.
                                    .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                                    ' 14 de Dic del 2009
                                End If

                                ' Company 004, except worker type exactly "SMA", is charged the
                                ' flat amount in the period flagged as the start of the month.
                                If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA") And mPERIODO.IsMesInicio Then
                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    ' 14 de Dic del 2009
                                End If

                                ' At month end the same company is charged the flat amount only if
                                ' nothing has accumulated for 58 in the month yet.
                                If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA") And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    ' 14 de Dic del 2009
                                End If

                                ' Company 005 branch 005 is charged the flat amount only in the
                                ' month-end period, and earlier periods of the month leave the
                                ' Total as it was.
                                If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If

                                ' Company 006 uses 2% of daily wage times nominal days, with no
                                ' worker type check.
                                If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                    .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                                End If
                                ' Company 012 ignores wages and uses half of the base chosen at
                                ' the top.
                                If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                    .Item("58").Total = fPase_Lista / 2
                                End If

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only to category S workers of companies 009 and 012, and other workers keep their
    ''' current 58A Total. Without a capture, a flat 34.5 is charged each period, and the month-end
    ''' period instead tops the month up to 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mANUALES
                With mPERIODO
                    With mTRABAJADOR
                        With mCONCEPTOS
                            If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                If .Item("58A").Capturado Then
                                    .Item("58A").Total = .Item("58A").Cap1
                                Else
                                    ' At month end the charge is the gap to 69. With 34.5 already
                                    ' accumulated the charge is 34.5, and with 0 accumulated it is
                                    ' 69. When 69 or more has accumulated, the Else branch charges
                                    ' 34.5.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    Else
                                        .Item("58A").Total = 34.5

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
    ''' Follows the same scheme as 58A, for the same companies and category, with a monthly target
    ''' of 5 and a per-period amount of 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mANUALES
                With mPERIODO
                    With mTRABAJADOR
                        With mCONCEPTOS
                            If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                If .Item("58B").Capturado Then
                                    .Item("58B").Total = .Item("58B").Cap1
                                Else
                                    ' For example, at month end with 2.5 accumulated the charge is
                                    ' 2.5, and with 1 accumulated it is 4.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    Else
                                        .Item("58B").Total = 2.5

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
    ''' Resets 59 to zero first, so any path that sets nothing leaves 0 rather than a value from an
    ''' earlier calculation.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                          )

        Try
            With mCONCEPTOS
                Dim fLimite As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ' Cap1 takes precedence when nonzero. Otherwise Cap2 is read as a quantity
                    ' priced by the Alimentos parameter, so Cap2 = 3 and Alimentos = 20 gives 60.
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Uncaptured category C workers are charged the sum of the Totals of concepts
                    ' 40 and 41, which must already be computed. Other categories stay at 0.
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
    ''' Resets 60A to zero, then takes Cap1 when captured. Otherwise category S workers of company
    ''' 005 branch 005 get the SeguroVidaSindicato parameter, and everyone else ends at 0.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("60A").Total = 0
                    If .Item("60A").Capturado Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always computed, with no Capturado check. Cap1 counts days of daily wage and Cap2 adds a
    ''' fixed amount, so a wage of 300 with Cap1 = 2 and Cap2 = 150 gives 750. With both captures at
    ''' zero the Total becomes 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Capture-only: Cap1 becomes the Total when Capturado is true, and otherwise the Total keeps
    ''' whatever value it already had.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only, and Cap2 and Cap3 are never consulted.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A capture wins. Otherwise category S workers of company 001 whose type is not exactly "SMA"
    ''' get a flat 5 per period, and others keep their current Total.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("65A").Capturado Then
                        .Item("65A").Total = .Item("65A").Cap1
                    ElseIf (mTRABAJADOR.CategoriaFactor.Trim = "S" And
                           mTRABAJADOR.ClaveCompania.Trim = "001" And
                           mTRABAJADOR.TipoTrabajador.Trim <> "SMA") Then

                        .Item("65A").Total = 5

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: there is no computed default, so an uncaptured period does not change 65B.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only, and an uncaptured period leaves the Total unchanged rather than zeroed.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only, with no rule based on worker, company or period.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Charged only when concept 56 already has a nonzero Total for this period; otherwise 66 is
    ''' forced to 0. This makes the result depend on 56 being calculated before this method runs.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then

                        ' With a capture, the first nonzero of Cap1, Cap2 and Cap3 is used. If all
                        ' are zero, the final branch still assigns Cap1, giving 0.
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
                            With mANUALES
                                ' Without a capture, the PolizaSeguroInfonavit amount is spread
                                ' across the bimester, and charging stops once the bimonthly
                                ' accumulation reaches it.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                    ' At bimester end the remainder is charged so the bimester
                                    ' sums to the policy amount. For example, a policy of 30 over
                                    ' 4 periods charges 7.5 each, and the last period charges 7.5
                                    ' if 22.5 has accumulated, or 10 if only 20 has.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    Else
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    ' The policy amount is already covered for this bimester, so
                                    ' nothing more is charged.
                                    mCONCEPTOS.Item("66").Total = 0

                                End If
                            End With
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
    ''' Capture-only, and Cap1 is the sole input.
    ''' </summary>
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only, with no default when Capturado is false.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only, and the worker and period arguments are not consulted.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only, and an uncaptured period keeps the previous Total.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only: Cap1 is copied as the Total when Capturado is true.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only, with no computed default.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only, and Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only, and an uncaptured period leaves 73 as it was.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only: Cap1 is copied when Capturado is true.
    ''' </summary>
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only; it is separate from the computed canteen deduction in concept 59.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
