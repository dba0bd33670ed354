' Computes payroll deductions and day-count concepts for one worker and period. Each method writes
' its result into the Total of an item in the concept collection, keyed by concept code, and
' returns nothing itself. Most methods follow one pattern: a Capturado item takes its captured
' Cap1 (or Cap2) as Total; otherwise Total comes from the worker, the period, the global
' parameters in gPARAMS02 and totals of other concepts. Those cross-references fix the call order:
' 51B and 51C feed 55, 56 gates 66, and 42, DVIG, DVAC and SEPD feed 54. Each method catches its
' own exceptions and shows the message, so a failing concept keeps its prior Total and the run
' goes on.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CAPA_NEGOCIOS

Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills the savings-fund concepts 54 and 54A. A captured amount goes into both. Otherwise 54
    ''' mirrors concept 42, and 54A is a 5% share of the daily wage over the days counted from DVIG,
    ''' DVAC and SEPD.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' A captured Cap1 overrides the formula for both 54 and 54A, and the
                        ' exclusion lists are never checked.
                        If mCONCEPTOS.Item("54").Capturado = True Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        Else
                            ' The key is wrapped in commas before the search, so a list entry only
                            ' matches when commas delimit it on both sides; for example ",D1,D2,"
                            ' matches D1. A match jumps to Salida, which leaves 54 and 54A
                            ' untouched rather than zeroed.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & .ClaveDepartamento.Trim & ",") Then GoTo Salida
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & .ClavePuesto.Trim & ",") Then GoTo Salida

                            Dim lastante As Double = CDbl(IIf(mCONCEPTOS.Item("54").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30.4 * 10.0 * 0.13 / 2

                            Dim diasincap As Integer
                            Dim diastrab As Double = mPERIODO.Dias

                            ' The three totals must already be computed. Assigning their Double
                            ' sum to an Integer rounds it to a whole number of days.
                            diasincap = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                            ' Worked example: a daily wage of 300 over 15 days gives 300 × 15 ×
                            ' 0.05 = 225.
                            Dim ordinario As Double = .SueldoDiario * diasincap * 0.05
                            ' Concept 42 must be calculated before this method runs, or 54 copies
                            ' a stale value.
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                            ' 54A is paid only when 42 is positive; otherwise it is forced to 0.
                            If mCONCEPTOS.Item("42").Total > 0 Then
                                mCONCEPTOS.Item("54A").Total = ordinario
                            Else
                                mCONCEPTOS.Item("54A").Total = 0
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
' The label sits after End Try so that the exclusion GoTo skips all remaining work.
Salida:
    End Function


    ''' <summary>
    ''' Computes alimony deduction 55 through CLS_CONCEPTO.CalculaPensionAlimenticia, unless an
    ''' amount was captured.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado = True Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' The base adds the tax concepts 51, 51B and 51C. 51B and 51C are
                            ' produced by d_51x_REGLAMENTO_86_PTU_ and d_51xx_REGLAMENTO_79_
                            ' below, so those must run first.
                            Dim Base As Double = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' The worker's kardex data is loaded before the alimony calculation,
                            ' which receives only keys and amounts.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Passes PERC, the base, 51A, 52 and NOGR, with six fixed zero amounts
                            ' in between.
                            mCONCEPTOS.Item("55").Total = _
                                CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, _
                                    mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, Base, mCONCEPTOS.Item("51A").Total, _
                                    mCONCEPTOS.Item("52").Total, 0D, 0D, 0D, 0D, 0D, 0D, mCONCEPTOS.Item("NOGR").Total)

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the Infonavit credit deduction 56 from the worker's credit type. Type 1 and 4
    ''' credits use a percentage of integrated wage, type 2 a fixed monthly amount spread over the
    ''' month's days, and type 3 an amount multiplied by the UMA or the minimum wage and spread over
    ''' the bimester. Each is multiplied by the days counted for the credit.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim porcentaje_incremento As Double = 0
        Try
            Dim mCONCEP As CLS_CONCEPTO
            Dim mPER As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADORc
            Dim ValorUma As Double
            mPER = mPERIODO
            mTRAB = mTRABAJADOR

            ' The calendar length of the month where the period starts, from 28 to 31, divides the
            ' type 2 amount.
            Dim num_mes As Double = DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)
            Dim titSql As String
            Dim dtrRows() As DataRow
            Dim num_faltas As Double = 0
            Dim num_ausencias As Integer
            Dim pagoConfGocc As Integer = 0
            Dim UMAxSueldo As Double
            ' In a 31-day month, on the closing period of a fortnightly or monthly payroll
            ' (category starting with Q or M), a confianza worker gets one extra deductible day
            ' when the PagoConfianza parameter is set. VB And evaluates every operand.
            If num_mes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                pagoConfGocc = 1
            End If

            mCONCEP = mCONCEPTOS.Item("56")
            If mCONCEP.Capturado = True Then
                mCONCEP.Total = mCONCEP.Cap1
            Else
                ' A worker whose Infonavit movement type is 1 pays 0. A credit type outside 1–4
                ' leaves Total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Proportional mode starts from the worker's own day count and subtracts
                        ' each absence and incapacity recorded between the credit start and the
                        ' period end.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            num_faltas = mTRABAJADOR.DiasCalculoInfonavit
                            titSql = "" & _
                          "(" & _
                          "cve146='" & mTRAB.Clave.Trim.Replace("'", "''") & "') " & _
                          "and (fha194>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') " & _
                          "and (tipo IN ('F','O','P','R','S'))"
                            ' Each matching row in the absences table counts as one day. Only the
                            ' types listed in the filter are counted, and quotes in the worker key
                            ' are doubled so the Select filter stays valid.
                            dtrRows = MOD_TABLAS.gdtFALTAS.Select(titSql)
                            num_ausencias = dtrRows.Length
                            titSql = "" & _
                          "(" & _
                          "CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim.Replace("'", "''") & "') " & _
                          "and (FECHA>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') " & _
                          "and (tipo in ('I','M','T'))"
                            ' Incapacity rows of types I, M and T over the same date range are
                            ' added to the absence count.
                            dtrRows = MOD_TABLAS.gdtINCAPACIDADES.Select(titSql)
                            num_ausencias += dtrRows.Length

                            ' Example: 30 credit days with 4 absence rows leaves 26. More absences
                            ' than days clamps to 0, so the deduction becomes 0.
                            num_faltas = num_faltas - num_ausencias
                            If num_faltas <= 0 Then num_faltas = 0
                        Else

                            ' Non-proportional mode adds up this period's paid-day concepts, so
                            ' all five must be computed before 56.
                            num_faltas = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            num_faltas += pagoConfGocc
                        End If

                        ' Type 1 and 4 credits are percentage-based. The percentage either comes
                        ' from the discount table or is ValorCredito itself.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before the cutoff date read their percentage
                            ' from the discount table, by the wage expressed in multiples of the
                            ' UMA or minimum wage. Later credits use ValorCredito directly.
                            If mTRAB.FechaOtorgamiento <= "30/1/1998" Then
                                ValorUma = CDbl(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                                ' Example: an integrated wage of 500 against a daily UMA of 100
                                ' gives 5, which then selects the table row.
                                UMAxSueldo = mTRAB.SueldoIntegrado / ValorUma
                                'BUSCAMOS EL DESCUENTO
                                Dim drDescuentos() As DataRow =
                                    MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & UMAxSueldo & " AND Rango_superior >= " & UMAxSueldo)
                                ' The range test excludes the lower bound and includes the upper
                                ' one. If no row matches, the percentage stays 0, and so does the
                                ' deduction.
                                If drDescuentos.Length > 0 Then
                                    ' A credit value of 20, 25 or 30 picks the matching column;
                                    ' any other value is used as the percentage itself.
                                    If mTRAB.ValorCredito = 20 Then
                                        porcentaje_incremento = CDbl(drDescuentos(0)("20%"))
                                    ElseIf mTRAB.ValorCredito = 25 Then
                                        porcentaje_incremento = CDbl(drDescuentos(0)("25%"))
                                    ElseIf mTRAB.ValorCredito = 30 Then
                                        porcentaje_incremento = CDbl(drDescuentos(0)("30%"))
                                    Else
                                        porcentaje_incremento = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcentaje_incremento = mTRABAJADOR.ValorCredito
                            End If

                            ' Example: 20% of an integrated wage of 500 over 15 days gives 20 ×
                            ' 500 × 15 / 100 = 1500.
                            mCONCEP.Total = porcentaje_incremento * (mTRABAJADOR.SueldoIntegrado * num_faltas) / 100 ' y se paguen en bruto
                            Dim porcentaje As Double = mTRABAJADOR.SueldoIntegrado
                            Dim porcentaje2 As Double = porcentaje_incremento / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Example: a monthly amount of 3100 in a 31-day month over 15 days
                            ' gives 3100 / 31 × 15 = 1500.
                            mCONCEP.Total = mTRAB.ValorCredito / num_mes * num_faltas

                            Dim ValPes30 As Double = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' FactorSubcidio only decides whether a type 3 total is set here. The
                            ' total that stands is the one computed from the UMA or minimum wage
                            ' below. With no factor, Total is not assigned.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim ImpCredInfonavitSubsidFiscal As Double
                                ImpCredInfonavitSubsidFiscal = gPARAMS02.FactorSubcidio
                                mCONCEP.Total = ImpCredInfonavitSubsidFiscal * mTRAB.ValorCredito * 2 / mPER.Dias_Bim * num_faltas
                                Dim ValPes30 As Double = ImpCredInfonavitSubsidFiscal * mTRABAJADOR.ValorCredito / 30

                                ValorUma = CDbl(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                ' Example: a value of 100 times 20 credit units times 2, over 61
                                ' bimester days, for 15 days gives 4000 / 61 × 15 ≈ 983.61.
                                mCONCEP.Total = (ValorUma) * mTRAB.ValorCredito * 2 / mPER.Dias_Bim * num_faltas
                            Else
                                Dim ValPesMes As Double = ValorUma * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If


                    End If
                Else
                    mCONCEP.Total = 0
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Adjustment 56A has no formula; it changes only when an amount is captured.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Capturado = True Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union dues 58 take the captured amount, or else the flat CuotaSindicalMonto parameter,
    ''' whatever the worker's category.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cafeteria deduction 59 is first reset to 0, so without a capture it ends at 0 instead of
    ''' keeping an earlier value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap1 as an amount takes priority. Otherwise Cap2 counts units priced at
                        ' the Alimentos parameter; for example, 10 × 25 = 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance 60A is reset, then filled from the capture or from a flat parameter chosen by
    ''' the worker's category.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado = True Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' Category S takes the union amount; every other category takes the
                        ' confianza amount.
                        If .CategoriaFactor = "S" Then
                            'tiene que pagar sindical
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance 61 changes only when captured. Cap1 is a number of days priced at the daily
    ''' wage, and Cap2 is a direct amount. Without a capture the previous Total stays.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            With mCONCEPTOS
                With mTRAB
                    If mCONCEP.Item("61").Capturado = True Then
                        ' Example: Cap1 of 3 with a daily wage of 400 deducts 1200. Cap2 applies
                        ' only when Cap1 is 0.
                        If mCONCEP.Item("61").Cap1 <> 0 Then
                            mCONCEP.Item("61").Total = mTRAB.SueldoDiario * mCONCEP.Item("61").Cap1
                        ElseIf mCONCEP.Item("61").Cap2 <> 0 Then
                            mCONCEP.Item("61").Total = mCONCEP.Item("61").Cap2
                        Else
                            mCONCEP.Item("61").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Car insurance 60B follows the same rule as 61: Cap1 counts days at the daily wage, Cap2 is
    ''' an amount, and without a capture Total is not touched.
    ''' </summary>
    Public Function d_60B_SEGURO_AUTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            With mCONCEPTOS
                With mTRAB
                    If mCONCEP.Item("60B").Capturado = True Then
                        If mCONCEP.Item("60B").Cap1 <> 0 Then
                            mCONCEP.Item("60B").Total = mTRAB.SueldoDiario * mCONCEP.Item("60B").Cap1
                        ElseIf mCONCEP.Item("60B").Cap2 <> 0 Then
                            mCONCEP.Item("60B").Total = mCONCEP.Item("60B").Cap2
                        Else
                            mCONCEP.Item("60B").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_60B_SEGURO_AUTO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund loan 62 is only ever set from a captured amount.
    ''' </summary>
    Public Function d_62_PRES_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("62").Capturado = True Then
                    .Item("62").Total = .Item("62").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_62_PRES_FONDO_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-bank loan 63 is only ever set from a captured amount.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 65 is only ever set from a captured amount.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance 66 spreads the yearly-collection policy amount over the bimester's
    ''' periods, and only for workers with an Infonavit deduction this period.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' Concept 56 must already be calculated. With no credit deduction, 66 is
                        ' forced to 0 even if an amount was captured.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("66").Capturado = True Then
                                mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                            Else
                                ' Inside With mANUALES, .Item reads concept 66 from the annual
                                ' collection. Once its bimonthly accumulation reaches the policy
                                ' amount, nothing more is charged.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        ' The last period of the bimester charges whatever is
                                        ' still owed. Example: policy 30 with 22.5 accumulated
                                        ' gives 7.5.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    Else
                                        ' Earlier periods charge an equal share. Example: policy
                                        ' 30 over 4 periods gives 7.5 each.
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
            System.Windows.Forms.MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction 68 is only ever set from a captured amount.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 84 is only ever set from a captured amount.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Realizar todos los calculos.
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 85 is only ever set from a captured amount.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Realizar todos los calculos.
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 86 is only ever set from a captured amount.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Realizar todos los calculos.
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B, the extra tax on the concepts marked Reglamento 86: 08A, the taxable part of
    ''' 31, and 31A. Each amount is turned into a monthly share, its marginal tax rate on top of a
    ''' 30-day salary is measured, and that rate is applied to the full amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Iactual As New CLS_IMPUESTOS
        Dim INuevo As New CLS_IMPUESTOS
        Dim ISalaF86 As New CLS_IMPUESTOS
        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            mCONCEPTO = mCONCEPTOS
            Dim num_mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim sueldo As Double
            ' A fixed 30-day month is used here, so num_mes does not affect the result.
            sueldo = mTRABAJADOR.SueldoDiario * 30
            Dim ImporteActual As Double
            Dim NuevoImporte As Double
            Dim ImpuestoActual As Double
            Dim totalActual As Double
            Dim totalNuevo As Double
            Dim FactorIsptMesActual As Double
            Dim FactorIspt As Double

            totalActual = 0
            ' The tax on the plain monthly salary is the baseline that every added share is
            ' compared against.
            Iactual.CalculoReglamento113SinSubsEmp_(sueldo)
            With mCONCEPTO
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else

                    '---BASE GRAVABLE DAGU----------------------------
                    If .Item("08A").Reglamento = 86 Then
                        ImporteActual = .Item("08A").Total
                        ' Example: an amount of 3650 gives 3650 / 365 × 30.4 = 304 as the monthly
                        ' share.
                        FactorIsptMesActual = ImporteActual / 365 * 30.4
                        NuevoImporte = sueldo + FactorIsptMesActual
                        INuevo.CalculoReglamento113SinSubsEmp_(NuevoImporte)
                        ' INuevo is recalculated before each difference is taken, so each concept
                        ' measures its own share against the same baseline.
                        ImpuestoActual = INuevo.ISPT - Iactual.ISPT
                        If FactorIsptMesActual <> 0 Then
                            ' Continuing the example, an extra tax of 30.4 on a share of 304 gives
                            ' a rate of 0.1, so 3650 × 0.1 = 365. A zero share skips the division
                            ' and counts as 0.
                            FactorIspt = ImpuestoActual / FactorIsptMesActual
                            totalActual = ImporteActual * FactorIspt
                        Else
                            totalActual = 0
                        End If

                    Else
                        totalActual = 0
                    End If

                    '---BASE GRAVABLE DPTU----------------------------
                    totalNuevo = 0
                    If .Item("31").Reglamento = 86 Then
                        ' Only the non-exempt part of 31 is taxed, so EX31 must be calculated
                        ' first.
                        ImporteActual = .Item("31").Total - .Item("EX31").Total
                        FactorIsptMesActual = ImporteActual / 365 * 30.4
                        NuevoImporte = sueldo + FactorIsptMesActual
                        INuevo.CalculoReglamento113SinSubsEmp_(NuevoImporte)
                        ImpuestoActual = INuevo.ISPT - Iactual.ISPT
                        If FactorIsptMesActual <> 0 Then
                            FactorIspt = ImpuestoActual / FactorIsptMesActual
                            totalNuevo = totalNuevo + (ImporteActual * FactorIspt)
                        Else
                            totalNuevo += 0
                        End If
                    Else
                        totalNuevo += 0
                    End If

                    '---BASE GRAVABLE DPTU EXTEMPORANEO----------------------------
                    If .Item("31A").Reglamento = 86 Then
                        ImporteActual = .Item("31A").Total
                        FactorIsptMesActual = ImporteActual / 365 * 30.4
                        NuevoImporte = sueldo + FactorIsptMesActual
                        INuevo.CalculoReglamento113SinSubsEmp_(NuevoImporte)
                        ImpuestoActual = INuevo.ISPT - Iactual.ISPT
                        If FactorIsptMesActual <> 0 Then
                            FactorIspt = ImpuestoActual / FactorIsptMesActual
                            totalNuevo = totalNuevo + (ImporteActual * FactorIspt)
                        Else
                            totalNuevo += 0
                        End If
                    Else
                        totalNuevo += 0
                    End If

                    ' The sum of all three parts is floored at 0 below.
                    .Item("51B").Total = totalNuevo + totalActual
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C by applying to PGR3 the effective tax rate of a full month's salary. Here the
    ''' month's real length is used, not 30 days.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim num_mes As Integer
        Dim sueldo As Double
        Dim FactorSP As Double = 0
        Dim Totsubsidio As Double
        Dim ISalarioFiscal As New CLS_IMPUESTOS
        Try
            Dim mCONCEP As CLS_CONCEPTO

            mCONCEP = mCONCEPTOS("51C")
            If mCONCEP.Capturado = True Then
                mCONCEP.Total = mCONCEP.Cap1
            Else
                num_mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Example: a daily wage of 100 in a 31-day month gives 3100.
                sueldo = mTRABAJADOR.SueldoDiario * num_mes
                ISalarioFiscal.CalculoReglamento113_(sueldo)
                ' The effective rate is the tax divided by that monthly salary. Example: a tax of
                ' 155 on 3100 gives 0.05.
                FactorSP = ISalarioFiscal.ISPT / sueldo
                ' Continuing the example, a PGR3 total of 2000 gives 100. PGR3 must be calculated
                ' before this method runs.
                Totsubsidio = mCONCEPTOS("PGR3").Total * FactorSP

                mCONCEP.Total = Totsubsidio

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The aguinaldo day count DAGU changes only when captured; otherwise it keeps its existing
    ''' Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The PTU day count DPTU changes only when captured; otherwise it keeps its existing Total.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

End Class
