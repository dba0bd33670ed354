' Computes payroll deductions and day counts for one worker in one period. Each method reads and
' writes entries of the shared concept collection, keyed by code. Almost every method first checks
' the entry's Capturado flag and, when it is set, copies a captured value into Total, so manual
' capture overrides the formula. The formulas draw on worker data, period dates, the global
' gPARAMS02 parameters, and the global tables of absences, disabilities and Infonavit discount
' ranges. Several methods read totals that others write (51B and 51C feed 55, 56 feeds 66, 40 and
' 41 feed 59), so the order in which the methods are called matters. Errors are shown in a message
' box and swallowed, except in d_56_CreditoInfonavit, which rethrows them.
Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO
    ''' <summary>
    ''' Descuentos judiciales por pensión alimenticia.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Without capture, the pension is computed from a monthly net equal to the sum of the 51,
        ' 51B and 51C totals, together with the PERC, 51A, 52 and NOGR totals. All of those
        ' concepts must therefore be calculated before this one.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            Dim Neto_Mensual As Double = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' The worker's kardex data is loaded before the shared pension
                            ' calculation is called.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside the innermost With, the dotted TipoNomina and Clave belong to
                            ' the period, while the worker's company and key are named explicitly.
                            ' Six positional arguments are passed as zero.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, .Clave, mCONCEPTOS.Item("PERC").Total, Neto_Mensual, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is reported and swallowed, so 55 keeps whatever Total it had before the
            ' failure.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 56 according to the worker's credit type (1 to 4), using a day count that
    ''' depends on whether the worker's credit is proportional.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim FactorCredito As Double
            Dim Salario_Minimo As Double, Veces_SMA As Double
            Dim Tantos As Integer = 0

            With mPERIODO
                With mTRABAJADOR
                    ' Category C uses a flat 30-day month, and any other category uses the real
                    ' length of the period's starting month, e.g. 28 for a non-leap February. Only
                    ' credit type 2 uses this factor: a monthly ValorCredito of 3000 over 15 days
                    ' gives 3000 / 30 * 15 = 1500.
                    FactorCredito = IIf(.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                    Dim diasDesc As Double
                    If gPARAMS02.PagoConfianza = True Then
                        diasDesc = 15
                    Else
                        diasDesc = 16
                    End If
                    ' The PagoSindical check runs after the PagoConfianza check, so it decides the
                    ' starting day count: 16 when it is set, 15 otherwise.
                    If gPARAMS02.PagoSindical = True Then
                        diasDesc = 16
                    Else
                        diasDesc = 15
                    End If

                    mCONCEPTO = mCONCEPTOS.Item("56")
                    ' Capture overrides everything, and Tipo_mov_infonavit 1 forces zero. Beyond
                    ' that, only credit types 1 to 4 are computed; for any other type, Total keeps
                    ' its prior value.
                    If mCONCEPTO.Capturado Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf (mTRABAJADOR.Tipo_mov_infonavit = 1) Then
                        mCONCEPTO.Total = 0
                    Else
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' In proportional mode, counting starts from the worker's
                            ' DiasCalculoInfonavit. Each absence of type F, O, P, R or S and each
                            ' disability of type I, M or T dated from the credit start to the
                            ' period end is subtracted, and the result is clamped at zero. For
                            ' example, 15 days less 2 absences and 1 disability gives 12.
                            If mTRABAJADOR.InfonavitProporcional = True Then
                                diasDesc = mTRABAJADOR.DiasCalculoInfonavit
                                Dim _sql As String
                                ' The filter matches the trimmed worker key and an inclusive range
                                ' from FechaIniciaCredito to the period's final date.
                                _sql = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                Dim drFaltas() As DataRow = gdtFALTAS.Select(_sql)
                                Tantos = drFaltas.Length
                                _sql = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                Dim drIncapacidades() As DataRow = gdtINCAPACIDADES.Select(_sql)
                                Tantos = Tantos + drIncapacidades.Length
                                diasDesc -= Tantos
                                If diasDesc <= 0 Then
                                    diasDesc = 0
                                End If
                            Else
                                ' Otherwise the days are the sum of the DNOM, DVAC, DIASC, DPEND
                                ' and SEPD totals. Tantos is still zero on this path, so the
                                ' addition leaves the sum unchanged.
                                diasDesc = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                'sumamos faltas injustificdadas
                                diasDesc = diasDesc + Tantos
                            End If

                            ' Types 1 and 4 treat the credit as a percentage of the integrated
                            ' wage.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                'TIPO DE DESCUENTO
                                Dim Descuento1 As Double = 0.0#
                                ' For a credit granted on or before the cutoff, the percentage
                                ' comes from the discount range table, by how many multiples of
                                ' the reference wage the integrated wage represents. A later
                                ' credit uses ValorCredito directly as the percentage.
                                If .FechaOtorgamiento <= "30/1/1998" Then
                                    ' An AplicaUma value of SI makes the daily UMA the reference
                                    ' wage; any other value uses SalarioMinimoDf.
                                    Salario_Minimo = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    Veces_SMA = .SueldoIntegrado / Salario_Minimo
                                    ' A range row matches when its lower bound is below the
                                    ' multiple and its upper bound is at or above it, and only the
                                    ' first matching row is read. If no row matches, Descuento1
                                    ' stays 0 and the deduction is zero.
                                    Dim Si_Existe As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Veces_SMA & " AND Rango_superior >= " & Veces_SMA)
                                    If Si_Existe.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 selects the column of the
                                        ' same name, and any other value is taken as the
                                        ' percentage itself.
                                        If .ValorCredito = 20 Then
                                            Descuento1 = Si_Existe(0).Item("20%")
                                        ElseIf .ValorCredito = 25 Then
                                            Descuento1 = Si_Existe(0).Item("25%")
                                        ElseIf .ValorCredito = 30 Then
                                            Descuento1 = Si_Existe(0).Item("30%")
                                        Else
                                            Descuento1 = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    'Fecha de otorgamiento es mayor a 1998
                                    Descuento1 = mTRABAJADOR.ValorCredito
                                End If
                                ' For example, 20 percent of an integrated wage of 500 over 15
                                ' days gives 20 * (500 * 15) / 100 = 1500.
                                mCONCEPTO.Total = Descuento1 * (mTRABAJADOR.SueldoIntegrado * diasDesc) / 100
                                Dim PrimaInfonavit As Double
                                Dim TotalInfonavit As Double
                                PrimaInfonavit = mTRABAJADOR.SueldoIntegrado
                                TotalInfonavit = Descuento1 / 100

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                'Cuota proporcional (pesos)
                                mCONCEPTO.Total = mTRABAJADOR.ValorCredito / FactorCredito * diasDesc

                                Dim TotalInfonavit As Double
                                TotalInfonavit = mTRABAJADOR.ValorCredito / 30

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                'Cuota proporcional Q2 (cuota fija)
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    ' Type 3 multiplies FactorSubcidio by ValorCredito and doubles
                                    ' the result, spreads it over the days of the bimester, and
                                    ' multiplies it by the days. For example, 100 * 10 * 2 / 61 *
                                    ' 15 is about 491.80.
                                    Dim FSE As Double = gPARAMS02.FactorSubcidio
                                    mCONCEPTO.Total = FSE * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * diasDesc
                                Else

                                    ' Without a positive FactorSubcidio, the same formula uses the
                                    ' UMA or the minimum wage, chosen by AplicaUma as for types 1
                                    ' and 4.
                                    Salario_Minimo = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    mCONCEPTO.Total = Salario_Minimo * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * diasDesc
                                    Dim TotalInfonavit As Double
                                    TotalInfonavit = Salario_Minimo * mTRABAJADOR.ValorCredito / 30
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            ' Unlike the other methods, this one shows the error and then rethrows it to the
            ' caller.
            Throw
        End Try
    End Function
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 is applied; without capture, Total keeps its prior value.
                If .Item("56A").Capturado Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cuota sindical.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("58").Capturado = True Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        ' A fixed amount and a percentage can both be configured. The percentage
                        ' check runs second, so when both are positive it overwrites the fixed
                        ' amount. When neither is positive, Total keeps its prior value.
                        If gPARAMS02.CuotaSindicalMonto > 0 Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                            ' The day base is DVIG plus SEPD minus DAUS, multiplied by the daily
                            ' wage and by the rate as a fraction. For example, 15 days at 200 with
                            ' a rate of 0.01 gives 30.
                            Dim Base As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total - mCONCEPTOS.Item("DAUS").Total
                            mCONCEPTOS.Item("58").Total = Base * .SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Comedor de empleados.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Total is reset first, so an uncaptured worker outside the listed types ends
                    ' at zero instead of keeping a stale value.
                    mCONCEPTOS.Item("59").Total = 0
                    If mCONCEPTOS.Item("59").Capturado = True Then
                        ' A non-zero Cap1 is taken as the amount. Otherwise, Cap2 is multiplied by
                        ' gPARAMS02.Alimentos, e.g. 10 * 45 = 450. If both are zero, the result is
                        ' zero.
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If
                    Else
                        ' Workers whose trimmed type is CAR, CES or CJM are charged the sum of the
                        ' 40 and 41 totals, so those concepts must be computed before this one.
                        If Array.IndexOf(New String() {"CAR", "CES", "CJM"}, .TipoTrabajador.Trim) >= 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado = True Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    ' Without capture, category S takes SeguroVidaSindicato, and every other
                    ' category takes SeguroVidaConfianza. Unlike the credit method, this
                    ' comparison does not trim the category.
                    ElseIf .CategoriaFactor = "S" Then
                        mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS
                ' Only a capture sets a value. A non-zero Cap1 is multiplied by the daily wage
                ' (e.g. 3 * 250 = 750); otherwise Cap2 is taken as the amount. Without capture,
                ' Total keeps its prior value.
                If mCONCEPTO.Item("61").Capturado = True Then
                    If mCONCEPTO.Item("61").Cap1 <> 0 Then
                        mCONCEPTO.Item("61").Total = .SueldoDiario * mCONCEPTO.Item("61").Cap1
                    ElseIf mCONCEPTO.Item("61").Cap2 <> 0 Then
                        mCONCEPTO.Item("61").Total = mCONCEPTO.Item("61").Cap2
                    Else
                        mCONCEPTO.Item("61").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' As with the other simple deductions, only a captured Cap1 is copied, and no
                ' formula applies.
                If .Item("63").Capturado = True Then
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
                ' Only a captured Cap1 is copied into Total, and no value is computed otherwise.
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seguro de vivienda
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PeriodosD As Double
            With mPERIODO
                With mCONCEPTOS
                    ' This insurance applies only when the Infonavit deduction 56 is non-zero, so
                    ' 56 must be computed first; otherwise the result is zero.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado = True Then
                            .Item("66").Total = .Item("66").Cap1
                        Else
                            ' While the bimester's accumulated amount is below the policy amount,
                            ' each ordinary period charges an equal share. For example, a policy
                            ' of 30 over 4 periods charges 7.5 each. Once the accumulation reaches
                            ' the policy amount, nothing more is charged.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin = True Then
                                    ' The closing period of the bimester charges whatever remains,
                                    ' e.g. 30 - 22.5 = 7.5, which absorbs any rounding or missed
                                    ' share.
                                    PeriodosD = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    .Item("66").Total = PeriodosD
                                Else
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
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 is copied; there is no computed alternative.
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 is copied into Total.
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 is copied into Total.
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 is copied into Total.
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51B as the marginal tax attributable to concepts 08A, 31 and 31A, for each of them
    ''' that carries Reglamento 86.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim Percepciones, PercBim, PercMensuales As Double
        Dim acum31 As Double
        Dim acumPtu As Double
        Dim dias, totalOri, totalBim, PercGravadas As Double
        Dim IS1, IS2 As New CLS_IMPUESTOS
        Dim TFA As New CLS_IMPUESTOS
        Try
            With mPERIODO


                mCONCEPTO = mCONCEPTOS
                dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly base is the daily wage times a flat 30. It is taxed once through IS1
                ' as the reference against which each concept's extra tax is measured.
                Percepciones = mTRABAJADOR.SueldoDiario * 30
                acum31 = 0
                acumPtu = 0

                IS1.CalculoReglamento113SinSubsEmp_(Percepciones)
                If mCONCEPTO.Item("51B").Capturado Then
                    mCONCEPTO.Item("51B").Total = mCONCEPTO.Item("51B").Cap1
                Else
                    '*****Primas de antigüedad*****'
                    If (mCONCEPTO.Item("08A").Reglamento = 86) Then
                        'Sacamos el total en una variable
                        totalOri = mCONCEPTO.Item("08A").Total
                        'Sacamos el total proporcinal del bimestre
                        totalBim = (totalOri / 365) * 30.4

                        'Sacamos las percepciones sumadas con el proporcional del bimestre y calculamos
                        PercMensuales = Percepciones + totalBim
                        ' The concept's annual total is turned into a monthly share (total / 365 *
                        ' 30.4) and added to the base before taxing. The extra tax over the base,
                        ' divided by that share, gives a rate that is applied to the whole total.
                        ' For example, 3650 gives a share of 304, an extra tax of 30.4 gives a
                        ' rate of 0.1, and the amount is 365.
                        IS2.CalculoReglamento113SinSubsEmp_(PercMensuales)
                        'Restamos el impuesto total del mensual para quedarnos con la diferencia para mensualizar
                        PercGravadas = IS2.ISPT - IS1.ISPT
                        'Calculamos el proporcional devolviendo el proporcional de la concepto               
                        If totalBim <> 0 Then
                            ' The zero check avoids dividing by zero when the concept total is
                            ' zero.
                            PercBim = (PercGravadas / totalBim)
                            acumPtu = totalOri * PercBim
                        Else
                            acumPtu = 0
                        End If
                    Else
                        acumPtu = 0
                    End If

                    '*****Bases de impuestos 31, 31A y Excento*****'
                    If (mCONCEPTO.Item("31").Reglamento = 86) Then
                        'Sacamos el total en una variable
                        totalOri = mCONCEPTO.Item("31").Total - mCONCEPTO.Item("EX31").Total

                        'Sacamos el total proporcinal del bimestre
                        totalBim = (totalOri / 365) * 30.4

                        'Sacamos las percepciones sumadas con el proporcional del bimestre y calculamos
                        PercMensuales = Percepciones + totalBim
                        ' Concept 31 follows the same steps, using its total minus the exempt EX31
                        ' total, and adds into acum31 rather than acumPtu.
                        IS2.CalculoReglamento113SinSubsEmp_(PercMensuales)
                        'Restamos el impuesto total del mensual para quedarnos con la diferencia para mensualizar
                        PercGravadas = IS2.ISPT - IS1.ISPT
                        'Calculamos el proporcional devolviendo el proporcional de la concepto
                        If totalBim <> 0 Then
                            PercBim = (PercGravadas / totalBim)
                            acum31 = acum31 + totalOri * PercBim
                        Else
                            acum31 = acum31 + 0
                        End If
                    Else
                        acum31 = acum31 + 0
                    End If

                    ' Concept 31A repeats the same steps with its full total, also adding into
                    ' acum31. IS2 is reused, so only the most recent call's ISPT is read.
                    If (mCONCEPTO.Item("31A").Reglamento = 86) Then
                        'Sacamos el total en una variable
                        totalOri = mCONCEPTO.Item("31A").Total

                        'Sacamos el total proporcinal del bimestre
                        totalBim = (totalOri / 365) * 30.4

                        'Sacamos las percepciones sumadas con el proporcional del bimestre y calculamos
                        PercMensuales = Percepciones + totalBim
                        IS2.CalculoReglamento113SinSubsEmp_(PercMensuales)
                        'Restamos el impuesto total del mensual para quedarnos con la diferencia para mensualizar
                        PercGravadas = IS2.ISPT - IS1.ISPT
                        'Calculamos el proporcional devolviendo el proporcional de la concepto
                        If totalBim <> 0 Then
                            PercBim = (PercGravadas / totalBim)
                            acum31 = acum31 + totalOri * PercBim
                        Else
                            acum31 = acum31 + 0
                        End If
                    Else
                        acum31 = acum31 + 0
                    End If

                    ' The result combines the 31 and 31A part with the 08A part, and a negative
                    ' sum is floored at zero.
                    mCONCEPTO.Item("51B").Total = acum31 + acumPtu
                    If mCONCEPTO.Item("51B").Total < 0 Then
                        mCONCEPTO.Item("51B").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 51C as PGR3 multiplied by the effective tax rate of one month's salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Rengs As Integer
        Dim ProporcionalAysPayISPT, ImporteProporcionalAguinaldoNeto, ProporcionImpustoAguinaldo As Double
        Dim ImporteAguinaldo As Double = 0
        Dim TFMPCA As New CLS_IMPUESTOS
        Try
            ' With capture, the first non-zero value among Cap1, Cap2 and Cap3 is used, and zero
            ' is used if all three are zero.
            With mCONCEPTOS.Item("51C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The reference salary is the daily wage times the days of the period's
                    ' starting month, e.g. 300 * 31 = 9300. Its tax divided by that salary gives
                    ' the effective rate.
                    Rengs = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ProporcionalAysPayISPT = mTRABAJADOR.SueldoDiario * Rengs
                    TFMPCA.CalculoReglamento113SinSubsEmp_(ProporcionalAysPayISPT)

                    ImporteAguinaldo = TFMPCA.ISPT
                    ProporcionImpustoAguinaldo = ImporteAguinaldo / ProporcionalAysPayISPT
                    ImporteProporcionalAguinaldoNeto = CDbl(mCONCEPTOS.Item("PGR3").Total * ProporcionImpustoAguinaldo)
                    ' A negative result is moved, as a positive amount, into concept 800, and 51C
                    ' is set to zero. A non-negative result goes to 51C, and 800 is left
                    ' untouched.
                    If ImporteProporcionalAguinaldoNeto < 0 Then
                        mCONCEPTOS.Item("800").Total = (ImporteProporcionalAguinaldoNeto * -1)
                        .Total = 0
                    Else
                        .Total = ImporteProporcionalAguinaldoNeto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets these days; without capture, Total keeps its prior
                ' value.
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets these days; nothing is computed otherwise.
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Renalinj As Integer = 0

                    ' Capture wins. Without capture, the count is computed only when PagoVigencia
                    ' is NO; otherwise Total keeps its prior value.
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    ElseIf (gPARAMS02.PagoVigencia = "NO") Then
                        Dim Formula As String
                        Dim fechaInicio, fechaFinal As Date

                        ' When TipoCorteAusentismo is A, the period's cut-off dates are used; any
                        ' other value uses the period's own start and end dates.
                        If (gPARAMS02.TipoCorteAusentismo = "A") Then
                            fechaInicio = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicio = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If
                        ' If the worker's last movement falls inside the window, counting starts
                        ' from that date, so absences before it are ignored.
                        If (mTRABAJADOR.FechaUltimoMov >= fechaInicio And mTRABAJADOR.FechaUltimoMov <= fechaFinal) Then
                            fechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If


                        Formula = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"

                        ' Only type F absences within the inclusive window are counted.
                        Renalinj = gdtFALTAS.Select(Formula).Length
                        ' For payroll type 1, the count is capped at 6, e.g. 8 absences record as
                        ' 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Renalinj > 6 Then
                            Renalinj = 6
                        End If
                        ' The count is stored in Cap1 as well as Total.
                        .Item("DIASF").Cap1 = Renalinj
                        .Item("DIASF").Total = Renalinj
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " + ex.Message)
        End Try
    End Function
End Class
