' Computes payroll deduction concepts for one worker and one period. Each result goes into the
' Total of the matching item in the concept collection, and some methods also write Exento,
' Gravado or Cap2; the functions return no value of their own. Most methods follow one pattern:
' when the concept was captured by hand, the captured amount wins (Cap1, or the first nonzero of
' Cap1 to Cap3). Otherwise a rule based on worker data, period flags and the global parameters in
' gPARAMS02 fills the total. The housing-credit method reads day concepts such as DVIG and DFXV
' that must already hold their totals. d_66_SEGURO_VIVIENDA_ reads the total of concept 56, so it
' must run after d_56_CreditoInfonavit. Every method catches its own exceptions and shows them in
' a message box, leaving the totals as they stood when the failure happened.
#Region " IMPORTS "

Option Strict Off
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math

#End Region

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 56 either from manual capture or from the worker's credit type. Types 1 and 4
    ''' charge a percentage of the integrated salary for the days counted. Type 2 spreads a fixed
    ''' monthly amount over the bimonth's days. Type 3 applies a multiple of a daily reference wage.
    ''' A credit type outside 1 to 4 leaves the total exactly as it was.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim salarioIntegrado As Double
        Dim factor As Double
        Dim diasMes As Double
        Dim descuento As Double = 0
        Try
            'Datos del trabajador
            With mTRABAJADOR

                ' codigo modificado para hacer funcionar los descuentos d infonavit y por mes completo

                Dim factorPeriodo As Double
                Dim sqllin As String
                Dim rc As Integer
                Dim v() As DataRow
                'Total de dias del mes 
                diasMes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                With mCONCEPTOS.Item("56")
                    Dim al As Double
                    Dim diasInfo As Double

                    ' The period's day count caps the summed days in the non-proportional branch
                    ' below.
                    factorPeriodo = (mPERIODO.Dias)

                    ' With manual capture, the first nonzero of Cap1, Cap2 and Cap3 becomes the
                    ' total, and the total is zero when all three are zero.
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

                        ' A worker whose Tipo_mov_infonavit is 1 is charged nothing this period.
                        If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            .Total = 0
                        Else


                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                                ' In the proportional case, the days come from the worker's own
                                ' DiasCalculoInfonavit plus the DFXV concept total, not from the
                                ' period's day concepts.
                                If mTRABAJADOR.InfonavitProporcional = True Then
                                    'Dias proporcionales que tuvo Faltas, Incapa
                                    diasInfo = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total
                                    sqllin = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    v = MOD_TABLAS.gdtFALTAS.Select(sqllin)
                                    rc = v.Length
                                    sqllin = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    v = MOD_TABLAS.gdtINCAPACIDADES.Select(sqllin)
                                    rc += v.Length
                                    ' Negative day counts, for example when DFXV is larger and
                                    ' negative, are floored at zero so the charge can never become
                                    ' a refund.
                                    If diasInfo <= 0 Then diasInfo = 0
                                Else
                                    ' This adds the day concepts and then caps the sum at the
                                    ' period length. For example, DVIG 14 + DFXV 2 = 16 in a
                                    ' 15-day period gives 15 days.
                                    diasInfo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DIASZ").Total

                                    ''
                                    ''Septimos dias sin derecho se toma en cuenta 08/03/2019
                                    ''
                                    diasInfo = IIf(diasInfo > factorPeriodo, factorPeriodo, diasInfo)
                                End If
                                al = mTRABAJADOR.DiasTopeInfonavit
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    Dim factorDescuento As Double
                                    Dim ultimoSalor As Double
                                    Dim Rango() As DataRow
                                    'Descuento por salario.
                                    'Para Creditos del 1986 al 30 de enero del 1998
                                    If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                        Dim valorUma As Double 'salario minimo diario
                                        Dim Limite As Double
                                        ' The reference daily wage is the UMA when the concept is
                                        ' marked "SI" and the minimum wage otherwise.
                                        valorUma = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                        ' Expresses the integrated salary in multiples of the
                                        ' reference wage. For example, 500 / 100 gives 5.
                                        Limite = mTRABAJADOR.SueldoIntegrado / valorUma

                                        ' Matches the table row whose lower bound is strictly
                                        ' below the multiple and whose upper bound is at or above
                                        ' it. If no row matches, descuento stays 0 and the total
                                        ' comes out 0.
                                        Rango = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Limite & " AND Rango_superior >= " & Limite)
                                        If Rango.Length > 0 Then
                                            ' Credit values of 20, 25 or 30 select the table
                                            ' column of that name. Any other value is used
                                            ' directly as the percentage.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                descuento = Rango(0)("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                descuento = Rango(0)("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                descuento = Rango(0)("30%")
                                            Else
                                                descuento = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        ' Credits granted after the fixed cutoff date skip the
                                        ' table and use ValorCredito as the percentage.
                                        descuento = mTRABAJADOR.ValorCredito

                                    End If

                                    ' The charge is percentage × integrated salary × days / 100.
                                    ' For example, 25 × 300 × 7 / 100 = 525.
                                    .Total = descuento * (mTRABAJADOR.SueldoIntegrado * diasInfo) / 100
                                    salarioIntegrado = mTRABAJADOR.SueldoIntegrado
                                    factor = descuento / 100

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    Dim monto As Double
                                    Dim difDias As Double

                                    'Descuento por cuotas fijas en pesos.
                                    monto = mTRABAJADOR.ValorCredito
                                    ' When the credit starts inside this period, the days
                                    ' charged run from the start date to the period end.
                                    If mTRABAJADOR.FechaIniciaCredito >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIniciaCredito <= mPERIODO.FechaFinal Then
                                        ' When the credit starts inside the period, only the days
                                        ' from its start to the period end are charged. DateDiff
                                        ' counts day boundaries, so a start on the 10th with a
                                        ' period ending on the 15th gives 5 days, not 6.
                                        difDias = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal)
                                        diasInfo = difDias
                                    End If
                                    ' The monthly amount is doubled to a bimonthly amount and then
                                    ' prorated by day. For example, 1000 × 2 / 61 × 15 ≈ 491.80.
                                    .Total = ((monto * 2) / mPERIODO.Dias_Bim) * diasInfo

                                    salarioIntegrado = mTRABAJADOR.ValorCredito / 30
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                    'Descuento con factor de veces el SM
                                    If gPARAMS02.FactorSubcidio > 0 Then
                                        Dim fvsm As Double

                                        ' A positive FactorSubcidio parameter replaces the
                                        ' reference wage as the multiplier. Only when that
                                        ' parameter is zero or less does the UMA or minimum-wage
                                        ' choice below apply.
                                        fvsm = gPARAMS02.FactorSubcidio

                                        ' Multiplier × credit value gives a monthly amount, which
                                        ' is doubled for the bimonth and prorated by day. For
                                        ' example, 100 × 20 × 2 / 60 × 15 = 1000.
                                        .Total = fvsm * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * diasInfo
                                        salarioIntegrado = fvsm * mTRABAJADOR.ValorCredito / 30
                                    Else
                                        Dim sm As Double
                                        ' As in the percentage branch, "SI" in AplicaUma selects
                                        ' the UMA and anything else selects the minimum wage.
                                        sm = IIf(.AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        .Total = sm * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * diasInfo
                                        salarioIntegrado = sm * mTRABAJADOR.ValorCredito / 30
                                    End If
                                End If

                            End If
                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero of Cap1 to Cap3 into the total. When all three are zero, the total
    ''' is not reset and keeps any earlier value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Same capture rule as concept 56A. With no nonzero capture, the total is left untouched.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' A captured Cap1 becomes the total. Whatever the total ends up as, it is then reported
    ''' entirely as exempt, with nothing taxable.
    ''' </summary>
    Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without capture, the existing total is kept and only its exempt/taxable split is
                ' rewritten.
                If .Item("57A").Capturado Then
                    .Item("57A").Total = .Item("57A").Cap1
                End If
                .Item("57A").Exento = .Item("57A").Total
                .Item("57A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try
    End Function
    '----CUOTA SINDICAL---
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The total is reset first, so a worker who meets neither branch ends with zero rather
        ' than a stale amount.
        Try
            With mCONCEPTOS
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' The automatic fee is charged only in the period that closes the month and
                    ' only to workers whose CategoriaFactor is "S", so it is deducted at most once
                    ' a month.
                    If mPERIODO.IsMesFin AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    '*************************************************************************************
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Unlike 58 and 58B, this does not reset the total, so a worker outside both branches
        ' keeps the earlier value.
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' The inscription fee is charged to "S" workers only while their annual PERC
                    ' accumulation is still zero, which limits it to before any of those amounts
                    ' have accumulated in the year.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function
    '--------------------------------------------------------------

    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Only a manual capture can produce this deduction; otherwise it stays at zero after the
        ' reset.
        Try
            With mCONCEPTOS
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    .Item("58B").Total = .Item("58B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim x As Double


        Try
            With mCONCEPTOS

                ' The reset means non-"S" workers, and "S" workers outside month-end periods, end
                ' with zero.
                .Item("58C").Total = 0
                If .Item("58C").Capturado Then
                    .Item("58C").Total = .Item("58C").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If mPERIODO.IsMesFin Then
                            'Porcentaje en el ultimo periodo del mes.
                            x = .Item("DVIG").Total + .Item("DVAC").Total
                            Dim z = mANUALES.Item("DVIG").AcumuladoMensual
                            .Item("58C").Total = mTRABAJADOR.SueldoDiario * x * 0.02
                        End If
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & ex.Message)
        End Try

    End Function
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SalarioMinimo As Double
        Dim totalDias As Integer
        Dim dr As DataRow()
        Dim tipoAlimento As String
        ' The meal deduction is charged per day counted, unless the worker's extra data marks them
        ' as not using the canteen.
        Try
            With mCONCEPTOS

                SalarioMinimo = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim intDiasPeriodo As Integer = mPERIODO.Dias
                ' se suma 19/06/2019 los septimos dias
                .Item("59").Total = 0

                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else

                    ' Assigning the Double sum to an Integer rounds fractional day totals to a
                    ' whole number.
                    totalDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("DVAC").Total
                    ' Worked and rest days are capped at the period length before DPEND is added,
                    ' so pending days can push the count past the period. For example, min(7, 7) +
                    ' 2 gives 9.
                    totalDias = IIf(totalDias > intDiasPeriodo, intDiasPeriodo, totalDias)
                    totalDias = totalDias + mCONCEPTOS.Item("DPEND").Total
                    totalDias = IIf(totalDias < 0, 0, totalDias)
                    'Dias trabajados + los septimos
                    .Item("59").Cap2 = totalDias

                    tipoAlimento = ""
                    ' Looks up the worker's row in the extra-data table; a missing row or a null
                    ' uso_comedor leaves tipoAlimento empty.
                    dr = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                    If dr.Length > 0 Then
                        tipoAlimento = IIf(Not IsDBNull(dr(0)("uso_comedor")), dr(0)("uso_comedor"), "")
                    End If
                    ' Only a value whose first letter is "N" opts the worker out. An empty value
                    ' gives an empty first character, so those workers are still charged when the
                    ' global flag is on.
                    If gPARAMS02.DescuentoComedor = True And Mid(tipoAlimento.Trim.ToUpper, 1, 1) <> "N" Then
                        .Item("59").Total = (gPARAMS02.Alimentos * totalDias)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured Cap1 wins. Otherwise, only a worker hired within the period is charged, and other
    ''' workers keep the earlier total.
    ''' </summary>
    Public Function d_60_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    .Item("60").Total = .Item("60").Cap1
                Else

                    If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                        ' The charge is three days of salary, capped at 350. For example, 100
                        ' gives 300, and 150 gives 350 because 450 exceeds the cap.
                        .Item("60").Total = IIf(mTRABAJADOR.SueldoDiario * 3 < 350, mTRABAJADOR.SueldoDiario * 3, 350)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_UNIFORME_ : " & ex.Message)
        End Try

    End Function
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a capture sets the total; otherwise, the earlier value is kept.
        Try
            With mCONCEPTOS

                If .Item("60A").Capturado Then

                    .Item("60A").Total = .Item("60A").Cap1

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try

    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes days times daily salary plus a flat amount, whether or not the concept is
        ' marked as captured. For example, 3 × 200 + 50 = 650.
        Try
            With mCONCEPTOS
                .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try

    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' First nonzero of Cap1 to Cap3, with no reset when all are zero.
        Try
            With mCONCEPTOS

                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a capture sets the total; otherwise, the earlier value is kept.
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try

    End Function
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Same form as concept 61: Cap1 days at the daily salary plus a flat Cap2 amount,
                ' computed whether or not the concept is marked as captured.
                .Item("65B").Total = (.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)

        End Try

    End Function
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a capture sets the total; otherwise, the earlier value is kept.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The total always mirrors Cap1, so it becomes zero when nothing was captured.
                .Item("65F").Total = .Item("65F").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' The housing insurance deduction depends on concept 56 having a nonzero total in this
        ' same calculation.
        Try
            With mCONCEPTOS

                'Si tiene Crédito Infonavit se descuenta
                If .Item("56").Total <> 0 Then
                    ' When captured but all three values are zero, the fallback copies Cap1, which
                    ' gives zero.
                    If .Item("66").Capturado Then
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
                        ' The yearly-collection bimonthly accumulation is compared with the policy
                        ' amount, and only the shortfall, if any, is charged. For example, a
                        ' policy of 15 with 5 already accumulated charges 10.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If mPERIODO.IsBimestreFin Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            ElseIf mPERIODO.IsBimestreInicio Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                            Else
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral

                            End If
                        Else
                            ' Once the bimonth's accumulation reaches the policy amount, nothing
                            ' more is charged.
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

    Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The total always mirrors Cap1, with no capture check.
                .Item("67A").Total = .Item("67A").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function
    Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The total always mirrors Cap1, with no capture check.
                .Item("67B").Total = .Item("67B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The total always mirrors Cap1, with no capture check.
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The total always mirrors Cap1, with no capture check.
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

End Class
