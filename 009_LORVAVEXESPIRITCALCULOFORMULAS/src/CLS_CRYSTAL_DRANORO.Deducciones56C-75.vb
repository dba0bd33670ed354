' Deduction formulas for payroll concepts 56C through 75. Each one reads a single worker's
' captures and writes that concept's Total into the shared concepts collection. Every formula
' first checks whether the concept was captured (Capturado with Cap1, and in some cases Cap2 and
' Cap3). Some then fall back to rules keyed on company, branch, category and period, using the
' global gPARAMS02 parameters and the monthly or bimonthly accumulations in mANUALES. Several
' formulas read the totals of other concepts (DNOM, DVAC, DPEND, 40, 41 and 56), so those must be
' calculated earlier in the same run. Errors are shown in a message box and swallowed, so a
' failing formula leaves its Total as it stood when the exception was raised.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CATALOGOS
Imports LORVAVEX.ESPIRIT.CATALOGOS.CLS_PTU
Imports LORVAVEX.ESPIRIT.CATALOGOS.CLS_PARAMETROS02
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADOR
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_PERIODO
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_TOTALES
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_SALDO
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_NOMINA
Imports LORVAVEX.ESPIRIT.BD.ORACLE.CLS_ORACLE
Imports LORVAVEX.ESPIRIT.BD.SQLSERVER.CLS_DB
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_PARAMETROS_JUBILADOSc

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Every formula here is a Function without a return type or value, so it returns Nothing.
    ''' Callers rely only on the Total it writes into the concepts collection.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception in this block is reported through a message box and not rethrown, so the
        ' payroll run goes on with Total as it was at that point.
        Try
            With mCONCEPTOS
                ' The first nonzero capture of Cap1, Cap2 and Cap3 wins. If all three are
                ' zero, Total is left unchanged.
                If .ITEM("56C").Cap1 <> 0 Then
                    .ITEM("56C").Total = .ITEM("56C").Cap1
                ElseIf .ITEM("56C").Cap2 <> 0 Then
                    .ITEM("56C").Total = .ITEM("56C").Cap2
                ElseIf .ITEM("56C").Cap3 <> 0 Then
                    .ITEM("56C").Total = .ITEM("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58: a capture wins; otherwise either a flat parameter amount or one of the
    ''' per-company rules below sets Total. Only the two company 004 rules can both match in one
    ''' call, and both write the same flat amount.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            'UMA/SMG al dia
                            Dim SMDiario As Double = IIf(mCONCEPTOS.ITEM("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            ' The captured amount overrides every company rule below.
                            If mCONCEPTOS.ITEM("58").Capturado = True Then
                                ' Cap1 is copied even when it is zero, so a captured zero clears
                                ' the dues.
                                mCONCEPTOS.ITEM("58").Total = mCONCEPTOS.ITEM("58").Cap1

                            ElseIf ((mTRABAJADOR.CategoriaFactor.Trim = "S") And (gPARAMS02.CuotaSindicalMonto <> 0)) And ((mTRABAJADOR.ClaveCompania.Trim <> "001") And (mTRABAJADOR.ClaveCompania.Trim <> "002") And (mTRABAJADOR.ClaveCompania.Trim <> "003") And (mTRABAJADOR.ClaveCompania.Trim <> "004") And (mTRABAJADOR.ClaveCompania.Trim <> "006") And (mTRABAJADOR.ClaveCompania.Trim <> "012")) Or ((mTRABAJADOR.ClaveCompania.Trim = "005") And (mTRABAJADOR.ClaveSucursal.Trim <> "005")) _
                            Then
                                ' Because And binds tighter than Or, the condition reads as
                                ' (category S, nonzero amount, company outside 001, 002, 003, 004,
                                ' 006 and 012) or (company 005 with a branch other than 005), and
                                ' the second group needs neither the category nor the amount.
                                ' Example: company 007, category S, amount 50 gives Total 50 each
                                ' period.
                                mCONCEPTOS.ITEM("58").Total = gPARAMS02.CuotaSindicalMonto
                            Else
                                ' When no rule below matches, Total is not reset, so concept
                                ' 58 keeps whatever value it held before this call.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    ' Mid(..., 1, 2) yields the first two characters, or the whole
                                    ' trimmed type when it is shorter, so a one-letter type is
                                    ' never excluded.
                                    If ((mTRABAJADOR.ClaveCompania.Trim = "001") And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM")) Then
                                        ' Worker types starting with "SM" are excluded by
                                        ' prefix. Example: 300 daily × 0.03 × 7 days (DNOM) =
                                        ' 63.
                                        mCONCEPTOS.ITEM("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * mCONCEPTOS.ITEM("DNOM").Total
                                    End If

                                    ' Company 002 follows the 001 rule at 2%. Example: 300 daily ×
                                    ' 0.02 × 7 DNOM days = 42.
                                    If ((mTRABAJADOR.ClaveCompania.Trim = "002") And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM")) Then
                                        mCONCEPTOS.ITEM("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.ITEM("DNOM").Total
                                    End If

                                    ' Example: 300 daily × 0.03 × (5 DNOM + 2 DVAC + 0 DPEND) =
                                    ' 63.
                                    If (mTRABAJADOR.ClaveCompania.Trim = "003") Then
                                        ' Company 003 counts vacation (DVAC) and DPEND days as
                                        ' well as DNOM days, and has no worker-type filter.
                                        mCONCEPTOS.ITEM("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (mCONCEPTOS.ITEM("DNOM").Total + mCONCEPTOS.ITEM("DVAC").Total + mCONCEPTOS.ITEM("DPEND").Total)
                                    End If

                                    ' Company 004 pays the flat parameter amount, not a salary
                                    ' percentage, in a period flagged as the start of the month;
                                    ' only the exact type "SMA" is left out.
                                    If ((mTRABAJADOR.ClaveCompania.Trim = "004") And (mTRABAJADOR.TipoTrabajador.Trim <> "SMA") And (mPERIODO.IsMesInicio = True)) Then
                                        mCONCEPTOS.ITEM("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If

                                    'BITACORA 69
                                    If ((mTRABAJADOR.ClaveCompania.Trim = "004") And (mTRABAJADOR.TipoTrabajador.Trim <> "SMA") And (mANUALES.ITEM("58").AcumuladoMensual = 0) And (mPERIODO.IsMesFin = True)) Then
                                        ' At month end, company 004 is charged again only when
                                        ' mANUALES shows no monthly accumulation for 58, so a
                                        ' worker who had no month-start charge still pays once.
                                        mCONCEPTOS.ITEM("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If

                                    ' Company 005, branch 005, is charged the flat amount only in
                                    ' the period that closes the month; its other periods keep
                                    ' their previous Total.
                                    If ((mTRABAJADOR.ClaveCompania.Trim = "005") And (mTRABAJADOR.ClaveSucursal.Trim = "005")) Then
                                        If mPERIODO.IsMesFin = True Then
                                            mCONCEPTOS.ITEM("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                    End If

                                    ' Company 006 uses 2% of daily salary per DNOM day, with no
                                    ' worker-type filter. Example: 250 × 0.02 × 6 = 30.
                                    If ((mTRABAJADOR.ClaveCompania.Trim = "006")) Then
                                        mCONCEPTOS.ITEM("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.ITEM("DNOM").Total
                                    End If

                                    ' Example: a daily value of 110 gives 55.
                                    If ((mTRABAJADOR.ClaveCompania.Trim = "012")) Then
                                        ' Half of the daily UMA or minimum wage, chosen by the
                                        ' concept's AplicaUma flag, charged on every call
                                        ' regardless of days worked.
                                        mCONCEPTOS.ITEM("58").Total = (SMDiario) / 2
                                    End If

                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' Total keeps whatever was set before the exception.
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A applies to companies 009 and 012, category S only; other workers keep their
    ''' previous Total because nothing is reset. The monthly target of 69 is charged as 34.5 per
    ''' period, and a month-end period below the target charges the remainder instead.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If ((.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012")) Then
                                If .CategoriaFactor.Trim = "S" Then
                                    ' The captured amount overrides the monthly scheme.
                                    If mCONCEPTOS.ITEM("58A").Capturado = True Then
                                        mCONCEPTOS.ITEM("58A").Total = mCONCEPTOS.ITEM("58A").Cap1
                                    ElseIf mPERIODO.IsMesFin = True And mANUALES.ITEM("58A").AcumuladoMensual < 69 Then
                                        ' Example: with 34.5 already accumulated this month, the
                                        ' month-end charge is 69 - 34.5 = 34.5; with nothing
                                        ' accumulated, it is 69.
                                        mCONCEPTOS.ITEM("58A").Total = 69 - mANUALES.ITEM("58A").AcumuladoMensual
                                    Else
                                        ' Periods that reach this branch pay the fixed half of 69.
                                        mCONCEPTOS.ITEM("58A").Total = (34.5)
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
    ''' Same monthly scheme as 58A with a target of 5: 2.5 per period and the remainder at month
    ''' end. Example: 2.5 accumulated gives 5 - 2.5 = 2.5 at month end; 0 accumulated gives 5.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Companies other than 009 and 012, or a category other than S, leave
                            ' Total untouched.
                            If ((.ClaveCompania.Trim = "009") Or (.ClaveCompania.Trim = "012")) Then
                                If .CategoriaFactor.Trim = "S" Then
                                    ' A captured Cap1 overrides the monthly scheme, a zero
                                    ' included.
                                    If mCONCEPTOS.ITEM("58B").Capturado = True Then
                                        mCONCEPTOS.ITEM("58B").Total = mCONCEPTOS.ITEM("58B").Cap1
                                    ElseIf mPERIODO.IsMesFin = True And mANUALES.ITEM("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.ITEM("58B").Total = 5 - mANUALES.ITEM("58B").AcumuladoMensual
                                    Else
                                        mCONCEPTOS.ITEM("58B").Total = (2.5)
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
    ''' Concept 59: a capture takes either a direct amount or a priced quantity; without a capture,
    ''' only category C is charged, from the totals of concepts 40 and 41.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SMDiario As Double = IIf(.ITEM("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Reset first so a worker with no capture and a category other than "C" ends
                ' at 0, not at a previous value.
                .ITEM("59").Total = 0
                If .ITEM("59").Capturado = True Then
                    If .ITEM("59").Cap1 <> 0 Then
                        .ITEM("59").Total = .ITEM("59").Cap1
                    ' Cap1, a direct amount, takes precedence over the Cap2 quantity.
                    ElseIf .ITEM("59").Cap2 <> 0 Then
                        ' Cap2 is a quantity priced at the Alimentos parameter. Example: 10 ×
                        ' 25 = 250.
                        .ITEM("59").Total = .ITEM("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        ' Captured with both Cap1 and Cap2 zero, the deduction is zero.
                        .ITEM("59").Total = 0
                    End If
                Else
                    ' Example: concepts 40 and 41 totalling 120 and 30 give 150.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Category "C" is charged the sum of concepts 40 and 41, so those must
                        ' be calculated before this.
                        .ITEM("59").Total = (.ITEM("40").Total + .ITEM("41").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            ' Because of the reset above, a failure after it leaves 59 at 0 rather than at its
            ' earlier value.
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 60A: a capture takes Cap1; otherwise only category S workers of company 005, branch
    ''' 005, pay the SeguroVidaSindicato parameter.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset first so that only a capture or company 005, branch 005 leaves a
                    ' nonzero total.
                    mCONCEPTOS.ITEM("60A").Total = 0
                    If mCONCEPTOS.ITEM("60A").Capturado = True Then
                        mCONCEPTOS.ITEM("60A").Total = mCONCEPTOS.ITEM("60A").Cap1
                    Else
                        ' AndAlso skips the company and branch checks when the category is not
                        ' "S".
                        If (.CategoriaFactor.Trim = "S") AndAlso
                            ((.ClaveCompania.Trim = "005") And
                            (.ClaveSucursal.Trim = "005")) Then
                            ' The same flat parameter is charged in each matching period, with no
                            ' accumulation check.
                            mCONCEPTOS.ITEM("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' Because of the reset above, a failure after it leaves 60A at 0.
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not checked here: Cap1 and Cap2 are read whether or not the concept was
    ''' captured, and a rerun recomputes the same value.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Always overwrites Total: Cap1 days of daily salary plus the fixed amount
                    ' in Cap2. Example: 300 × 2 + 100 = 700; with both captures zero it gives
                    ' 0.
                    .ITEM("61").Total = (mTRABAJADOR.SueldoDiario * .ITEM("61").Cap1) + .ITEM("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 63 takes its value from a capture only.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Manually captured deductions only: without a capture Total is left as it
                ' came in. The same holds for every capture-only concept below.
                If .ITEM("63").Capturado = True Then
                    ' Cap1 is copied even when it is zero, so a captured zero clears the
                    ' deduction.
                    .ITEM("63").Total = .ITEM("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 65 has no rule of its own; a capture copies Cap1 into Total.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("65").Capturado = True Then
                    .ITEM("65").Total = .ITEM("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 65A: a capture takes Cap1; otherwise category S workers of company 001 pay 5, and
    ''' everyone else keeps the previous Total since nothing is reset.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.ITEM("65A").Capturado = True Then
                        mCONCEPTOS.ITEM("65A").Total = mCONCEPTOS.ITEM("65A").Cap1
                    Else
                        ' Only the exact type "SMA" is excluded, unlike the "SM" prefix test
                        ' in concept 58. The fixed charge is 5 per period.
                        If (.CategoriaFactor.Trim = "S") And (.ClaveCompania.Trim = "001") And (.TipoTrabajador.Trim <> "SMA") Then
                            ' There is no accumulation check: 5 is charged in each period that
                            ' reaches this line.
                            mCONCEPTOS.ITEM("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65B follows the capture-only pattern of 63.
    ''' </summary>
    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("65B").Capturado = True Then
                    .ITEM("65B").Total = .ITEM("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65C: a capture copies Cap1; otherwise Total is untouched.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("65C").Capturado = True Then
                    .ITEM("65C").Total = .ITEM("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65F uses the same capture-only rule.
    ''' </summary>
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("65F").Capturado = True Then
                    .ITEM("65F").Total = .ITEM("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 depends on concept 56: when 56 is zero, Total is forced to 0 and even a capture
    ''' is ignored.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' The housing insurance is charged only when concept 56 has a nonzero
                        ' total this period, so 56 must be calculated before this.
                        If (mCONCEPTOS.ITEM("56").Total <> 0) Then
                            If mCONCEPTOS.ITEM("66").Capturado = True Then
                                ' A capture takes the first nonzero of Cap1, Cap2 and Cap3, in
                                ' that order, as in 56C.
                                If (mCONCEPTOS.ITEM("66").Cap1 <> 0) Then
                                    mCONCEPTOS.ITEM("66").Total = mCONCEPTOS.ITEM("66").Cap1
                                ElseIf (mCONCEPTOS.ITEM("66").Cap2 <> 0) Then
                                    mCONCEPTOS.ITEM("66").Total = mCONCEPTOS.ITEM("66").Cap2
                                ElseIf (mCONCEPTOS.ITEM("66").Cap3 <> 0) Then
                                    mCONCEPTOS.ITEM("66").Total = mCONCEPTOS.ITEM("66").Cap3
                                Else
                                    ' All three captures are zero here, so Total ends as that
                                    ' zero Cap1.
                                    mCONCEPTOS.ITEM("66").Total = mCONCEPTOS.ITEM("66").Cap1
                                End If
                            Else
                                ' The bimonthly policy is spread over the periods of the
                                ' bimester, and the last period tops up the shortfall.
                                ' Example: policy 30 over 4 periods is 7.5 each; with 15
                                ' accumulated at bimester end, 15 is charged.
                                If .ITEM("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' The period closing the bimester charges only what is missing
                                    ' to reach the policy, which absorbs rounding and any earlier
                                    ' period that charged less.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.ITEM("66").Total = gPARAMS02.PolizaSeguroInfonavit - .ITEM("66").AcumuladoBimestral
                                    Else
                                        ' Other periods charge an even share of the policy over
                                        ' the bimester's periods.
                                        mCONCEPTOS.ITEM("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    ' Once the policy amount is reached, nothing more is
                                    ' charged this bimester.
                                    mCONCEPTOS.ITEM("66").Total = 0
                                End If
                            End If
                        Else
                            ' Without concept 56 this period, nothing is charged for 66.
                            mCONCEPTOS.ITEM("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 67: captured Cap1 only.
    ''' </summary>
    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("67").Capturado = True Then
                    .ITEM("67").Total = .ITEM("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 68: captured Cap1 only; a captured zero sets Total to zero.
    ''' </summary>
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("68").Capturado = True Then
                    .ITEM("68").Total = .ITEM("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 68A: captured Cap1 only.
    ''' </summary>
    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'ACREEDORES / 68A
            With mCONCEPTOS
                If .ITEM("68A").Capturado = True Then
                    .ITEM("68A").Total = .ITEM("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 69 follows the same capture-only rule.
    ''' </summary>
    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("69").Capturado = True Then
                    .ITEM("69").Total = .ITEM("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 70: Total changes only when the concept was captured.
    ''' </summary>
    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("70").Capturado = True Then
                    .ITEM("70").Total = .ITEM("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 71D: a captured Cap1 is copied into Total.
    ''' </summary>
    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("71D").Capturado = True Then
                    .ITEM("71D").Total = .ITEM("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 72: captured Cap1 only.
    ''' </summary>
    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("72").Capturado = True Then
                    .ITEM("72").Total = .ITEM("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 73: captured Cap1 only.
    ''' </summary>
    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("73").Capturado = True Then
                    .ITEM("73").Total = .ITEM("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 74 comes from a capture only; otherwise its Total keeps the value it came in with.
    ''' </summary>
    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'EQUIPO DE SEGURIDAD / 74
            With mCONCEPTOS
                If .ITEM("74").Capturado = True Then
                    .ITEM("74").Total = .ITEM("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 75 comes from a capture only, like the other concepts from 63 onward except 65A and
    ''' 66.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'C L A V E 	 C O N C E P T O  DESCUENTOS COMEDOR 75
            With mCONCEPTOS
                If .ITEM("75").Capturado = True Then
                    .ITEM("75").Total = .ITEM("75").Cap1
                End If
            End With
        Catch ex As Exception
            ' As in each formula here, the error is shown and the Total is left as it was.
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
End Class
