' Computes payroll deduction amounts and absence day counts for one worker in one period, as
' methods of the calculation class. Every method reads a concept from mCONCEPTOS by its key and
' writes that concept's Total, and none returns a value. When a concept is flagged Capturado, its
' captured Cap1 (or Cap2) wins over any computation. Otherwise the value comes from worker fields,
' period fields, the global gPARAMS02 parameters and the global DataTables. Several methods read
' other concepts' Totals as they stand at call time (for example 55 reads 51B and 51C, and 66
' reads 56), so those concepts must already be calculated in the run. Errors are caught and shown
' in a MessageBox, leaving the Total as it was.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.LOGIC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CORE

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Alimony deduction. A captured value is copied as is. Otherwise the amount comes from the
    ''' shared CLS_CONCEPTO.CalculaPensionAlimenticia routine, fed with this run's perception,
    ''' deduction and non-taxable totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' Adds the three regulation-tax concepts into one argument. 51B and
                            ' 51C are filled by d_51x_REGLAMENTO_86_PTU_ and d_51xx_REGLAMENTO_79_
                            ' below, so both must run before this method or stale totals are
                            ' summed.
                            Dim noactivos As Double = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' The worker's kardex is loaded only on the computed branch,
                            ' immediately before the shared calculation that receives the worker
                            ' keys. Keep it ahead of that call.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside the nested With blocks, .TipoNomina and .Clave resolve
                            ' against the innermost block, mPERIODO. So .Clave here is the period
                            ' key, while mTRABAJADOR.Clave is written out for the worker key. The
                            ' six literal zeros fill positional parameters between concept 52 and
                            ' NOGR.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, .Clave, mCONCEPTOS.Item("PERC").Total, noactivos, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)

                        End If
                    End With 'PERIODO
                End With 'conceptos
            End With 'trabajador

        Catch ex As Exception
            ' The Total for 55 is assigned in a single statement on each branch, so a failure
            ' anywhere leaves it at its previous value.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' INFONAVIT credit deduction for concept 56. Captured values and workers whose movement type
    ''' is NoAplica are settled first and jump to the Siguiente label. Otherwise a day count is
    ''' derived, and one of three formulas is chosen by credit type. If the credit type is none of
    ''' the four Aportacion values, Total is not assigned and keeps its previous value.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim retval As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    ' The number of days in the month of the period's start date. It is only
                    ' compared with 31 below, to decide whether the 31st day gets paid.
                    Dim dias_bimestre As Double = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                    Dim lColl As String
                    Dim bPago As Integer = 0
                    Dim ii As Integer
                    Dim dv() As DataRow
                    ' One extra day (bPago = 1) is granted only when all of these hold: a 31-day
                    ' month, a period category starting with Q or M, a month-end period, worker
                    ' category factor "C", and PagoConfianza enabled. The extra day is added only
                    ' in the non-proportional day count.
                    If dias_bimestre = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                        bPago = 1
                    End If

                    ' From here on, bare .Total, .Cap1 and .Capturado refer to concept 56 itself.
                    ' Worker and period members are therefore always written with their full
                    ' object names.
                    With mCONCEPTOS.Item("56")
                        If .Capturado Then
                            .Total = .Cap1
                            ' Captured amount taken verbatim. The GoTo skips all day counting and
                            ' formula selection.
                            GoTo Siguiente
                        End If
                        ' A worker marked NoAplica gets zero, whatever credit data is on file.
                        If mTRABAJADOR.Tipo_mov_infonavit = SolicitudINFONAVIT.NoAplica Then
                            .Total = 0
                            GoTo Siguiente
                        End If

                        Dim SBase As Double
                        Dim DiasCalculo As Double
                        ' Only these four credit types are computed. Each sets DiasCalculo first,
                        ' then uses it in its own formula below.
                        If mTRABAJADOR.TipoCredito = TipoCredito.Aportacion_VSM Or mTRABAJADOR.TipoCredito = TipoCredito.Aportacion_Cuota_Fija Or
                           mTRABAJADOR.TipoCredito = TipoCredito.Aportacion_Porcentaje Or mTRABAJADOR.TipoCredito = TipoCredito.Aportacion_Pensionados Then

                            ' Proportional mode starts from the worker's DiasCalculoInfonavit and
                            ' subtracts one day per absence row and per incapacity row dated from
                            ' FechaIniciaCredito through the period's end date, inclusive.
                            ' Example: 30 days minus 2 absence rows minus 1 incapacity row gives
                            ' 27. The result is floored at zero.
                            If mTRABAJADOR.InfonavitProporcional Then
                                DiasCalculo = mTRABAJADOR.DiasCalculoInfonavit
                                ' Absence filter: rows for this worker with fha194 inside the
                                ' credit-start to period-end range and tipo in F, O, P, R or S.
                                lColl = "(cve146='" & Trim(mTRABAJADOR.Clave) & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                dv = gdtFALTAS.Select(lColl)
                                ' ii starts at zero as an Integer local. Both row counts are added
                                ' into it before the subtraction.
                                ii += dv.Length

                                ' Incapacity filter over the same date range, counting tipo I, M
                                ' and T.
                                lColl = "(CLAVE_TRABAJADOR='" & Trim(mTRABAJADOR.Clave) & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                dv = gdtINCAPACIDADES.Select(lColl)
                                ii += dv.Length

                                DiasCalculo = DiasCalculo - ii
                                If DiasCalculo <= 0 Then DiasCalculo = 0
                            Else
                                ' Non-proportional mode sums five day concepts (DNOM, DVAC, DIASC,
                                ' DPEND, SEPD), which must already hold totals. It then adds the
                                ' bPago day. Example: 15 + 0 + 0 + 0 + 0 + 1 = 16 days.
                                DiasCalculo = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total +
                                mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                DiasCalculo = DiasCalculo + bPago
                            End If


                            ' Percentage-type credits use Total = retval × SueldoIntegrado ×
                            ' DiasCalculo / 100, where retval is a percentage. Example: retval 20,
                            ' integrated salary 500, 16 days gives 20 × 500 × 16 / 100 = 1600.
                            If mTRABAJADOR.TipoCredito = TipoCredito.Aportacion_VSM Or mTRABAJADOR.TipoCredito = TipoCredito.Aportacion_Porcentaje Then
                                ' Credits granted on or before the cut-off in this condition take
                                ' their percentage from the discount table. Later credits use
                                ' ValorCredito directly as the percentage.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then

                                    ' The divisor is the daily UMA when concept 56 has AplicaUma
                                    ' "SI", and the DF minimum wage otherwise. IIf evaluates both
                                    ' arguments before choosing.
                                    Dim avsm_d As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Expresses the integrated salary as a multiple of the
                                    ' divisor. Example: 500 / 100 = 5.
                                    Dim aVSM As Double = mTRABAJADOR.SueldoIntegrado / avsm_d
                                    ' Picks the row whose range is open at the bottom and closed
                                    ' at the top, so an aVSM of exactly Rango_superior belongs to
                                    ' that row.
                                    Dim dtx As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & aVSM & " AND Rango_superior >= " & aVSM)

                                    ' With no matching row, retval stays at its initial 0, so the
                                    ' Total computed below is 0.
                                    If dtx.Length > 0 Then
                                        ' ValorCredito values 20, 25 and 30 select the table's
                                        ' "20%", "25%" and "30%" columns for the matched row. Any
                                        ' other value is used as the percentage itself.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            retval = dtx(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            retval = dtx(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            retval = dtx(0)("30%")
                                        Else
                                            retval = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    retval = mTRABAJADOR.ValorCredito
                                End If

                                '15/11/2018
                                .Total = retval * (mTRABAJADOR.SueldoIntegrado * DiasCalculo) / 100
                                SBase = mTRABAJADOR.SueldoIntegrado
                                Dim nfactor As Double = retval / 100

                            ElseIf mTRABAJADOR.TipoCredito = TipoCredito.Aportacion_Cuota_Fija Then '300.8 x 60 dias /30 = 601.60
                                ' Fixed-quota credits spread ValorCredito over a 30-day month and
                                ' multiply by the day count. Example: 600 / 30 × 16 = 320.
                                .Total = mTRABAJADOR.ValorCredito / 30 * DiasCalculo
                                SBase = .Total
                                Dim s30 As Double = mTRABAJADOR.ValorCredito / 30
                                Dim FormulaC4 As Double = s30

                            ElseIf mTRABAJADOR.TipoCredito = TipoCredito.Aportacion_Pensionados Then        '1%
                                Dim s30 As Double
                                Dim facS As Double
                                Dim usavsm As Double
                                Dim nvsm As Double
                                ' A positive FactorSubcidio replaces the UMA or minimum-wage
                                ' factor. Either way, Total = factor × ValorCredito × 2 / Dias_Bim
                                ' × DiasCalculo. Example: factor 100, ValorCredito 1.5, Dias_Bim
                                ' 60, 16 days gives 100 × 1.5 × 2 / 60 × 16 = 80. Because this is
                                ' Double arithmetic, a Dias_Bim of zero yields an infinite or NaN
                                ' total rather than an exception.
                                If gPARAMS02.FactorSubcidio > 0 Then '17/02/2023
                                    facS = gPARAMS02.FactorSubcidio
                                    usavsm = facS
                                    s30 = facS * mTRABAJADOR.ValorCredito / 30
                                    .Total = facS * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasCalculo
                                Else
                                    ' Same UMA-versus-minimum-wage choice as the percentage
                                    ' branch, driven by concept 56's AplicaUma flag.
                                    nvsm = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    usavsm = nvsm
                                    s30 = nvsm * mTRABAJADOR.ValorCredito / 30
                                    .Total = nvsm * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasCalculo
                                End If
                                SBase = usavsm * mTRABAJADOR.ValorCredito
                                Dim FormulaC4 As Double = s30
                            End If
                        End If

' Jump target for the captured and NoAplica shortcuts. It sits inside the concept-56 With block,
' so the block closes normally after the jump.
Siguiente:
                    End With '...Concepto 56

                End With 'Trabajador
            End With
        Catch ex As Exception
            ' Each branch assigns .Total in a single statement, so an exception leaves the
            ' previous Total for 56 unchanged.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adjustment concept 56A has no computed value. Only a captured Cap1 is copied, otherwise
    ''' Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("56A").Capturado Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues for concept 58. A fixed amount is applied first, then a percentage-based amount.
    ''' When both parameters are positive, the percentage result overwrites the fixed one. When
    ''' neither is positive and nothing is captured, Total is not assigned.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        If gPARAMS02.CuotaSindicalMonto > 0 Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                            ' Paid days are effective days plus SEPD minus absence days. The
                            ' percentage parameter is used as a plain multiplier, with no division
                            ' by 100. Example: (15 + 0 − 1) × 300 daily salary × 0.01 = 42.
                            Dim diasppp As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total - mCONCEPTOS.Item("DAUS").Total
                            mCONCEPTOS.Item("58").Total = diasppp * mTRABAJADOR.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                        End If
                    End If

                End With 'trabajador
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Cafeteria deduction for concept 59. Total is reset to zero first, so an uncaptured concept
    ''' always ends at zero rather than keeping an older value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' A non-zero Cap1 is an amount and takes priority. Otherwise Cap2 is
                    ' multiplied by the Alimentos parameter. Example: 10 × 25 = 250.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance for concept 60A. It is reset to zero and then set from a capture or from one
    ''' of two parameter amounts.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' .CategoriaFactor resolves against the innermost With, the worker.
                        ' Category "S" gets the union amount, and every other category, including
                        ' blank, gets the confidence-staff amount.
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
    ''' Salary advance for concept 61. A non-zero Cap1 is read as a number of days and priced at the
    ''' daily salary. Otherwise Cap2 is read as an amount. Example: Cap1 3 × SueldoDiario 400 =
    ''' 1200. Without a capture, Total is left untouched.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Capturado Then
                        If .Item("61").Cap1 <> 0 Then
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
    ''' Capture-only concept 63. A captured Cap1 becomes Total, and an uncaptured concept keeps
    ''' whatever Total it already had.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Capture-only concept 65, handled the same way as 63.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Housing insurance for concept 66, charged only to workers whose INFONAVIT deduction (concept
    ''' 56) is non-zero. d_56_CreditoInfonavit must therefore have run first.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mCONCEPTOS
                    With mANUALES

                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            'Sólo a los que se les descuento Infonavit
                            If mCONCEPTOS.Item("66").Capturado Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            ElseIf mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                ' Until the bimonthly accumulation in mANUALES reaches the policy
                                ' amount, regular periods charge an equal share and the bimester's
                                ' last period charges the remainder. Example: policy 30 over 4
                                ' periods gives 7.5 each, and the final period with 15 accumulated
                                ' gets 15. Once the accumulation reaches the policy amount, later
                                ' periods charge 0.
                                If mPERIODO.IsBimestreFin Then
                                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    ' A PeriodosBimestre of zero gives an infinite Double rather
                                    ' than an exception.
                                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If

                            Else
                                mCONCEPTOS.Item("66").Total = 0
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

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capture-only concept 68. It has no fallback calculation.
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

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capture-only concept 84. An uncaptured concept keeps its existing Total.
        Try

            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function


    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capture-only concept 85, same handling as 84.
        Try

            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capture-only concept 86, same handling as 84.
        Try

            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    '01-MARZO-2011
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes concept 51B as extra tax on aguinaldo (08A) and profit-sharing (31, 31A) items
        ' whose Reglamento is civil1986. Tax is first computed on a monthly base alone. Each
        ' item's annual amount is then converted to a monthly equivalent, tax is recomputed on
        ' base plus equivalent, and the extra tax per unit of equivalent is applied back to the
        ' full item. The item results are summed and floored at zero.
        Dim mei As Double
        Dim nperc As Double
        Dim nisr As Double
        Dim impcorto As New CLS_IMPUESTOS
        ' The same cc86 instance serves all three items. Its ISPT is read right after each call,
        ' so that read must stay directly after its own calculation call.
        Dim cc86 As New CLS_IMPUESTOS
        Dim cc79 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim dias_bimestre As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Despite the name, this is a monthly amount: the daily salary times 30. Example:
                ' 300 × 30 = 9000.
                Dim DiasMes As Double = mTRABAJADOR.SueldoDiario * 30
                Dim dif_cc86 As Double = 0
                Dim dif_cc79 As Double = 0

                '*********************************************************************************************************
                '3. Determina si el trabajador tuvo mayor ISR calculado, ya que se trabajó en el bimestre anterior de 2
                impcorto.CalculoReglamento113SinSubsEmp_(DiasMes)
                '*********************************************************************************************************
                If .Item("51B").Capturado Then
                    ' This tax computation runs before the capture check, but a captured Cap1
                    ' still fully replaces the calculated result.
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    ' The aguinaldo result goes to dif_cc79, while the two profit-sharing items
                    ' accumulate into dif_cc86. Only the sum of both is stored.
                    If .Item("08A").Reglamento = TipoReglamento.civil1986 Then
                        '************************************************************************************************
                        '2. Se calcula los meses equivalentes del aguinaldo, ya que como fue complemento que no coincidió
                        '   con los pagos de nomina, se busca calcularlo como si fuera mensual.
                        nperc = .Item("08A").Total
                        ' Monthly equivalent of the annual amount. Example: 3650 / 365 × 30.4 =
                        ' 304.
                        mei = (nperc / 365) * 30.4

                        '************************************************************************************************
                        '4. Se crea la percepción que incluye los meses equivalentes del aguinaldo, para que a la vez calcule
                        '   el ISR que se debio haber generado primero ya que no se pago en el momento que se calculo
                        cc86.CalculoReglamento113SinSubsEmp_(DiasMes + mei)

                        '************************************************************************************************
                        '5. Se revisan las efectos del ISR calculado en cuanto a meses equivalentes, se compara el ISR que se pagó
                        '   contra el ISR que debio haber pagó y se determina la diferencia
                        nisr = cc86.ISPT - impcorto.ISPT

                        'dif sdi menos dif iscorrecto
                        '************************************************************************************************
                        '6. Se aplica la proporcion del ISR a los meses equivalentes del aguinaldo y se calcula el ISR correcto.
                        If mei <> 0 Then
                            ' mei is reused to hold the extra tax per unit of equivalent. Example:
                            ' if tax on 9304 exceeds tax on 9000 by 60, the rate is 60 / 304 ≈
                            ' 0.1974, and the charge is 3650 × 0.1974 ≈ 720.4. The zero check
                            ' keeps a zero item from dividing by zero.
                            mei = nisr / mei
                            dif_cc79 = nperc * mei
                        Else
                            dif_cc79 = 0
                        End If

                    Else
                        dif_cc79 = 0
                    End If

                    ' Profit-sharing concept 31 is reduced by its exempt part EX31 before
                    ' conversion, so only the taxable portion is used.
                    If .Item("31").Reglamento = TipoReglamento.civil1986 Then

                        '   ******************************** REPARTO NUEVO 07-FEBRERO-2008
                        '************************************************************************************************
                        '2. Se calcula los meses equivalentes del Reparto, ya que como fue complemento que no coincidió
                        '   con los pagos de nomina, se busca calcularlo como si fuera mensual.
                        nperc = .Item("31").Total - .Item("EX31").Total 'Descartar el exento del complemento
                        mei = (nperc / 365) * 30.4

                        '************************************************************************************************
                        '4. Se crea la percepción que incluye los meses equivalentes del Reparto, para que a la vez calcule
                        '   el ISR que se debio haber generado primero ya que no se pago en el momento que se calculo
                        cc86.CalculoReglamento113SinSubsEmp_(DiasMes + mei)

                        '************************************************************************************************
                        '5. Se revisan las efectos del ISR calculado en cuanto a meses equivalentes, se compara el ISR que se pagó
                        '   contra el ISR que debio haber pagó y se determina la diferencia
                        nisr = cc86.ISPT - impcorto.ISPT
                        'dif sdi menos dif iscorrecto
                        '************************************************************************************************
                        '6. Se aplica la proporcion del ISR a los meses equivalentes del Reparto y se calcula el ISR correcto.
                        If mei <> 0 Then
                            mei = nisr / mei
                            ' Added rather than assigned, so concept 31A's result can be summed
                            ' onto this one.
                            dif_cc86 += nperc * mei
                        Else
                            dif_cc86 += 0
                        End If
                    Else
                        dif_cc86 += 0
                    End If
                    '   ******************************** REPARTO NUEVO 07-FEBRERO-2008

                    If .Item("31A").Reglamento = TipoReglamento.civil1986 Then

                        '   ******************************** REPARTO NUEVO 07-FEBRERO-2008
                        '************************************************************************************************
                        '2. Se calcula los meses equivalentes del Reparto, ya que como fue complemento que no coincidió
                        '   con los pagos de nomina, se busca calcularlo como si fuera mensual.
                        nperc = .Item("31A").Total
                        ' Concept 31A is used in full, with no exempt portion subtracted.
                        mei = (nperc / 365) * 30.4

                        '************************************************************************************************
                        '4. Se crea la percepción que incluye los meses equivalentes del Reparto, para que a la vez calcule
                        '   el ISR que se debio haber generado primero ya que no se pago en el momento que se calculo
                        cc86.CalculoReglamento113SinSubsEmp_(DiasMes + mei)

                        '************************************************************************************************
                        '5. Se revisan las efectos del ISR calculado en cuanto a meses equivalentes, se compara el ISR que se pagó
                        '   contra el ISR que debio haber pagó y se determina la diferencia
                        nisr = cc86.ISPT - impcorto.ISPT
                        'dif sdi menos dif iscorrecto
                        '************************************************************************************************
                        '6. Se aplica la proporcion del ISR a los meses equivalentes del Reparto y se calcula el ISR correcto.
                        If mei <> 0 Then
                            mei = nisr / mei
                            dif_cc86 += nperc * mei
                        Else
                            dif_cc86 += 0
                        End If
                    Else
                        dif_cc86 += 0
                    End If
                    '   ******************************** REPARTO NUEVO 07-FEBRERO-2008

                    .Item("51B").Total = dif_cc86 + dif_cc79
                    ' A negative combined difference is replaced with zero, so 51B never reduces
                    ' other deductions.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    '19 junio 2020 reglamento 79 para todos los que se les paga PTU
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes concept 51C by applying an effective tax rate to the PGR3 total. The rate is
        ' ISPT divided by a monthly salary, built from the daily salary times the days in the
        ' period's starting month. Example: 300 × 31 = 9300; if ISPT were 900, the rate is ≈
        ' 0.0968, and a PGR3 of 5000 gives ≈ 484. A captured Cap1 replaces the computation.
        Dim mdias_mes As Integer
        Dim SuDiario As Double
        Dim n_328 As Double = 0
        Dim elimp As Double
        Dim impcorto As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS.Item("51C")
                If .Capturado Then
                    .Total = .Cap1
                Else

                    ' Unlike d_51x, which uses a flat 30 days, this uses the actual days of the
                    ' calendar month, so February and 31-day months give different bases.
                    mdias_mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SuDiario = mTRABAJADOR.SueldoDiario * mdias_mes
                    impcorto.CalculoReglamento113_(SuDiario)
                    ' With a zero daily salary, n_328 stays at 0 and the concept ends at 0 instead
                    ' of dividing by zero.
                    If SuDiario <> 0 Then n_328 = impcorto.ISPT / SuDiario
                    elimp = mCONCEPTOS.Item("PGR3").Total * n_328
                    .Total = elimp
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    '17/10/2016
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capture-only day count for concept DAGU. Without a capture, Total is left as it was.
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capture-only day count for concept DPTU, same handling as DAGU.
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absence days for concept DIASF. It counts the worker's gdtFALTAS rows of tipo F
    ''' inside a date window. Nothing is computed unless PagoVigencia is "NO", in which case an
    ''' uncaptured concept keeps its Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'dias faltas
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dfa As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim lColl As String
                                Dim re_fini As Date
                                Dim re_ffin As Date
                                ' Setting "A" counts absences over the period's cut-off window.
                                ' Any other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    re_fini = mPERIODO.FechaCorteInicial
                                    re_ffin = mPERIODO.FechaCorteFinal
                                Else
                                    re_fini = mPERIODO.FechaInicial
                                    re_ffin = mPERIODO.FechaFinal
                                End If

                                'Ajuste Baja 03-JUNIO-2014
                                If mTRABAJADOR.FechaUltimoMov >= re_fini And mTRABAJADOR.FechaUltimoMov <= re_ffin Then
                                    re_fini = mTRABAJADOR.FechaUltimoMov
                                End If
                                lColl = "(cve146='" & Trim(mTRABAJADOR.Clave) & "') and (fha194>='" & Format(re_fini, "dd/MM/yyyy") & "' and fha194<='" & Format(re_ffin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row counts as one day, and both window ends are
                                ' inclusive.
                                dfa = gdtFALTAS.Select(lColl).Length
                                'TOPE DE 6 FALTAS
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dfa > 6 Then
                                    dfa = 6
                                End If
                                ' The count is also written into Cap1, so anything reading Cap1
                                ' afterwards sees the computed number rather than a capture.
                                mCONCEPTOS.Item("DIASF").Cap1 = dfa
                                mCONCEPTOS.Item("DIASF").Total = dfa

                            End If
                        End If

                    End With 'mperiodo
                End With 'mconceptos
            End With 'mtrabajador
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave days for concept DPXP. It uses the same window rules as DIASF, including the
    ''' last-movement adjustment, but counts gdtAUSENTISMOSc rows of tipo PP. Unlike DIASF, it is
    ''' not gated by PagoVigencia and has no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dfa As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim lColl As String
                            Dim re_fini As Date
                            Dim re_ffin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                re_fini = mPERIODO.FechaCorteInicial
                                re_ffin = mPERIODO.FechaCorteFinal
                            Else
                                re_fini = mPERIODO.FechaInicial
                                re_ffin = mPERIODO.FechaFinal
                            End If

                            'Ajuste Baja 03-JUNIO-2014
                            If mTRABAJADOR.FechaUltimoMov >= re_fini And mTRABAJADOR.FechaUltimoMov <= re_ffin Then
                                re_fini = mTRABAJADOR.FechaUltimoMov
                            End If
                            lColl = "(cve146='" & Trim(mTRABAJADOR.Clave) & "') and (fha194>='" & Format(re_fini, "dd/MM/yyyy") & "' and fha194<='" & Format(re_ffin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            dfa = gdtAUSENTISMOSc.Select(lColl).Length

                            ' As with DIASF, the computed count is mirrored into Cap1 as well as
                            ' Total.
                            mCONCEPTOS.Item("DPXP").Cap1 = dfa
                            mCONCEPTOS.Item("DPXP").Total = dfa


                        End If

                    End With 'mperiodo
                End With 'mconceptos
            End With 'mtrabajador
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

End Class
