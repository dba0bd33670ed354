' Computes payroll deduction amounts for concepts 56 through 65F by writing each concept's Total
' in the passed concept collection; the functions return no value. A manual capture (Capturado
' with Cap1 to Cap3) usually takes precedence, and otherwise the amount comes from the worker's
' category, company and branch keys, the period's month-start or month-end flags, the shared
' parameters in gPARAMS02, and the shared tables gdtFALTAS, gdtINCAPACIDADES and
' gdtDESCUENTOsINFONAVIT. Some formulas read the Totals of day concepts (DNOM, DVAC, DIASC, DPEND,
' SEPD) or of concepts 40 and 41, so those must be computed for the same period first. Every
' formula shows its errors in a message box, and only the concept 56 formula also rethrows.
Imports LORVAVEX.Formulas
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO


Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills concept 56 with a manual capture, or derives it from the credit type (1 to 4), a day
    ''' count and the worker's integrated salary. Worker types other than 1 to 4, and a
    ''' Tipo_mov_infonavit of 1, yield 0 or leave Total unchanged as the branches below show.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim con As CLS_CONCEPTO
        Dim Periodo As CLS_PERIODO
        Dim Trabajador As CLS_TRABAJADORc
        Dim x_salario_m As Double
        Dim x_dias_credito As Double
        Dim x_dias_dia As Double
        Dim IW As Integer
        Dim SALARIO As Double
        Dim p As Double = 0.0

        Try

            Periodo = mPERIODO
            Trabajador = mTRABAJADOR

            ' Gives the day base used by credit type 2. Category "C" always gives 30; any other
            ' category gives the length of the month that holds the period's start date, so a
            ' February start in a non-leap year gives 28. IIf evaluates both arguments before
            ' choosing.
            x_dias_credito = IIf(Trabajador.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month))
            Dim x As Integer, s As String, rs() As DataRow

            ' IW is an extra day that is added only to the concept-based day count in the
            ' non-proportional branch. VB's And does not short-circuit, so every operand of the
            ' condition below is evaluated.
            IW = 0
            If x_dias_credito = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                        And mPERIODO.IsMesFin And Trabajador.CategoriaFactor = "C" _
                        And gPARAMS02.PagoConfianza = True Then
                IW = 1
            End If


            con = mCONCEPTOS.Item("56")
            ' The first non-zero capture wins, checked in the order Cap1, Cap2, Cap3. A capture
            ' with all three at zero forces Total to 0 and does not fall back to the calculated
            ' amount.
            If con.Capturado Then
                If con.Cap1 <> 0 Then 'DIAS
                    con.Total = con.Cap1
                ElseIf con.Cap2 <> 0 Then 'TOTAL A PAGAR
                    con.Total = con.Cap2
                ElseIf con.Cap3 <> 0 Then 'BIMESTRE ANTERIOR
                    con.Total = con.Cap3
                Else
                    con.Total = 0
                End If
            Else


                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    con.Total = 0
                Else

                    If mTRABAJADOR.TipoCredito = 1 _
                    Or mTRABAJADOR.TipoCredito = 2 _
                    Or mTRABAJADOR.TipoCredito = 3 _
                    Or mTRABAJADOR.TipoCredito = 4 Then


                        ' The proportional path starts from DiasCalculoInfonavit. It then
                        ' subtracts one day for each absence row (types F, O, P, R, S) and each
                        ' incapacity row (types I, M, T) for this worker dated from the credit
                        ' start through the period end.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            x_dias_dia = mTRABAJADOR.DiasCalculoInfonavit
                            s = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            rs = gdtFALTAS.Select(s)
                            x = rs.Length
                            s = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            rs = gdtINCAPACIDADES.Select(s)
                            x += rs.Length

                            ' For example, 15 calculation days minus 2 absences and 1 incapacity
                            ' leaves 12. The count is clamped at 0, so a total Total never turns
                            ' negative.
                            x_dias_dia -= x

                            If x_dias_dia <= 0 Then x_dias_dia = 0
                        Else

                            ' The non-proportional path sums the Totals already computed this
                            ' period for the five day concepts, so those formulas must run before
                            ' this one.
                            x_dias_dia = (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total)
                            x_dias_dia += IW

                        End If

                        ' Types 1 and 4 charge a percentage of the integrated salary. For credits
                        ' granted on or before a fixed cutoff date, the percentage is looked up in
                        ' a table; for later credits, ValorCredito is used directly as the
                        ' percentage.
                        If mTRABAJADOR.TipoCredito = 1 Or [mTRABAJADOR].TipoCredito = 4 Then
                            'Referente al articulo 45 del reglamento del instituto
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then

                                ' The salary reference is the daily UMA when the concept is
                                ' flagged "SI" and the minimum-wage parameter otherwise. The
                                ' integrated salary is then expressed as a multiple of that
                                ' reference.
                                x_salario_m = IIf([mCONCEPTOS]("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                Dim x_tasaIMSS As Double = [mTRABAJADOR].SueldoIntegrado / x_salario_m
                                Dim x_condicion As String
                                Dim table_tasaIMSS As Double

                                ' The range filter selects the table row where Rango_inferior <
                                ' ratio <= Rango_superior. For example, an integrated salary of
                                ' 300 against a reference of 100 gives a ratio of 3, which selects
                                ' the row whose range covers 3. The ratio is written into the
                                ' filter text by string concatenation.
                                x_condicion = "Rango_inferior < " & mTRABAJADOR _
                                    .SueldoIntegrado / x_salario_m & " AND Rango_superior >= " & mTRABAJADOR _
                                    .SueldoIntegrado / x_salario_m

                                Rs = gdtDESCUENTOsINFONAVIT.Select(x_condicion)

                                If Rs.Length > 0 Then

                                    ' A ValorCredito of 20, 25 or 30 picks the matching percentage
                                    ' column of the row. Any other value is taken as the
                                    ' percentage itself.
                                    If [mTRABAJADOR].ValorCredito = 20 Then
                                        table_tasaIMSS = Rs(0)("20%")
                                    ElseIf [mTRABAJADOR].ValorCredito = 25 Then
                                        table_tasaIMSS = Rs(0)("25%")
                                    ElseIf [mTRABAJADOR].ValorCredito = 30 Then
                                        table_tasaIMSS = Rs(0)("30%")
                                    Else

                                        table_tasaIMSS = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                                ' If no table row matches the ratio, table_tasaIMSS keeps its
                                ' default of 0, so p and the resulting Total are 0.
                                p = table_tasaIMSS
                            Else


                                p = mTRABAJADOR.ValorCredito
                            End If


                            ' For example, p = 20, an integrated salary of 500 and 15 days give 20
                            ' * 500 * 15 / 100 = 1500.
                            con.Total = p * (mTRABAJADOR.SueldoIntegrado * x_dias_dia) / 100

                            SALARIO = mTRABAJADOR.SueldoIntegrado

                            x_salario_m = p / 100


                        ElseIf [mTRABAJADOR].TipoCredito = 2 Then

                            ' Type 2 prorates a fixed ValorCredito over the day base. For example,
                            ' 3000 / 30 * 15 days = 1500.
                            con.Total = (mTRABAJADOR.ValorCredito / x_dias_credito) * x_dias_dia

                            x_salario_m = mTRABAJADOR.ValorCredito / 30

                        ElseIf [mTRABAJADOR].TipoCredito = 3 Then


                            ' Type 3 doubles ValorCredito times a factor, spreads the result over
                            ' the period's Dias_Bim, and multiplies by the counted days. The
                            ' factor is FactorSubcidio when that is positive, and otherwise the
                            ' UMA or minimum-wage reference.
                            If gPARAMS02.FactorSubcidio > 0 Then 'SE ACTIVO PARA QUITAR EL 50%

                                ' For example, a factor of 100, a ValorCredito of 10, a Dias_Bim
                                ' of 61 and 15 days give 100 * 10 * 2 / 61 * 15, about 491.80.
                                con.Total = ((gPARAMS02.FactorSubcidio * [mTRABAJADOR].ValorCredito * 2) / mPERIODO.Dias_Bim) * x_dias_dia
                                x_salario_m = gPARAMS02.FactorSubcidio * [mTRABAJADOR].ValorCredito / 30

                            Else
                                x_salario_m = IIf([mCONCEPTOS]("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                con.Total = ((x_salario_m * [mTRABAJADOR].ValorCredito) * 2 / mPERIODO.Dias_Bim) * x_dias_dia

                                x_salario_m = (x_salario_m * [mTRABAJADOR].ValorCredito / 30)

                            End If
                        End If
                    End If
                End If

            End If


        Catch ex As Exception
            ' Errors are shown and then passed on to the caller, so the run does not go on
            ' with whatever Total the concept held before the failure. The other formulas
            ' here show and swallow their errors.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Copies the capture into concept 56B only when it is captured; otherwise Total keeps whatever
    ''' value it already holds.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. For example,
    ''' Cap1 = 0 and Cap2 = 120 give 120. When all three are zero, Total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then 'DIAS
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then 'Sdi
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then 'Sdi
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-non-zero rule as 56A, applied to concept 56C. When all three captures
    ''' are zero, Total is left unchanged.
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
    ''' Concept 58 uses the capture when present; otherwise it picks a fixed amount or a percentage
    ''' of salary by company key. When no branch applies, Total is left unchanged.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim x_salario_m As Double

                x_salario_m = IIf([mCONCEPTOS]("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so the full CuotaSindicalMonto applies in two
                    ' cases. The first is a category "S" worker with a non-zero amount in a
                    ' company outside the listed keys. The second is any worker of company 005
                    ' whose branch is not 005, whatever the category or amount.
                    If [mTRABAJADOR].CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                    And ([mTRABAJADOR].ClaveCompania.Trim <> "001" _
                    And [mTRABAJADOR].ClaveCompania.Trim <> "002" _
                    And [mTRABAJADOR].ClaveCompania.Trim <> "003" _
                    And [mTRABAJADOR].ClaveCompania.Trim <> "004" _
                    And [mTRABAJADOR].ClaveCompania.Trim <> "006" _
                    And [mTRABAJADOR].ClaveCompania.Trim <> "012" _
                    ) Or ([mTRABAJADOR].ClaveCompania.Trim = "005" And [mTRABAJADOR].ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf [mTRABAJADOR].CategoriaFactor.Trim = "S" Then
                        If [mTRABAJADOR].ClaveCompania.Trim = "001" And Mid([mTRABAJADOR].TipoTrabajador.Trim, 1, 2) <> "SM" _
                        Then
                            ' For example, a daily salary of 300 and 15 payroll days give 300 *
                            ' 0.03 * 15 = 135.
                            .Item("58").Total = [mTRABAJADOR].SueldoDiario * 0.03 * mCONCEPTOS("DNOM").Total
                        End If
                        If [mTRABAJADOR].ClaveCompania.Trim = "002" And Mid([mTRABAJADOR].TipoTrabajador.Trim, 1, 2) <> "SM" _
                        Then
                            .Item("58").Total = [mTRABAJADOR].SueldoDiario * 0.02 * mCONCEPTOS("DNOM").Total
                        End If
                        If [mTRABAJADOR].ClaveCompania.Trim = "003" Then
                            ' Company 003 charges 3% of the daily salary over payroll, vacation
                            ' and pending days together.
                            .Item("58").Total = [mTRABAJADOR].SueldoDiario * 0.03 _
                                * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total)
                        End If
                        ' For company 004, excluding "SMA" workers, the amount is charged at month
                        ' start. At month end it is charged again only if the monthly accumulated
                        ' amount for concept 58 is still zero, so a normal month is charged once.
                        If [mTRABAJADOR].ClaveCompania.Trim = "004" _
                        And [mTRABAJADOR].TipoTrabajador.Trim <> "SMA" _
                        And mPERIODO.IsMesInicio Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        End If
                        If [mTRABAJADOR].ClaveCompania.Trim = "004" _
                        And [mTRABAJADOR].TipoTrabajador.Trim <> "SMA" _
                        And mANUALES("58").AcumuladoMensual = 0 _
                        And mPERIODO.IsMesFin Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        End If
                        If [mTRABAJADOR].ClaveCompania.Trim = "005" And [mTRABAJADOR].ClaveSucursal.Trim = "005" _
                        And mPERIODO.IsMesFin Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        If [mTRABAJADOR].ClaveCompania.Trim = "006" Then
                            .Item("58").Total = [mTRABAJADOR].SueldoDiario * 0.02 * mCONCEPTOS("DNOM").Total

                        End If
                        If [mTRABAJADOR].ClaveCompania.Trim = "012" Then
                            ' Company 012 is charged half of the configured amount each time this
                            ' branch runs.
                            .Item("58").Total = (gPARAMS02.CuotaSindicalMonto / 2)
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The innermost With is mTRABAJADOR, so the unqualified members in the test belong to the
    ''' worker. Other objects are always referenced by name. Workers who do not match leave Total
    ''' unchanged.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") _
                                AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    ' The monthly target is 69, with a default charge of 34.5 per
                                    ' period. At month end the charge tops the month up to 69. For
                                    ' example, an accumulated 34.5 gives 34.5 and an accumulated 0
                                    ' gives 69. At month end with 69 or more already accumulated,
                                    ' the default of 34.5 is still charged.
                                    If mPERIODO.IsMesFin And mANUALES("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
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


    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") _
                                AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    ' The rule matches 58A with a monthly target of 5 and a
                                    ' per-period charge of 2.5. For example, an accumulated 1 at
                                    ' month end gives 4.
                                    If mPERIODO.IsMesFin And mANUALES("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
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
    ''' Total is reset to 0 first, so a run that matches no branch clears any earlier value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim x_salario_m As Double

                x_salario_m = IIf([mCONCEPTOS]("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then

                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then

                        ' A captured Cap2 is a quantity multiplied by the Alimentos parameter. For
                        ' example, 4 * 25 = 100.
                        .Item("59").Total = (.Item("59").Cap2 * gPARAMS02.Alimentos)
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Non-captured category "C" workers are charged the sum of concepts 40 and
                        ' 41, so those must be computed earlier in the same run.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    ' Total is reset before the rules run. The amount is a capture, or
                    ' SeguroVidaSindicato for category "S" workers of company 005 and branch 005;
                    ' everyone else gets 0.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If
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
                With [mCONCEPTOS]
                    ' Runs whether or not the concept is captured: Cap1 is days at the daily
                    ' salary and Cap2 is a fixed amount added on. For example, 400 * 2 + 100 =
                    ' 900.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS
                ' Concepts 63, 65, 65B, 65C and 65F only copy a captured Cap1; uncaptured concepts
                ' keep their existing Total.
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
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try


            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Uncaptured 65A charges a fixed 5 only to category "S", non-"SMA" workers
                        ' of company 001. Other workers keep their existing Total.
                        If .CategoriaFactor.Trim = "S" _
                        And .ClaveCompania.Trim = "001" _
                        And .TipoTrabajador.Trim <> "SMA" Then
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

End Class
