' Computes payroll deduction concepts, plus two day-count concepts, for one worker and one period,
' writing each result into the Total of a string-keyed entry in mCONCEPTOS. Most methods follow
' one pattern: when the concept is marked Capturado, the captured value (Cap1, or the first
' non-zero of Cap1 to Cap3) becomes Total; otherwise Total is derived from other concepts, worker
' and period data, gPARAMS02 settings or the global DataTables. Several results read totals set
' elsewhere, so order matters: 51B and 51C must exist before 55, 42 before 54, and 56 before 66.
' Any exception is caught per method and shown in a message box, and the concept keeps whatever
' value it had reached.
Imports System.Windows.Forms

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Only a captured amount reaches Total; without a capture Total keeps its prior value. Exento
    ''' and Gravado are zeroed in both cases, so this concept never carries a taxable or exempt
    ''' split.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("53A").Capturado = True Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            ' Every method here reports errors this way, prefixing the message with its own name,
            ' and the run carries on with the next call.
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 54 and 54A together, so both concepts always hold the same amount after this runs.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim IdClave As String = "54"
            With mCONCEPTOS
                If .Item(IdClave).Capturado = True Then
                    ' A capture with Cap1 zero leaves both totals as they were instead of zeroing
                    ' them.
                    If .Item(IdClave).Cap1 <> 0 Then
                        .Item(IdClave).Total = .Item(IdClave).Cap1
                        .Item("54A").Total = .Item(IdClave).Cap1
                    End If
                Else
                    ' Without a capture the amount mirrors concept 42, which must already be
                    ' computed for this period.
                    .Item(IdClave).Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' Payroll type 6 overrides the copied value after the fact, so 54 and 54A end
                    ' at zero for that type.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item(IdClave).Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("55").Capturado = True Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' Adds the totals of 51, 51B and 51C; 51B and 51C come from
                    ' d_51x_REGLAMENTO_86_PTU_ and d_51xx_REGLAMENTO_79_, so those must run first
                    ' or stale values are summed.
                    Dim percepciones As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    mTRABAJADOR.LoadKardexBasico()
                    ' The shared calculation receives the PERC total, the summed 51 amounts, 51A,
                    ' 52 and NOGR, with zeros in the six positions between them.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, percepciones, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Salario_minimo, Factor_Calculo, Sbc, CreditoPorcentaje, Dias_Mes, Cred As Double
        Dim XdefaultCreditoPorcento As Double = 0

        Try
            Dim Periodo = mPERIODO
            Dim trabajador = mTRABAJADOR
            ' Calendar days in the month of the period's start date; type 2 credits divide by
            ' this, so a February period in a non-leap year uses 28.
            Dias_Mes = DateTime.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month)
            Dim Sqr As String
            Dim aRows As DataRow()
            Dim Faltas As Integer
            Dim TdiasPagados = 0
            ' One extra paid day is granted only when all five conditions hold: a 31-day month, a
            ' category starting with Q or M, a month-end period, worker category C and the
            ' PagoConfianza setting. It is added only in the non-proportional branch.
            If (Dias_Mes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True) Then
                TdiasPagados = 1
            End If
            With mCONCEPTOS.Item("56")
                ' A captured value uses the first non-zero of Cap1, Cap2 and Cap3, and a capture
                ' with all three zero yields zero.
                If .Capturado = True Then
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
                    ' Movement type 1 forces zero. Credit types outside 1 to 4 leave Total
                    ' unchanged.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4) Then
                            If mTRABAJADOR.InfonavitProporcional = True Then

                                ' Proportional mode starts from the worker's stored day count and
                                ' subtracts one day for each absence row and each incapacity row
                                ' dated from the credit start through the period end. Example: 15
                                ' days, two absences and one incapacity give 12; the result is
                                ' floored at zero.
                                Factor_Calculo = mTRABAJADOR.DiasCalculoInfonavit

                                ' The filter is a DataTable.Select expression; apostrophes in the
                                ' key are doubled so they stay inside the string literal, and
                                ' dates are written as dd/MM/yyyy text.
                                Sqr = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                aRows = gdtFALTAS.Select(Sqr)
                                Faltas = aRows.Length

                                Sqr = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                aRows = gdtINCAPACIDADES.Select(Sqr)
                                Faltas = Faltas + aRows.Length
                                Factor_Calculo = Factor_Calculo - Faltas
                                If Factor_Calculo <= 0 Then
                                    Factor_Calculo = 0
                                End If
                            Else
                                ' Non-proportional mode counts the days from the DNOM, DVAC,
                                ' DIASC, DPEND and SEPD concepts, which must already hold this
                                ' period's values.
                                Factor_Calculo = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                Factor_Calculo = Factor_Calculo + TdiasPagados
                            End If

                            ' Types 1 and 4 discount a percentage of the integrated daily salary.
                            ' For credits granted on or before the literal cutoff, the percentage
                            ' is looked up by salary band; later credits use ValorCredito
                            ' directly.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                If mTRABAJADOR.FechaOtorgamiento <= #1/30/1998# Then

                                    Salario_minimo = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Expresses the integrated salary as a multiple of the UMA or
                                    ' of the minimum wage, depending on the concept's AplicaUma
                                    ' flag.
                                    Sbc = mTRABAJADOR.SueldoIntegrado / Salario_minimo

                                    ' Picks the band whose lower limit is strictly below and whose
                                    ' upper limit is at or above that multiple. ValorCredito 20,
                                    ' 25 or 30 selects the matching column; any other value is
                                    ' used as the percentage itself. With no matching band the
                                    ' percentage stays 0, so Total becomes 0.
                                    Dim DescuentosInfonavit = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Sbc & " AND Rango_superior >= " & Sbc)
                                    If DescuentosInfonavit.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            XdefaultCreditoPorcento = DescuentosInfonavit(0).Item("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            XdefaultCreditoPorcento = DescuentosInfonavit(0).Item("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            XdefaultCreditoPorcento = DescuentosInfonavit(0).Item("30%")
                                        Else
                                            XdefaultCreditoPorcento = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    XdefaultCreditoPorcento = mTRABAJADOR.ValorCredito
                                End If

                                ' Percentage of salary times days. Example: 20 percent, integrated
                                ' salary 500 and 15 days give 20 × 7500 / 100 = 1500.
                                .Total = (XdefaultCreditoPorcento * (mTRABAJADOR.SueldoIntegrado * Factor_Calculo)) / 100
                                Cred = mTRABAJADOR.SueldoIntegrado * (XdefaultCreditoPorcento / 100)
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 prorates a fixed monthly amount by calendar days.
                                ' Example: 1500 in a 30-day month over 15 days gives 750.
                                .Total = (mTRABAJADOR.ValorCredito / Dias_Mes) * Factor_Calculo

                                Cred = (mTRABAJADOR.ValorCredito / 30)

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then ' Aqui va valorcredito * salariominimo
                                Salario_minimo = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Type 3 takes ValorCredito times the daily base, doubles it as a
                                ' two-month amount, spreads it over the period's Dias_Bim and
                                ' multiplies by the days. Example: base 100, ValorCredito 25,
                                ' Dias_Bim 60 and 15 days give 5000 / 60 × 15 = 1250.
                                .Total = ((Salario_minimo * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * Factor_Calculo

                                Cred = (Salario_minimo * mTRABAJADOR.ValorCredito / 30)
                            End If
                        End If
                    Else
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not checked. The first non-zero of Cap1 to Cap3 wins, and when all three are
    ''' zero Total keeps its prior value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' <summary>
    ''' A captured Cap1 wins; otherwise the flat union fee from gPARAMS02 applies to every worker
    ''' this runs for.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Salario_minimo As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset first, so without a capture the result is zero.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Salario_minimo As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    ' Cap1 is taken as an amount and wins; Cap2 is taken as a count priced at
                    ' gPARAMS02.Alimentos. Example: 10 meals at 25 give 250.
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
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the plain copy methods, Total is zeroed first, so a missing capture yields zero and
    ''' no older value survives.
    ''' </summary>
    Function d_60_COSTO_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60").Total = 0
                If .Item("60").Capturado = True Then
                    .Item("60").Total = .Item("60").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_COSTO_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 wins; otherwise the life insurance amount configured in gPARAMS02 is
    ''' charged.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capturado is not checked. Cap1 counts days priced at the daily wage and Cap2 adds a fixed
    ''' amount. Example: wage 300, 2 days and 100 give 700.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Only a capture sets Total; otherwise the previous value stays.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Only a capture sets Total; otherwise the previous value stays.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' The insurance is charged only while concept 56 is non-zero, so d_56_CreditoInfonavit must
    ''' run before this.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CHECAR_PERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    'checar con cargos al infonavit para saber si se descuenta la poliza
                    If .Item("66").Capturado = True Then
                        ' A captured value uses the first non-zero of Cap1 to Cap3; when all three
                        ' are zero the final branch copies Cap1, which is then zero.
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
                        ' Spreads the policy amount over the two-month period until the
                        ' accumulated charge reaches it. Before the last period each period pays
                        ' an equal share; the last period pays only the remainder. Example: policy
                        ' 30 over 4 periods charges 7.5 each, and if only 15 has accumulated by
                        ' the last period, that period charges 15.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If CHECAR_PERIODO.IsBimestreFin Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / CHECAR_PERIODO.PeriodosBimestre
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a capture sets Total; otherwise the previous value stays.
    ''' </summary>
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Only a capture sets Total; otherwise the previous value stays.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado = True Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a capture sets Total; otherwise the previous value stays.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Only a capture sets Total; otherwise the previous value stays.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Only a capture sets Total; otherwise the previous value stays.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Builds 51B as the tax on amounts marked Reglamento 86 in concepts 08A, 31 (net of EX31) and
    ''' 31A. Each amount is scaled to a monthly increment, added to a monthly wage, and its marginal
    ''' tax rate is applied to the whole amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ISR86, ISR_aumento, Sd113, Sd113con86, ImpuestosIndiv86, NewISPTdif As Double
        Dim SueldoDif86, Sdia113con86 As Double
        Dim ISR86Total, IsrPTU86, FactorISR86 As Double
        Dim oImpuestosIndividual As New CLS_IMPUESTOS
        Dim oImpuestos_Indiv_con_PTUPAGADO As New CLS_IMPUESTOS
        Dim oImpuestosIndividual_con86 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                Dim Dias_Mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly wage here always uses 30 days, unlike d_51xx_REGLAMENTO_79_, which
                ' uses the calendar days of the month.
                Dim SueldoDiarioMes As Double = mTRABAJADOR.SueldoDiario * 30
                ISR86Total = 0
                IsrPTU86 = 0

                ' Baseline tax on the monthly wage alone; each concept's marginal rate is measured
                ' against this figure.
                oImpuestosIndividual.CalculoReglamento113SinSubsEmp_(SueldoDiarioMes)

                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        ISR86 = .Item("08A").Total
                        ' Turns the amount into a monthly share, amount / 365 × 30.4. Example:
                        ' 3650 gives 304; if the tax rises by 30.4, the factor is 0.1 and the tax
                        ' on the amount is 365.
                        ISR_aumento = ISR86 / 365 * 30.4
                        Sd113con86 = SueldoDiarioMes + ISR_aumento
                        ' The same tax object is reused for all three concepts, and each ISPT is
                        ' read right after its own recalculation.
                        oImpuestos_Indiv_con_PTUPAGADO.CalculoReglamento113SinSubsEmp_(Sd113con86)
                        NewISPTdif = oImpuestos_Indiv_con_PTUPAGADO.ISPT - oImpuestosIndividual.ISPT

                        ' A zero amount gives a zero increment, so the division is skipped and
                        ' that concept adds nothing.
                        If ISR_aumento <> 0 Then
                            FactorISR86 = (NewISPTdif / ISR_aumento)
                            IsrPTU86 = ISR86 * FactorISR86
                        Else
                            IsrPTU86 = 0
                        End If
                    Else
                        IsrPTU86 = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' For concept 31 only the part above its exempt total EX31 is taxed.
                        ISR86 = (.Item("31").Total - .Item("EX31").Total)
                        ISR_aumento = ISR86 / 365 * 30.4
                        Sd113con86 = SueldoDiarioMes + ISR_aumento
                        oImpuestos_Indiv_con_PTUPAGADO.CalculoReglamento113SinSubsEmp_(Sd113con86)
                        NewISPTdif = oImpuestos_Indiv_con_PTUPAGADO.ISPT - oImpuestosIndividual.ISPT

                        If ISR_aumento <> 0 Then
                            FactorISR86 = (NewISPTdif / ISR_aumento)
                            ISR86Total = ISR86Total + ISR86 * FactorISR86
                        Else
                            ISR86Total = ISR86Total + 0
                        End If
                    Else
                        ISR86Total = ISR86Total + 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        ISR86 = (.Item("31A").Total)
                        ISR_aumento = ISR86 / 365 * 30.4
                        Sd113con86 = SueldoDiarioMes + ISR_aumento
                        oImpuestos_Indiv_con_PTUPAGADO.CalculoReglamento113SinSubsEmp_(Sd113con86)
                        NewISPTdif = oImpuestos_Indiv_con_PTUPAGADO.ISPT - oImpuestosIndividual.ISPT

                        If ISR_aumento <> 0 Then
                            FactorISR86 = (NewISPTdif / ISR_aumento)
                            ISR86Total = ISR86Total + ISR86 * FactorISR86
                        Else
                            ISR86Total = ISR86Total + 0
                        End If
                    Else
                        ISR86Total = ISR86Total + 0
                    End If

                    ' The 08A result is kept apart and added at the end; a negative sum from tax
                    ' differences is clamped to zero.
                    .Item("51B").Total = ISR86Total + IsrPTU86
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured value or, without a capture, from the worker's effective tax rate
    ''' applied to the PGR3 total.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Pct79, sueldodia79, cp79 As Double
        Pct79 = 0
        Dim _impuestos As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS.Item("51C")
                If .Capturado = True Then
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
                    Dim Dias_Mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' The monthly wage uses the calendar days of the period's start month.
                    sueldodia79 = mTRABAJADOR.SueldoDiario * Dias_Mes
                    'Calculo PTU reglamento 79
                    _impuestos.CalculoReglamento113_(sueldodia79)
                    ' Effective rate, tax over wage. Example: daily wage 200 in a 31-day month
                    ' gives 6200; a tax of 620 means 10 percent, so a PGR3 total of 5000 yields
                    ' 500.
                    Pct79 = _impuestos.ISPT / sueldodia79
                    cp79 = mCONCEPTOS.Item("PGR3").Total * Pct79
                    .Total = cp79
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured days are copied into Total; otherwise Total keeps its prior value.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured days are copied into Total; otherwise Total keeps its prior value.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

End Class
