' Computes payroll deduction concepts 58 through 78 for one worker in one period. Each function
' reads the worker, the period flags and the period's concept collection, and writes its result
' into the Total of its own concept item instead of returning it. Most functions apply one rule: a
' captured entry (Capturado) makes Cap1 the amount. A few derive an amount when nothing was
' captured, from the daily salary, company and branch keys, worker category and type, month or
' bimester boundaries, accumulations in the annual collection, and gPARAMS02 parameters. Some read
' Totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must already be computed.
' Every function catches its own exceptions and shows them in a message box, so a failure leaves
' that concept with whatever Total it had reached and the run continues.
Imports LORVAVEX.ESPIRIT.CONSTANTE
Imports LORVAVEX.ESPIRIT.PUBLICACION
Imports CRYSTAL_VB.PRN_CUNVER_MOD
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Union dues, concept 58. A captured amount wins. Otherwise the company key picks either a
    ''' fixed parameter amount or a percentage of the daily salary times paid days. Total is not
    ''' reset on entry, so when no branch below matches it keeps the value it had when the function
    ''' was called.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Picks the daily reference value: UMA_Diario when the concept is marked AplicaUma
                ' = "SI", otherwise SalarioMinimoDf. IIf evaluates both arguments before choosing.
                ' Only the company "012" branch uses it.
                Dim gPARAMS02_UMA = CDbl(IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    With mTRABAJADOR


                        ' And binds tighter than Or, so this reads as (category "S", a nonzero
                        ' CuotaSindicalMonto and a company outside the listed keys) or (company
                        ' "005" with any branch other than "005"). The second half applies
                        ' whatever the category is. Company "005" fails the first half because it
                        ' is in the excluded list.
                        If (.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "005" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012")) Or
                        (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then

                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        ' Reached only for category "S" workers who did not get the flat amount
                        ' above. Each company key below is tested on its own, and keys with no
                        ' matching If leave Total unchanged.
                        ElseIf .CategoriaFactor.Trim = "S" Then

                            ' Types beginning with "SM" are excluded here. For companies "001" and
                            ' "002" those workers are charged in d_77 instead. Example:
                            ' SueldoDiario 300 and DNOM 15 give 300 × 0.03 × 15 = 135.
                            If .ClaveCompania.Trim = "001" And (Mid(.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total ' 1.5% del 2% = 3%
                            End If

                            If .ClaveCompania.Trim = "002" And (Mid(.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total ' 1% del 2% = 2%
                            End If

                            ' Company "003" counts vacation and DPEND days on top of the paid
                            ' days. Example: 300 × 0.03 × (10 + 3 + 2) = 135.
                            If .ClaveCompania.Trim = "003" Then
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total) ' 1.5% del 2% = 3%
                            End If

                            ' Company "004" charges the flat amount at the start of the month,
                            ' with no check on what has already accumulated.
                            If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' At month end the flat amount is charged again only if nothing was
                            ' accumulated for concept 58 this month, so a month is not charged
                            ' twice. In a period that is both month start and month end, both Ifs
                            ' assign the same value.
                            If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' Company "005" branch "005" is charged only at month end. In any
                            ' other period nothing here sets Total.
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If .ClaveCompania.Trim = "006" Then
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            ' Company "012" pays half the reference value chosen above. For
                            ' example, a reference value of 100 gives 50.
                            If .ClaveCompania.Trim = "012" Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02_UMA / 2
                            End If
                        End If
                    End With
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Life insurance for concept 58A. It applies a monthly cap of 69, split into halves of 34.5
    ''' per period, and tops up the remainder at month end.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' AndAlso binds tighter than Or, so company "009" qualifies with any
                            ' category, while "012" also needs category "S". Workers who fail this
                            ' test get no assignment at all.
                            If (.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S") Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    ' At month end the charge is whatever is still missing to
                                    ' reach 69. With 34.5 already accumulated, it charges 34.5.
                                    ' With 0 accumulated, it charges 69. If 69 or more has
                                    ' accumulated, the condition fails and the Else still charges
                                    ' 34.5.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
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
        Catch err As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Other union deductions for concept 58B. The structure is the same as d_58A, with a monthly
    ''' target of 5 split as 2.5 per period.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' The same precedence applies here: "009" qualifies with any category,
                            ' and "012" only with category "S".
                            If (.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012") AndAlso (.CategoriaFactor.Trim = "S") Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    ' Month-end top-up. If 2.5 has accumulated, it charges 5 − 2.5
                                    ' = 2.5. If 5 or more has accumulated, the Else still charges
                                    ' 2.5.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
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
        Catch err As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Employee canteen, concept 59. Unlike d_58, Total is zeroed first, so a worker matching no
    ''' rule ends with 0 instead of a stale amount.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim gPARAMS02_UMA = CDbl(IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' Cap1 is taken as a direct amount. Failing that, Cap2 is a quantity priced
                    ' with gPARAMS02.Alimentos. For example, Cap2 = 3 with Alimentos 50 gives 150.
                    If .Item("59").Cap1 <> 0 Then : .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then : .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else : .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' For category "C" workers, the deduction mirrors the sum of concepts 40 and
                    ' 41. Both must already hold their Totals for this period.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Life insurance, concept 60A. Total is zeroed first, so only a capture or the branch rule
    ''' below leaves a nonzero amount.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    With mTRABAJADOR
                        ' And and AndAlso share precedence and group left to right, so all three
                        ' conditions must hold: category "S", company "005" and branch "005".
                        If .CategoriaFactor.Trim = "S" AndAlso .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End With
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Salary advance, concept 61. It is computed whether or not the concept is marked as captured:
    ''' Cap1 is a number of days at the daily salary and Cap2 is an extra fixed amount. Example:
    ''' SueldoDiario 300, Cap1 2 and Cap2 100 give 700.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    mCONCEPTOS.Item("61").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("61").Cap1) + mCONCEPTOS.Item("61").Cap2
                End With
            End With
        Catch err As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings fund loan, concept 63. The amount comes only from capture. When the concept is not
    ''' captured, Total is left exactly as it was on entry.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule like d_63, for concept 65.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Funeral expenses, concept 65A. A captured Cap1 wins. Otherwise a fixed 5 is charged only to
    ''' category "S" workers of company "001" whose type is not "SMA". The mSALDOS argument is not
    ''' read here.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else

                        If .CategoriaFactor.Trim = "S" And (.ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA") Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If

                    End If
                End With
            End With
        Catch err As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 65B. A non-captured concept keeps its prior Total.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 65C.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 65F.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Housing insurance, concept 66. It applies only while concept 56 has a nonzero Total for this
    ''' period, so concept 56 must be computed first. Otherwise 66 is forced to 0, even when
    ''' captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            ' Captured values are tried in the order Cap1, Cap2, Cap3, and the
                            ' first nonzero one is used. If all three are zero, the final branch
                            ' assigns Cap1, which gives 0.
                            If mCONCEPTOS.Item("66").Capturado Then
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

                                ' Without capture, the PolizaSeguroInfonavit premium is spread
                                ' across the bimester. Once the bimonthly accumulation reaches the
                                ' premium, nothing more is charged.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        ' At bimester end, the charge is whatever remains of the
                                        ' premium. For example, a premium of 30 with 22.5
                                        ' accumulated gives 7.5.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    Else
                                        ' Before the last period of the bimester, the premium is
                                        ' divided evenly. For example, 30 over 4 periods gives 7.5
                                        ' each.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If

                                Else
                                    mCONCEPTOS.Item("66").Total = 0
                                End If

                            End If
                        Else
                            mCONCEPTOS.Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch err As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 67.
    ''' </summary>
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_67_HABITACION_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 68.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 68A.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 69.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 70.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 71D.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 72.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 73.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 74.
    ''' </summary>
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 75.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Musicians' union dues, concept 77. It covers the worker types beginning with "SM" that d_58
    ''' skips for companies "001" and "002". Workers of other types or companies keep their prior
    ''' Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' For companies "001" and "002", the charge is 5% of daily salary
                                ' per paid day. Example: 300 × 0.05 × 15 = 225.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            ' Company "004" charges a fixed 284 per period to these worker types,
                            ' with no period or accumulation check.
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch err As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Capture-only rule, for concept 78. Without capture, Total keeps the value it had on entry.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & err.Message)
        End Try

    End Function


End Class
