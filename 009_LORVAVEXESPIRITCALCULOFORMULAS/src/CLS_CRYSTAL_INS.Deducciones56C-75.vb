' Computes payroll deduction amounts for concept codes 56C through 75 by writing the Total of each
' concept in the period's concept collection. Each function first checks the concept's captured
' values (the Capturado flag and Cap1, Cap2, Cap3). Several then branch on the worker's company,
' branch, category and worker type, on where the period falls in the month or bimester, and on
' accumulations in mANUALES, with amounts taken from gPARAMS02. Some read the totals of other
' concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must already be computed in the same
' collection. Each function catches its own exceptions and shows them in a message box, so its
' only effect is the Total it writes.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT 'Esto se revisara a futuro para reubicar estos objetos corporativos
Imports LORVAVEX.ESPIRIT.RULES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.PROCNASA_V52
Imports LORVAVEX.MINETRACORE_V52
Imports LORVAVEX.MINETRALOGIC_V52
Imports LORVAVEX.ESPIRIT.CALCULO.RULES

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets Total to the first nonzero of Cap1, Cap2 and Cap3, in that order, without checking
    ''' Capturado. For example, Cap1 = 0, Cap2 = 150 and Cap3 = 200 gives 150. If all three are
    ''' zero, Total keeps whatever value it already had.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        Catch EX As Exception
            ' An exception raised while reading or writing the items is shown here and swallowed.
            ' Any Total already written stays, and the caller goes on to the next deduction.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 always wins. Otherwise the union dues come from the worker's category,
    ''' company and branch. A worker that matches none of the branches below keeps the Total the
    ''' concept already had, because it is never reset to zero here.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim UMA As Double
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' AplicaUma = "SI" selects the daily UMA, and any other value selects
                        ' SalarioMinimoDf. Of all the branches below, only company 012 uses this
                        ' value.
                        UMA = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If mCONCEPTOS.Item("58").Capturado Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Else

                            ' And binds tighter than Or, so this reads as two groups joined by
                            ' Or. The first is category S with a nonzero CuotaSindicalMonto
                            ' and a company outside 001, 002, 003, 004, 005, 006 and 012. The
                            ' second is company 005 with a branch other than 005, and that
                            ' group gets the flat amount with no category or amount check.
                            If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                                (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And
                                mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And
                                 mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or
                                 (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then

                                ' Everything below runs only when the condition above failed. For
                                ' category S that means either CuotaSindicalMonto is zero, or the
                                ' company is one of 001, 002, 003, 004, 005 (branch 005 only), 006
                                ' or 012.
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                            ' These company checks are separate Ifs. Each tests a different
                            ' company except the two 004 cases, and those write the same flat
                            ' amount, so at most one distinct value results.
                            ElseIf .CategoriaFactor.Trim = "S" Then

                                ' Mid(...,1,2) takes the first two characters, so any worker type
                                ' starting with "SM" (for example "SMA") is excluded. Example:
                                ' SueldoDiario 400 and DNOM 7 give 400 × 0.03 × 7 = 84.
                                If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total
                                End If

                                ' Same rule as company 001 but at 2%. For example, 400 × 0.02 × 7
                                ' = 56.
                                If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total
                                End If

                                ' The day base adds vacation and DPEND days to DNOM. For example,
                                ' SueldoDiario 300 with 5 + 2 + 0 days gives 300 × 0.03 × 7 = 63.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                                End If
                                ' Company 004 is charged the flat amount in the period where the
                                ' month starts. Here the worker type is compared as a whole to
                                ' "SMA", not by prefix as for 001 and 002.
                                If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio() Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                                ' At month end, company 004 is charged only when mANUALES reports
                                ' a zero monthly accumulation for concept 58. This covers months
                                ' whose start period did not charge it.
                                If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin() Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                                ' Company 005 with branch 005 is charged the flat amount only at
                                ' month end. Company 005 in other branches was already handled by
                                ' the first condition.
                                If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin() Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If


                                If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total
                                End If

                                If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                    ' Half of the selected daily base. For example, a base of 100
                                    ' gives 50.
                                    mCONCEPTOS.Item("58").Total = UMA / 2
                                End If

                            End If

                        End If

                    End With
                End With
            End With

        Catch EX As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies 009 and 012 in category S; all other workers keep their existing
    ''' Total. A captured Cap1 wins. Otherwise each period charges 34.5, and the month-end period
    ''' instead charges whatever brings the monthly accumulation up to 69. For example, 34.5
    ''' accumulated at month end gives 69 − 34.5 = 34.5, while 20 accumulated gives 49.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR


                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then

                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    ' And does not short-circuit, so mANUALES.Item("58A") is read
                                    ' even when the period is not a month end.
                                    If mPERIODO.IsMesFin() And mANUALES.Item("58A").AcumuladoMensual < 69 Then

                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    Else
                                        mCONCEPTOS.Item("58A").Total = 34.5
                                    End If

                                End If

                            End If

                        End With
                    End With
                End With


            End With

        Catch EX As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as 58A for the same companies and category, but with a monthly target of 5 and a
    ''' per-period charge of 2.5. For example, 1 accumulated at month end gives 5 − 1 = 4.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR


                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then

                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    If mPERIODO.IsMesFin() And mANUALES.Item("58B").AcumuladoMensual < 5 Then

                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
                                    End If

                                End If

                            End If

                        End With
                    End With
                End With


            End With

        Catch EX As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to zero first, so a worker matching no rule ends with 0, not a leftover
    ''' value. Captured values decide the amount when present. Otherwise category C workers and
    ''' company 009 workers get the sum of concepts 40 and 41, which must be computed before this
    ''' runs.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim UMA As Double

            With mCONCEPTOS

                With mTRABAJADOR

                    UMA = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    mCONCEPTOS.Item("59").Total = 0


                    If mCONCEPTOS.Item("59").Capturado Then
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                            ' Cap2 is treated as a count multiplied by the Alimentos parameter.
                            ' For example, Cap2 = 3 and Alimentos = 25 give 75.
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If

                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            mCONCEPTOS.Item("59").Total = (mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total)
                        End If
                        ' Applies regardless of category and writes the same sum as the category C
                        ' rule, so a worker matching both gets one value.
                        If .ClaveCompania.Trim = "009" Then
                            mCONCEPTOS.Item("59").Total = (mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total)
                        End If


                    End If

                End With

            End With

        Catch EX As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total starts at zero, so only a captured Cap1 or one of the two category S branch rules can
    ''' produce a nonzero amount.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    ElseIf .CategoriaFactor.Trim = "S" Then

                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then

                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato

                        ElseIf (.ClaveCompania.Trim = "021" Or .ClaveCompania.Trim = "022") And (.ClaveSucursal.Trim = "021" Or .ClaveSucursal.Trim = "022") Then

                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato * mCONCEPTOS.Item("DNOM").Total

                        End If

                    End If

                End With

            End With

        Catch EX As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs whether or not the concept is captured. Cap1 acts as a number of days of salary and
    ''' Cap2 as a fixed amount. For example, SueldoDiario 400, Cap1 = 2 and Cap2 = 100 give 900, and
    ''' zero caps give 0.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured concept gets a value (Cap1). When it is not captured, Total is left
    ''' untouched rather than set to zero. Concepts 65, 65B, 65C, 65F, 67 to 75 and 71D follow this
    ''' same rule.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If

            End With
        Catch EX As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & EX.Message)
        End Try

    End Function

    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If

            End With
        Catch EX As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' When not captured, category S workers of company 001 whose worker type is not exactly "SMA"
    ''' are charged a fixed 5. Everyone else keeps the existing Total.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS

                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    ElseIf .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                        mCONCEPTOS.Item("65A").Total = 5
                    End If

                End With

            End With

        Catch EX As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & EX.Message)
        End Try

    End Function

    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & EX.Message)
        End Try

    End Function

    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & EX.Message)
        End Try

    End Function

    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Charged only when concept 56 already has a nonzero Total, so 56 must be computed first.
    ''' Otherwise Total is forced to zero. A captured value is the first nonzero of Cap1 to Cap3.
    ''' Without capture, the policy amount from gPARAMS02 is spread over the bimester's periods, and
    ''' the last period charges the remainder.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mPERIODO
                With mANUALES
                    With mCONCEPTOS

                        If .Item("56").Total <> 0 Then
                            If .Item("66").Capturado Then
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    ' Reached only when all three caps are zero, so Total becomes
                                    ' zero here.
                                    .Item("66").Total = .Item("66").Cap1
                                End If

                            Else

                                ' Once the bimester's accumulation reaches the policy amount,
                                ' nothing more is charged. For example, with a policy of 120 and 4
                                ' periods, each period charges 30. At bimester end, 90 accumulated
                                ' gives 30 and 100 accumulated gives 20.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
                                        ' This is an even share per period. The bimester-end
                                        ' branch absorbs any difference left by earlier periods.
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
            End With

        Catch EX As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & EX.Message)
        End Try

    End Function

    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_67_HABITACION_ : " & EX.Message)
        End Try

    End Function

    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & EX.Message)
        End Try

    End Function

    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & EX.Message)
        End Try

    End Function

    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & EX.Message)
        End Try

    End Function

    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & EX.Message)
        End Try

    End Function

    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & EX.Message)
        End Try

    End Function

    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & EX.Message)
        End Try

    End Function

    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & EX.Message)
        End Try

    End Function

    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Last of the captured-only deductions. As with the others, a failure is reported under this
    ''' function's name and leaves the Total as it was.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & EX.Message)
        End Try

    End Function


End Class
