' Computes payroll deduction concepts 56C through 75 for one worker in one period, and each method
' writes the Total of its own entry in the mCONCEPTOS collection. Most methods copy the captured
' amount Cap1 when the concept is flagged Capturado. The others derive the amount from the
' worker's company, branch, category and type, from period flags such as IsMesInicio, IsMesFin or
' IsBimestreFin, and from accumulated amounts in mANUALES. Some read the totals of other concepts
' in the same collection (DNOM, DVAC, DPEND, 40, 41, 56), so those must be computed before these
' methods run. Every method catches any exception, shows it in a message box and lets the
' calculation go on, and none of them sets a return value.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.ConceptoPrima

Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first non-zero captured amount, checking Cap1, then Cap2, then Cap3. For example,
    ''' Cap1 = 0 and Cap2 = 250 gives 250 even when Cap3 is also set. If all three are zero, the
    ''' Total is left as it was and is not reset.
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
    ''' The union dues amount for 58 comes from the first rule that applies: a captured Cap1, then a
    ''' flat parameter amount, then a per-company formula chosen by category, company and branch.
    ''' Total is not reset first, so a worker who matches no rule keeps whatever Total the concept
    ''' already held.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' IIf evaluates both parameters before it chooses. UMA gets the daily UMA when the
                ' concept is marked AplicaUma = "SI" and the DF minimum wage otherwise. Only the
                ' company 012 rule below uses it.
                Dim UMA As Double = IIf(.Item("58").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so the condition below reads as (category S, a
                    ' non-zero CuotaSindicalMonto and a company other than 001, 002, 003, 004, 006
                    ' and 012) Or (company 005 with a branch other than 005). The second
                    ' alternative does not test the category. Plain And evaluates every part, so
                    ' each Trim call runs even after an earlier test has failed.
                    With mTRABAJADOR

                        'Las convirtio a ordinarios

                        If .CategoriaFactor.Trim = "S" And
                           LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto <> 0 And
                           .ClaveCompania.Trim <> "001" And
                           .ClaveCompania.Trim <> "002" And
                           .ClaveCompania.Trim <> "003" And
                           .ClaveCompania.Trim <> "004" And
                           .ClaveCompania.Trim <> "006" And
                           .ClaveCompania.Trim <> "012" Or
                           .ClaveCompania.Trim = "005" And Not .ClaveSucursal.Trim = "005" Then

                            mCONCEPTOS.Item("58").Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto


                        ' Reached only by category S workers who missed the flat-amount rule:
                        ' those in the listed companies, those with a zero CuotaSindicalMonto, or
                        ' those in company 005 branch 005. The company checks below are separate
                        ' Ifs. For 004 both checks may fire, and the later one writes the same
                        ' amount.
                        ElseIf .CategoriaFactor.Trim = "S" Then

                            ' Company 001 charges 3% of the daily salary for each day in DNOM and
                            ' skips types that start with "SM". For example, SueldoDiario 300 and
                            ' DNOM 7 give 300 * 0.03 * 7 = 63.
                            If .ClaveCompania.Trim = "001" And Not Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then

                                'Solo validamos que no sea eventual para que descuente DNOM solo cuando labora
                                mCONCEPTOS.Item("58").Total = ((.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total)

                            End If

                            ' Same rule as company 001 but at 2%, so salary 300 and DNOM 7 give
                            ' 300 * 0.02 * 7 = 42.
                            If .ClaveCompania.Trim = "002" And Not Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then

                                'Solo validamos que no sea eventual para que descuente DNOM solo cuando labora
                                mCONCEPTOS.Item("58").Total = ((.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total)
                            End If

                            ' Company 003 applies 3% over the days in DNOM, DVAC and DPEND
                            ' together and has no type exclusion. For example, DNOM 5, DVAC 2,
                            ' DPEND 0 and salary 300 give 300 * 0.03 * 7 = 63.
                            If .ClaveCompania.Trim = "003" Then
                                mCONCEPTOS.Item("58").Total = ((.SueldoDiario * 0.03) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total))
                            End If

                            ' Company 004, excluding only the exact type SMA, charges the flat
                            ' amount in the period that starts the month.
                            If .ClaveCompania.Trim = "004" And
                                   Not .TipoTrabajador.Trim = "SMA" And mPERIODO.IsMesInicio Then

                                mCONCEPTOS.Item("58").Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto

                            End If

                            ' At month end the flat amount is charged again only if nothing has
                            ' been accumulated for 58 this month. This way a worker who missed the
                            ' month-start charge still pays once.
                            If .ClaveCompania.Trim = "004" And
                                   Not .TipoTrabajador.Trim = "SMA" And
                                   mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then

                                mCONCEPTOS.Item("58").Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto

                            End If

                            ' Company 005 branch 005 pays the flat amount once a month, in the
                            ' month-end period.
                            If .ClaveCompania.Trim = "005" And
                                   .ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then

                                mCONCEPTOS.Item("58").Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto

                            End If

                            ' Company 006 charges 2% of the daily salary per DNOM day, with no
                            ' type exclusion.
                            If .ClaveCompania.Trim = "006" Then

                                mCONCEPTOS.Item("58").Total = ((.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total)

                            End If

                            ' Company 012 is charged half of the UMA value chosen above; for
                            ' example, a chosen daily value of 100 gives 50.
                            If .ClaveCompania.Trim = "012" Then
                                mCONCEPTOS.Item("58").Total = UMA / 2

                            End If


                        End If
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58A applies only to category S workers of companies 009 and 012, and all other
    ''' workers keep their current Total. Of the nested With blocks, mTRABAJADOR is the innermost,
    ''' so unqualified members below refer to the worker.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR

                            If (.ClaveCompania.Trim = "009" Or
                               .ClaveCompania.Trim = "012") _
                             AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    ' Without a capture the monthly charge is 69. It is split into
                                    ' 34.5 in each period that is not month end, plus a top-up at
                                    ' month end. Accumulated 34.5 gives 69 - 34.5 = 34.5,
                                    ' accumulated 0 gives 69, and anything already at or above 69
                                    ' gives 0.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    ElseIf mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58A").Total = 0
                                    Else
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
    ''' <summary>
    ''' Uses the same scheme as 58A for concept 58B, with a monthly amount of 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR

                            If (.ClaveCompania.Trim = "009" Or
                             .ClaveCompania.Trim = "012") _
                             AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    ' Charges 2.5 in each period that is not month end, and month
                                    ' end tops up to 5. Accumulated 2.5 gives 2.5, while
                                    ' accumulated 6 gives 0.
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

    ''' <summary>
    ''' Concept 59 starts from zero, so a worker who matches no rule ends with 0 rather than a
    ''' previous value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UMA As Double = IIf(.Item("59").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' A non-zero Cap1 is taken as the amount. Otherwise Cap2 is multiplied by the
                    ' Alimentos parameter; for example, Cap2 = 10 with Alimentos 25 gives 250.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If

                Else
                    ' Uncaptured category C workers are charged the sum of concepts 40 and 41, so
                    ' both must already be computed in this collection. Other categories stay at
                    ' 0.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        '23 DE AGOSTO DE 2012,se quita min wagee n regres a costo comedor 
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    'Seguro Vida-Sindicato
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Resets 60A to zero, then uses Cap1 when the concept is captured. Otherwise only category
        ' S workers of company 005 branch 005 get the SeguroVidaSindicato parameter, and all three
        ' tests must hold.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" AndAlso .ClaveCompania.Trim = "005" _
                        And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("60A").Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The advance is Cap1 days of daily salary plus the fixed amount Cap2, and it
                    ' is computed whether or not the concept is captured. For example,
                    ' SueldoDiario 300, Cap1 2 and Cap2 100 give 700, and both captures at zero
                    ' give 0.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("61").Cap1) + mCONCEPTOS.Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This method and the plain deductions that follow act only when the concept is
                ' captured, and then Total becomes Cap1. An uncaptured concept keeps its existing
                ' Total, because nothing here clears it.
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
                ' Only Cap1 is read. A capture flagged with Cap1 at zero gives a Total of 0, even
                ' if Cap2 or Cap3 hold values.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 takes priority for 65A.
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Otherwise a fixed 5 is charged to category S workers of company 001
                        ' whose type is not exactly SMA. Unlike 58, types that merely start with
                        ' SM are still charged. Workers outside this rule keep their current
                        ' Total.
                        If .CategoriaFactor.Trim = "S" And
                            .ClaveCompania.Trim = "001" And
                            Not .TipoTrabajador.Trim = "SMA" Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only rule: an uncaptured 65B keeps its existing Total.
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

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mANUALES
                    With mCONCEPTOS
                        ' Concept 66 depends on concept 56 having been computed earlier. When the
                        ' Total of 56 is zero, 66 is 0 whatever was captured.
                        If .Item("56").Total <> 0 Then
                            ' A capture takes the first non-zero of Cap1, Cap2 and Cap3. If all
                            ' three are zero, the last branch assigns Cap1, which is then zero.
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
                                ' Without a capture the PolizaSeguroInfonavit premium is spread
                                ' over the bimester. Each period charges premium /
                                ' PeriodosBimestre, and the period that ends the bimester charges
                                ' the remainder. For example, a premium of 30 over 4 periods gives
                                ' 7.5 each, and after 22.5 has accumulated the last period charges
                                ' 7.5. Once the accumulated amount reaches the premium, 0 is
                                ' charged.
                                If mANUALES.Item("66").AcumuladoBimestral < LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        .Item("66").Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
                                        .Item("66").Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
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
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only the captured Cap1 is used, so a value entered for 67 has no effect unless
                ' the concept is flagged Capturado.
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
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 69 has no default amount; it is charged only through a capture.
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
                ' A capture overwrites any Total that 71D already held.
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

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' This is the last of the capture-only deductions. Here Cap2 and Cap3 are ignored,
                ' unlike in 56C and 66.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function


End Class
