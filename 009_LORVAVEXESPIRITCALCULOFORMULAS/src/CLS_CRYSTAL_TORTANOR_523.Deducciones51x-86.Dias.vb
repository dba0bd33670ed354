' Computes payroll deduction concepts and a few day-count concepts for one worker and one period,
' reading and writing Total on the shared concept collection keyed by concept code. Most methods
' first honour a captured value by copying a Cap field into Total when Capturado is set, and only
' otherwise derive a figure from worker data, the global parameters in gPARAMS02 and data tables
' such as gdtFALTAS. Some results feed others within a run: a nonzero 56 enables 66, and 51B and
' 51C are summed into the net figure used by 55, so those concepts must be computed first. Each
' method catches its own exceptions and reports them in a message box instead of propagating them.
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS_IMPERSONAL



Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pension deduction 55. A captured Cap1 wins; otherwise an external calculator receives gross
    ''' perceptions, a net figure and several other concept totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' pension alimenticia 55
                        If mCONCEPTOS.Item("55").Capturado = True Then
                            ' Captured amounts are taken as is, with no limit applied against
                            ' earnings.
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' calcula neto fiscal
                            Dim netoFiscal = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' Tomamos los datos fiscales del trabajador
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside the nested With blocks, .TipoNomina and .Clave bind to
                            ' mPERIODO, the innermost block, while the worker's keys are named
                            ' explicitly. The net figure is the sum of 51, 51B and 51C, so d_51x
                            ' and d_51xx must run before this. LoadKardexBasico is called first so
                            ' the worker's fiscal data is loaded before the calculation. The six
                            ' literal zeros fill argument slots this formula does not use.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(
                                                                mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave,
                                                                CStr(.TipoNomina), .Clave, mCONCEPTOS.Item("PERC").Total, netoFiscal, mCONCEPTOS.Item("51A").Total,
                                                                mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0,
                                                                mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so 55 keeps whatever Total it held before the
            ' failure.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing credit deduction 56 for the period. DiasVigor is the day base and depends on the pay
    ''' flags, on proportional mode or on the day concepts. The amount then follows one of three
    ''' formulas chosen by TipoCredito.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SMDF As Double
            Dim DiasVigor As Double
            Dim Porc As Double
            Dim Porc_descuento As Double = 0
            Dim rows() As DataRow
            Dim query As String
            Dim totalRegs As Integer
            With mPERIODO
                With mTRABAJADOR
                    Dim DiasDeducciones As Integer = 0
                    Dim DiasMes As Double = 0
                    ''''''''' DIAS MES
                    DiasMes = IIf(mTRABAJADOR.CategoriaFactor.Trim() = "C", 30, DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                    If gPARAMS02.PagoConfianza = True Then
                        DiasVigor = 15
                    Else
                        DiasVigor = 16
                    End If

                    ' This check runs after the PagoConfianza check and overwrites DiasVigor
                    ' either way, so PagoSindical alone sets the default of 16 or 15 days.
                    If gPARAMS02.PagoSindical = True Then
                        DiasVigor = 16
                    Else
                        DiasVigor = 15
                    End If
                    With mCONCEPTOS
                        With .Item("56")
                            ' The nested With makes .Capturado, .Cap1 and .Total refer to concept
                            ' 56 from here down.
                            If .Capturado = True Then
                                .Total = .Cap1
                            Else
                                ' A Tipo_mov_infonavit of 1 forces Total to 0. A TipoCredito
                                ' outside 1 to 4 leaves Total unchanged.
                                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                        If mTRABAJADOR.InfonavitProporcional = True Then
                                            ' In proportional mode the base is the worker's
                                            ' configured day count, minus one day for each absence
                                            ' or incapacity record dated from the credit start
                                            ' date to the end of the period.
                                            DiasVigor = mTRABAJADOR.DiasCalculoInfonavit
                                            'alcula las faltas
                                            query = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                            rows = gdtFALTAS.Select(query)
                                            totalRegs = rows.Length()

                                            'Calcula las incapacidades
                                            query = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                            rows = gdtINCAPACIDADES.Select(query)
                                            totalRegs += rows.Length()

                                            DiasVigor -= totalRegs

                                            ' Clamped so that more records than days give a zero
                                            ' deduction rather than a negative one. Example: 15
                                            ' days with 2 absences and 1 incapacity gives 12; 20
                                            ' records gives 0.
                                            If DiasVigor <= 0 Then
                                                DiasVigor = 0
                                            End If
                                        Else
                                            ' Outside proportional mode the base is the sum of the
                                            ' paid-day concepts for normal, vacation and other day
                                            ' types. DiasDeducciones is still 0 at this point.
                                            DiasVigor = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                            DiasVigor = DiasVigor + DiasDeducciones
                                        End If

                                        'Credito solo fonacot
                                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                            'Pesos
                                            Dim SMDFXUMA As Double
                                            Dim CalculoMayorMenor As Double
                                            ' For credits granted on or before that date, the
                                            ' discount percentage is looked up in
                                            ' gdtDESCUENTOsINFONAVIT by the integrated wage
                                            ' expressed as a multiple of the daily UMA or of the
                                            ' minimum wage. Later credits use ValorCredito
                                            ' directly as the percentage.
                                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                                SMDFXUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                ' Example: SueldoIntegrado 500 with a daily
                                                ' reference of 100 gives a ratio of 5.
                                                CalculoMayorMenor = mTRABAJADOR.SueldoIntegrado / SMDFXUMA
                                                ' The lower bound is exclusive and the upper bound
                                                ' inclusive, so a ratio of exactly 5 matches a row
                                                ' whose range ends at 5. If no row matches,
                                                ' Porc_descuento stays 0 and the deduction is 0.
                                                rows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & CalculoMayorMenor & " AND Rango_superior >= " & CalculoMayorMenor)
                                                If rows.Length > 0 Then
                                                    ' A ValorCredito of 20, 25 or 30 selects the table
                                                    ' column of the same name. Any other value is used
                                                    ' directly as the percentage.
                                                    If mTRABAJADOR.ValorCredito = 20 Then
                                                        Porc_descuento = rows(0).Item("20%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                        Porc_descuento = rows(0).Item("25%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                        Porc_descuento = rows(0).Item("30%")
                                                    Else
                                                        Porc_descuento = mTRABAJADOR.ValorCredito
                                                    End If
                                                End If
                                            Else
                                                Porc_descuento = mTRABAJADOR.ValorCredito
                                            End If
                                            ' Percentage of integrated wage times days. Example:
                                            ' 20 percent of 500 over 15 days is 20 × 500 × 15 /
                                            ' 100 = 1500.
                                            .Total = Porc_descuento * (mTRABAJADOR.SueldoIntegrado * DiasVigor) / 100

                                            Porc = mTRABAJADOR.SueldoIntegrado * Porc_descuento / 100
                                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                            'Dias Salarios Minimos
                                            .Total = (mTRABAJADOR.ValorCredito / DiasMes) * DiasVigor
                                            Porc = mTRABAJADOR.ValorCredito / 30
                                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                            'VSM
                                            If gPARAMS02.FactorSubcidio > 0 Then
                                                Dim fact As Double = gPARAMS02.FactorSubcidio
                                                ' When FactorSubcidio is positive it replaces the
                                                ' daily minimum wage or UMA as the multiplier.
                                                .Total = fact * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasVigor
                                            Else
                                                SMDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                ' ValorCredito is a monthly multiple of the daily
                                                ' reference. Doubling it gives a bimonthly amount,
                                                ' which is spread over Dias_Bim and evaluated left
                                                ' to right. Example: 100 × 10 × 2 / 60 × 15 = 500.
                                                .Total = SMDF * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasVigor
                                                Porc = SMDF * mTRABAJADOR.ValorCredito / 30
                                            End If
                                        End If
                                    End If
                                Else
                                    .Total = 0
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing adjustment 56A is only ever captured. Without a capture, its Total is left as it
    ''' was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Capturado = True Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues 58. A captured Cap1 wins; otherwise a fixed amount applies, then a
    ''' percentage-based amount when one is configured.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("58").Capturado = True Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        If gPARAMS02.CuotaSindicalMonto > 0 Then
                            ' If both a fixed amount and a percentage are configured, the
                            ' percentage block below runs afterwards and replaces this value.
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                            ' The day base is valid days plus SEPD minus absence days. Example: 15
                            ' + 0 − 2 = 13.
                            Dim mDias As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total - mCONCEPTOS.Item("DAUS").Total
                            ' .SueldoDiario binds to mTRABAJADOR, the innermost With. The
                            ' percentage is multiplied in as a factor and not divided by 100.
                            ' Example: 13 days × 400 × 0.01 = 52.
                            mCONCEPTOS.Item("58").Total = mDias * .SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje

                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Staff canteen 59. Total is reset to 0 first, so workers who have no capture and are of no
    ''' listed type end with no deduction.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("59").Total = 0
                    If mCONCEPTOS.Item("59").Capturado = True Then
                        ' A captured Cap1 is an amount and takes priority. Cap2 is a meal count
                        ' priced at gPARAMS02.Alimentos. Example: 10 meals × 50 = 500.
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                            'Alimentos
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If
                    ElseIf Array.IndexOf(New String() {"CAR", "CES", "CJM"}, .TipoTrabajador.Trim) >= 0 Then
                        mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life insurance 60A. Total is reset, then set either from Cap1 or from a flat parameter
    ''' chosen by category.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado = True Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' The comparison is exact, with no Trim. Any category other than "S" gets
                        ' the confianza amount.
                        If .CategoriaFactor = "S" Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Salary advance 61, computed only when captured. Cap1 is a number of days and Cap2 a direct
    ''' amount.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Capturado = True Then
                        If .Item("61").Cap1 <> 0 Then
                            ' Example: 3 captured days with a daily wage of 400 gives 1200. Cap2
                            ' is only consulted when Cap1 is zero.
                            .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        Else
                            .Item("61").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund loan 63 is taken only from the capture. Without one, the existing Total stands.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other deductions 65 behave the same way: Cap1 is copied only when captured.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing insurance 66 is charged only while concept 56 has a nonzero Total for this run, so
    ''' d_56_CreditoInfonavit must run first. The policy amount is spread over the bimester and
    ''' capped by what mANUALES has already accumulated.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            'Para que tome el SEGURO DE VIVIENDA solo si hay credito infonavit
                            If mCONCEPTOS.Item("66").Capturado = True Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            Else
                                ' Once the bimonthly accumulated amount reaches the policy amount,
                                ' nothing more is charged.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin = True Then
                                        ' The last period of the bimester charges the remainder,
                                        ' which absorbs any rounding or missed periods. Example: a
                                        ' policy of 30 with 22.5 already accumulated leaves 7.5.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else

                                        ' Earlier periods charge an equal share. Example: 30 over
                                        ' 4 periods is 7.5 each.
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
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Responsibilities 68 copies Cap1 only when captured.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Badge replacement 84 follows the same capture-only rule.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Voucher card replacement 85 follows the same capture-only rule.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Payroll card replacement 86 follows the same capture-only rule.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tax 51B on concepts 08A, 31 and 31A when their Reglamento is 86. Each amount is taxed at the
    ''' marginal rate that its monthly equivalent adds on top of 30 days of ordinary wage.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpuestosMensual As New CLS_IMPUESTOS
        Dim ImpuestosMensualPTU As New CLS_IMPUESTOS
        Dim ImpuestosMensualTEMPORAL As New CLS_IMPUESTOS
        Try
            Dim CANTIDAD_DE_DIAS As Integer
            Dim Monto_Mensual30 As Double
            Dim ISPTMMENSUAL1 As Double
            Dim ISPTMMENSUAL2 As Double
            Dim MONTOISPT As Double
            Dim ISPTProporcional As Double
            Dim ISPTProporcional2 As Double
            Dim Total51xpri As Double
            Dim Total51xseg As Double
            With mCONCEPTOS
                CANTIDAD_DE_DIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The ordinary monthly base always uses 30 days, whatever the length of the month.
                Monto_Mensual30 = mTRABAJADOR.SueldoDiario * 30
                Total51xpri = 0
                Total51xseg = 0
                'CALCULAN AL SUELDO NORMAL
                ImpuestosMensual.CalculoReglamento113SinSubsEmp_(Monto_Mensual30)
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        MONTOISPT = .Item("08A").Total
                        ' The monthly equivalent is the amount divided by 365 and multiplied by
                        ' 30.4. Example: 3650 becomes 304.
                        ISPTMMENSUAL1 = MONTOISPT / 365 * 30.4 '%%%%%%%CONVERSION MENSUAL
                        ISPTMMENSUAL2 = Monto_Mensual30 + ISPTMMENSUAL1
                        ImpuestosMensualPTU.CalculoReglamento113SinSubsEmp_(ISPTMMENSUAL2)
                        ' This is the extra tax caused by the monthly equivalent.
                        ' ImpuestosMensualPTU is reused by all three blocks, and its ISPT is read
                        ' right after the call in each block.
                        ISPTProporcional = ImpuestosMensualPTU.ISPT - ImpuestosMensual.ISPT
                        If ISPTMMENSUAL1 <> 0 Then
                            ' The extra tax divided by the monthly equivalent gives an effective
                            ' rate, which is applied to the full amount. Example: 30.4 extra tax
                            ' on 304 gives 0.1, and 3650 × 0.1 = 365.
                            ISPTProporcional2 = ISPTProporcional / ISPTMMENSUAL1
                            ' The 08A result is kept in Total51xseg. The 31 and 31A results
                            ' accumulate in Total51xpri. Both are summed at the end.
                            Total51xseg = MONTOISPT * ISPTProporcional2
                        Else
                            Total51xseg = 0
                        End If
                    Else
                        Total51xseg = 0
                    End If
                    'AGUINALDO PROPORCIONAL
                    If .Item("31").Reglamento = 86 Then
                        ' The exempt part EX31 is removed from 31 before the calculation, so only
                        ' the taxable portion is converted and taxed.
                        MONTOISPT = .Item("31").Total - .Item("EX31").Total
                        ISPTMMENSUAL1 = MONTOISPT / 365 * 30.4 '%%%%%%%CONVERSION MENSUAL
                        ISPTMMENSUAL2 = Monto_Mensual30 + ISPTMMENSUAL1
                        ImpuestosMensualPTU.CalculoReglamento113SinSubsEmp_(ISPTMMENSUAL2)
                        ISPTProporcional = ImpuestosMensualPTU.ISPT - ImpuestosMensual.ISPT
                        If ISPTMMENSUAL1 <> 0 Then
                            ISPTProporcional2 = ISPTProporcional / ISPTMMENSUAL1
                            Total51xpri = Total51xpri + (MONTOISPT * ISPTProporcional2)
                        Else
                            Total51xpri = Total51xpri + 0
                        End If
                    Else
                        Total51xpri = Total51xpri + 0
                    End If
                    'PERDIDA DE PTU LIQUIDACION
                    If .Item("31A").Reglamento = 86 Then
                        ' 31A is used in full, with no exempt part subtracted.
                        MONTOISPT = .Item("31A").Total
                        ISPTMMENSUAL1 = MONTOISPT / 365 * 30.4 '%%%%%%%CONVERSION MENSUAL
                        ISPTMMENSUAL2 = Monto_Mensual30 + ISPTMMENSUAL1
                        ImpuestosMensualPTU.CalculoReglamento113SinSubsEmp_(ISPTMMENSUAL2)
                        ISPTProporcional = ImpuestosMensualPTU.ISPT - ImpuestosMensual.ISPT
                        If ISPTMMENSUAL1 <> 0 Then
                            ISPTProporcional2 = ISPTProporcional / ISPTMMENSUAL1
                            Total51xpri = Total51xpri + (MONTOISPT * ISPTProporcional2)
                        Else
                            Total51xpri = Total51xpri + 0
                        End If
                    Else
                        Total51xpri = Total51xpri + 0
                    End If

                    .Item("51B").Total = Total51xpri + Total51xseg
                    ' A negative sum, possible if the tax tables produce a lower tax on the larger
                    ' base, is floored at 0.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tax 51C applies the average rate of a full month of ordinary wage to concept PGR3. A
    ''' negative result is moved to concept 800 as a positive amount.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CANTIDAD_DE_DIAS As Integer
        Dim Salario_Promedio As Double
        Dim ISRPromedio As Double = 0
        Dim montoISR As Double
        Dim Impuestos1 As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                With .Item("51C")
                    If .Capturado = True Then
                        ' A capture takes the first nonzero value among Cap1, Cap2 and Cap3,
                        ' otherwise 0.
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
                        CANTIDAD_DE_DIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' The base uses the actual number of days in the month of FechaInicial.
                        ' Example: 400 × 31 = 12400.
                        Salario_Promedio = (mTRABAJADOR.SueldoDiario * CANTIDAD_DE_DIAS)

                        Impuestos1.CalculoReglamento113SinSubsEmp_(Salario_Promedio)
                        ' A zero wage leaves ISRPromedio at 0, so montoISR is 0 and no division by
                        ' zero occurs.
                        If Salario_Promedio <> 0 Then ISRPromedio = Impuestos1.ISPT / Salario_Promedio
                        montoISR = mCONCEPTOS.Item("PGR3").Total * ISRPromedio

                        ' A negative montoISR, which arises when PGR3 or the computed tax is
                        ' negative, is written to 800 as a positive value while 51C is set to 0.
                        If montoISR < 0 Then
                            mCONCEPTOS.Item("800").Total = montoISR * -1
                            .Total = 0
                        Else
                            .Total = montoISR
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Christmas bonus days DAGU come only from the capture. Otherwise the Total is left untouched.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PTU days DPTU are likewise copied from Cap1 only when captured.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unjustified absence days DIASF are counted from gdtFALTAS rows of type F within a date
    ''' window. This is done only when gPARAMS02.PagoVigencia is "NO"; otherwise an uncaptured Total
    ''' is left as it was. The method is Overridable, so a derived class can change the count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Faltas As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim df As String
                                Dim finicial As Date
                                Dim ffinal As Date

                                ' Mode "A" counts absences over the period's cutoff dates. Any
                                ' other mode counts them over the pay dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    finicial = mPERIODO.FechaCorteInicial
                                    ffinal = mPERIODO.FechaCorteFinal
                                Else
                                    finicial = mPERIODO.FechaInicial
                                    ffinal = mPERIODO.FechaFinal
                                End If

                                ' If the worker's last movement falls inside the window, counting
                                ' starts from it, so absences recorded before that movement are
                                ' not counted.
                                If mTRABAJADOR.FechaUltimoMov >= finicial And mTRABAJADOR.FechaUltimoMov <= ffinal Then
                                    finicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                df = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(finicial, "dd/MM/yyyy") & "' and fha194<='" & Format(ffinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                                Faltas = gdtFALTAS.Select(df).Length

                                'Solo si es universitarios
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Faltas > 6 Then
                                    Faltas = 6
                                End If
                                ' The count is written to Cap1 as well as Total. Capturado stays
                                ' unset, so the next run recounts instead of treating the count as
                                ' a capture.
                                mCONCEPTOS.Item("DIASF").Cap1 = Faltas
                                mCONCEPTOS.Item("DIASF").Total = Faltas
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

End Class
