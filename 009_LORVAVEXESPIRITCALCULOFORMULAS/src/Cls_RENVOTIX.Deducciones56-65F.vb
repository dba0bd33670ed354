' Works out payroll deductions for one worker and one period. Each function writes the result into
' the Total of its own concept in mCONCEPTOS and sets no return value. When a concept is flagged
' Capturado, the captured values Cap1–Cap3 usually replace the rule-based amount. Otherwise the
' amount comes from worker fields, the shared gPARAMS02 settings, the global tables gdtFALTAS,
' gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT, and the Totals of other concepts (DNOM, DVAC,
' DIASC, DPEND, SEPD, 40, 41), which must be computed before these functions run. Each function
' catches its own exceptions and shows them in a message box, so a failure leaves that Total at
' whatever it held, and the run goes on.
Imports LORVAVEX.ESPIRIT.Procesos
Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO




    'Proyectadas
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Starts at 0, so if no row in the discount table matches the salary on the pre-1998 path,
        ' the type 1/4 deduction comes out as 0.
        Dim porcCredito As Double = 0
        Dim diasBimestre As Double
        Dim diasCobroInfonavit As Double
        Dim infonavitConcepto As CLS_CONCEPTO
        Dim infonavitPeriodo As CLS_PERIODO
        Dim infonavitTrabajador As CLS_TRABAJADORc
        Dim UMA As Double
        Dim UMAbimestre As Double
        Dim SueldoIntBim As Double
        Dim SI85 As Double
        Dim bonif As Double
        Dim Tasa As Double
        Dim rows() As DataRow
        ' Holds 0 or 1, an extra day added to the days charged in the non-proportional case.
        Dim PagoConfianza As Integer

        Try
            infonavitPeriodo = mPERIODO
            infonavitTrabajador = mTRABAJADOR

            ' Divisor used only by credit type 2: 30 for category C, otherwise the real length of
            ' the month the period starts in, e.g. 29 for a period starting in February 2024.
            diasBimestre = CDbl(IIf(infonavitTrabajador.CategoriaFactor.Trim() = "C", 30, DateTime.DaysInMonth(infonavitPeriodo.FechaInicial.Year, infonavitPeriodo.FechaInicial.Month)))
            PagoConfianza = 0
            ' Adds one day only when all hold: the start month has 31 days, the period category
            ' starts with Q or M, the period closes the month, the worker is category C and the
            ' parameter is on. For example, a Q period ending on 31 January for a C worker is
            ' charged one more day. VB And evaluates every operand.
            If DateTime.DaysInMonth(infonavitPeriodo.FechaInicial.Year, infonavitPeriodo.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin _
            And infonavitTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                PagoConfianza = 1
            End If

            ' The concept object is taken once and its Total is written directly, so every branch
            ' below changes mCONCEPTOS itself.
            infonavitConcepto = mCONCEPTOS("56")

            ' A captured value overrides the formula: the first nonzero of Cap1, Cap2 and Cap3
            ' wins, and all zero gives a Total of 0.
            If infonavitConcepto.Capturado Then

                If infonavitConcepto.Cap1 <> 0 Then
                    infonavitConcepto.Total = infonavitConcepto.Cap1
                ElseIf infonavitConcepto.Cap2 <> 0 Then
                    infonavitConcepto.Total = infonavitConcepto.Cap2
                ElseIf infonavitConcepto.Cap3 <> 0 Then
                    infonavitConcepto.Total = infonavitConcepto.Cap3

                Else
                    infonavitConcepto.Total = 0
                End If


            Else
                ' Movement type 1 forces a Total of 0. Credit types other than 1–4 leave Total
                ' untouched.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' per absence row (types F, O, P, R, S) and per incapacity row (types I,
                        ' M, T) from the credit start date through the period end. For example, 15
                        ' days, 2 absences and 1 incapacity give 12 days. A result of 0 or less is
                        ' clamped to 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            diasCobroInfonavit = mTRABAJADOR.DiasCalculoInfonavit
                            ' Single quotes in the worker key are doubled so the DataTable.Select
                            ' filter stays a valid string literal.
                            Dim Condicion As String = "(cve146='" & infonavitTrabajador.Clave.Trim.Replace("'", "''") & "') " _
                                                   & "and (fha194>='" & Format(infonavitTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(infonavitPeriodo.FechaFinal, "dd/MM/yyyy") & "') " _
                                                   & "and (tipo IN ('F','O','P','R','S'))"
                            Dim rows2() As DataRow = gdtFALTAS.Select(Condicion)
                            Dim ROWSS As Integer
                            ROWSS = rows2.Length

                            Condicion = "(CLAVE_TRABAJADOR='" & infonavitTrabajador.Clave.Trim.Replace("'", "''") & "') " _
                                                   & "and (FECHA>='" & Format(infonavitTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(infonavitPeriodo.FechaFinal, "dd/MM/yyyy") & "') " _
                                                   & "and (tipo in ('I','M','T'))"
                            rows2 = gdtINCAPACIDADES.Select(Condicion)
                            ROWSS = ROWSS + rows2.Length
                            diasCobroInfonavit = diasCobroInfonavit - ROWSS

                            If diasCobroInfonavit <= 0 Then
                                diasCobroInfonavit = 0
                            End If
                        Else
                            ' Otherwise the days come from the Totals of five day concepts, which
                            ' must already be computed for this worker and period.
                            diasCobroInfonavit = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total

                            diasCobroInfonavit = diasCobroInfonavit + PagoConfianza
                        End If

                        ' Types 1 and 4 charge a percentage of the integrated daily salary times
                        ' the days charged. Credits granted on or before the cutoff date take that
                        ' percentage from the discount table when ValorCredito is 20, 25 or 30.
                        ' Other values, and credits granted later, use ValorCredito itself as the
                        ' percentage.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If (infonavitTrabajador.FechaOtorgamiento <= CDate("30/1/1998")) Then
                                ' The divisor is the daily UMA or the minimum wage, chosen by the
                                ' concept's AplicaUma flag. It turns the salary into multiples
                                ' that are matched against the table's ranges.
                                UMA = CDbl(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                SueldoIntBim = infonavitTrabajador.SueldoIntegrado / UMA
                                ' The lower bound is exclusive and the upper inclusive, and only
                                ' the first matching row is read.
                                rows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SueldoIntBim & " AND Rango_superior >= " & SueldoIntBim)
                                If rows.Length > 0 Then
                                    If infonavitTrabajador.ValorCredito = 20 Then
                                        porcCredito = rows(0).Item("20%")
                                    ElseIf infonavitTrabajador.ValorCredito = 25 Then
                                        porcCredito = rows(0).Item("25%")
                                    ElseIf infonavitTrabajador.ValorCredito = 30 Then
                                        porcCredito = rows(0).Item("30%")
                                    Else
                                        porcCredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcCredito = mTRABAJADOR.ValorCredito
                            End If
                            ' For example, a 20 percentage, a 500 integrated salary and 15 days
                            ' give 20 × (500 × 15) / 100 = 1500.
                            infonavitConcepto.Total = (porcCredito * (mTRABAJADOR.SueldoIntegrado * diasCobroInfonavit)) / 100
                            SI85 = mTRABAJADOR.SueldoIntegrado
                            bonif = porcCredito / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 treats ValorCredito as an amount spread over diasBimestre
                            ' days. For example, 3000 / 30 × 15 days = 1500.
                            infonavitConcepto.Total = (mTRABAJADOR.ValorCredito / diasBimestre) * diasCobroInfonavit
                            Tasa = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' Type 3 multiplies ValorCredito by a factor: FactorSubcidio when it
                            ' is positive, otherwise the daily UMA or the minimum wage. It then
                            ' doubles the result, divides by the period's Dias_Bim and multiplies
                            ' by the days charged. For example, 100 × 10 × 2 / 61 × 15 ≈ 491.80.
                            ' Dias_Bim must be nonzero.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim factorSubsidio = gPARAMS02.FactorSubcidio
                                infonavitConcepto.Total = factorSubsidio * mTRABAJADOR.ValorCredito * 2 / infonavitPeriodo.Dias_Bim * diasCobroInfonavit
                                Tasa = CDbl(factorSubsidio * mTRABAJADOR.ValorCredito) / 30
                            Else

                                UMAbimestre = CDbl(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                infonavitConcepto.Total = UMAbimestre * mTRABAJADOR.ValorCredito * 2 / infonavitPeriodo.Dias_Bim * diasCobroInfonavit
                                Tasa = UMAbimestre * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If

                    End If
                Else
                    infonavitConcepto.Total = 0
                End If
            End If

        Catch ex As Exception
            ' Any exception, including one from a concept key lookup, is shown and swallowed, so
            ' Total keeps whatever value was assigned before the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    'Proyectadas
    Public Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured value is applied (Cap1). When the concept is not captured, Total is left
        ' as it was.
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    'Proyectadas
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' There is no Capturado check: the first nonzero of Cap1–Cap3 is used. If all three are
        ' zero, Total is left unchanged rather than set to 0.
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same rule as 56A: the first nonzero captured value is used, and all zero leaves Total
        ' unchanged.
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
    'REAL

    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Salario_minimo As Double
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            Salario_minimo = CDbl(IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' A captured union fee replaces every company rule with Cap1.
                            If mCONCEPTOS.Item("58").Capturado Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1

                            Else
                                ' VB And binds tighter than Or, so this reads as (category S,
                                ' nonzero amount and a company outside 001, 002, 003, 004, 006 and
                                ' 012) Or (company 005 with a branch other than 005). The second
                                ' part grants the flat amount whatever the category or amount.
                                ' Company 005 with category S and a nonzero amount also takes this
                                ' branch.
                                If (mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005")) Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                Else

                                    ' Only category S workers reach the company rules below. The
                                    ' Ifs are independent, so a later match would overwrite an
                                    ' earlier one. Companies and categories matching none of them
                                    ' keep their previous Total.
                                    If (mTRABAJADOR.CategoriaFactor.Trim = "S") Then

                                        If (mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM") Then
                                            ' For example, a daily salary of 400 and 15 DNOM days
                                            ' give 400 × 0.03 × 15 = 180. Worker types beginning
                                            ' with SM are excluded.
                                            mCONCEPTOS.Item("58").Total = ((mTRABAJADOR.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total)
                                        End If
                                        If (mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM") Then
                                            mCONCEPTOS.Item("58").Total = ((mTRABAJADOR.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total)
                                        End If
                                        If (mTRABAJADOR.ClaveCompania.Trim = "003") Then
                                            ' Company 003 applies 3% to paid, vacation and pending
                                            ' days together, so DVAC and DPEND must already be
                                            ' computed.
                                            mCONCEPTOS.Item("58").Total = ((mTRABAJADOR.SueldoDiario * 0.03) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total))
                                        End If
                                        ' Company 004 charges the flat amount at month start. At
                                        ' month end it charges again only if nothing has
                                        ' accumulated for the month yet, so a month with no
                                        ' start-of-month charge still gets one fee.
                                        If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio) Then
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                        If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin) Then
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                        If (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin) Then
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If

                                        If (mTRABAJADOR.ClaveCompania.Trim = "006") Then
                                            mCONCEPTOS.Item("58").Total = ((mTRABAJADOR.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total)
                                        End If
                                        If (mTRABAJADOR.ClaveCompania.Trim = "012") Then
                                            ' Company 012 pays half the flat amount each period,
                                            ' so two periods in a month add up to the full amount.
                                            mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto / 2)
                                        End If
                                    End If
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Only companies 009 and 012 with category S get this concept. AndAlso
                            ' skips the category test for other companies. Workers outside this
                            ' rule keep their previous Total.
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else

                                    ' The monthly target is 69. Ordinary periods charge 34.5, and
                                    ' month end charges only what is missing. For example, with
                                    ' 34.5 already accumulated the month-end charge is 34.5. With
                                    ' 69 or more accumulated it is 0.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    ElseIf mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58A").Total = 0
                                    Else
                                        mCONCEPTOS.Item("58A").Total = 69 / 2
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

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    ' Same pattern with a monthly target of 5. There is no zero
                                    ' branch here: at month end with 5 or more accumulated, 2.5 is
                                    ' charged. For example, with 2.5 accumulated, month end
                                    ' charges 5 − 2.5 = 2.5.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 5 / 2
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
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Salario_minimo As Double
        Try
            With mCONCEPTOS

                Salario_minimo = CDbl(IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Reset first, so a worker who is neither captured nor category C ends with 0
                ' rather than a stale value.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a quantity priced at the Alimentos parameter. Cap3 is not read.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Category C workers are charged the sum of concepts 40 and 41, which must
                        ' be computed before this one.
                        .Item("59").Total = (.Item("40").Total + .Item("41").Total)
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset first, so only a captured value or the union rule below leaves a
                    ' nonzero amount.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' Only category S workers at company 005, branch 005, are charged the
                        ' union life insurance parameter.
                        If (.CategoriaFactor.Trim = "S" AndAlso (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005")) Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Always computed, without a Capturado check: Cap1 is a number of days at the
                    ' daily salary and Cap2 a fixed amount. For example, 400 × 2 + 100 = 900.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 is applied. An uncaptured concept keeps its previous Total.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only as well: uncaptured, Total is not touched.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Uncaptured category S workers at company 001 whose type is not SMA are
                        ' charged a fixed 5. Everyone else keeps the previous Total.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only: Cap1 when captured, otherwise Total stays as it was.
                If .Item("65B").Capturado Then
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
                ' Capture-only: Cap1 when captured, otherwise Total stays as it was.
                If .Item("65C").Capturado Then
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
                ' Capture-only: Cap1 when captured, otherwise Total stays as it was.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

End Class
