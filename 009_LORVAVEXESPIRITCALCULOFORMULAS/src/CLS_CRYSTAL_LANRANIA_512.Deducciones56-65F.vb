' Computes the payroll deduction concepts of group C (codes 56 through 65F) for one worker and one
' period, writing each result into the Total of the matching entry in the concepts collection
' passed in. Every routine reads the captured values Cap1–Cap3, worker fields, period flags and
' the shared gPARAMS02 parameters, and some read the Totals of other concepts (day counts, 40 and
' 41), so those concepts must be computed first for current values to be used. Routine 56 also
' queries the shared absence, incapacity and discount tables in MOD_TABLAS. Any exception is shown
' in a message box, leaving the concept's Total as it was at the point of failure.
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms
'---------------------------------------------------------------''
'------------------CONCEPTOS DEL GRUPO *C*--------------------''
'-------------------------------------------------------------''

Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    'GRUPO C

    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Const ROUTINE As String = "d_56_CREDITO_INFONAVIT_"
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim gPERIODO As CLS_PERIODO 'Datos del periodo que se procesa
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim SMG_DFDx30BIM, SMG_DFDx15_BIM, BaseLiquidacion As Double, DiasPagadosCredito As Double
        Dim SalarioMinimo As Double, Factor As Double, Factor_30Dias As Double
        Dim rowsTABLA_DESCUENTOS_INFONAVIT() As DataRow
        Dim DiasPagadosCreditoResta As Integer
        Dim dbValorProporcional As Double = 0
        Dim P, Q As String
        Dim rowTABLA_PRESTAMOS() As DataRow
        Dim AGUINALDO60 As Integer = 0
        Try

            gPERIODO = mPERIODO
            gTRABAJADOR = mTRABAJADOR
            ' Workers with factor category C use a 30-day commercial month, all others use the
            ' real length of the period's starting month, e.g. 29 for February 2024; this base
            ' only divides the fixed-amount credit of type 2.
            BaseLiquidacion = IIf(gTRABAJADOR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(gPERIODO.FechaInicial.Year, gPERIODO.FechaInicial.Month)) 'Se calcula como mes comercial

            If Date.DaysInMonth(gPERIODO.FechaInicial.Year, gPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And gTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                AGUINALDO60 = 1
            End If

            ' The collection is expected to contain concept 56; a missing key raises and ends in
            ' the message box below.
            mCONCEPTO = mCONCEPTOS("56")

            ' Captured values take priority over any calculation: the first non-zero of Cap1,
            ' Cap2, Cap3 becomes the Total, and 0 if all three are zero.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else


                ' A worker whose INFONAVIT movement type is 1 gets a Total of 0; for credit types
                ' outside 1–4 the Total is left untouched.
                If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode the starting days come from the worker record
                            ' and one day is subtracted for each absence or incapacity row dated
                            ' from the credit start up to the period's final date.
                            DiasPagadosCredito = mTRABAJADOR.DiasCalculoInfonavit

                            'Se restan faltas e incapacidades
                            P = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(gTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(gPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            ' Each matching absence row of types F, O, P, R or S counts as one day
                            ' to subtract.
                            rowTABLA_PRESTAMOS = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtFALTAS.Select(P)
                            DiasPagadosCreditoResta = rowTABLA_PRESTAMOS.Length

                            Q = "(CLAVE_TRABAJADOR='" & gTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(gTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(gPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            ' Incapacities of types I, M and T are added to the same count, e.g.
                            ' 15 days with 2 absences and 1 incapacity leave 12.
                            rowTABLA_PRESTAMOS = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtINCAPACIDADES.Select(Q)
                            DiasPagadosCreditoResta = DiasPagadosCreditoResta + rowTABLA_PRESTAMOS.Length

                            DiasPagadosCredito = DiasPagadosCredito - DiasPagadosCreditoResta
                            ' The count is clamped so that more subtractions than days never gives
                            ' a negative discount.
                            If DiasPagadosCredito <= 0 Then
                                DiasPagadosCredito = 0
                            End If

                        Else
                            ' Otherwise paid days are the sum of the day concepts DNOM, DVAC,
                            ' DIASC, DPEND and SEPD, which must already hold this period's Totals.
                            DiasPagadosCredito = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            DiasPagadosCredito = DiasPagadosCredito + AGUINALDO60

                        End If


                        ' Types 1 and 4 are percentage credits; for credits granted on or before
                        ' the cutoff date the percentage is replaced by a value looked up in the
                        ' discount table.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                SalarioMinimo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The lookup key is the integrated salary expressed in multiples
                                ' of the daily UMA or the minimum wage, e.g. 500 / 100 = 5.
                                Factor = mTRABAJADOR.SueldoIntegrado / SalarioMinimo
                                ' Selects the row whose range has an exclusive lower bound and an
                                ' inclusive upper bound around the factor.
                                rowsTABLA_DESCUENTOS_INFONAVIT = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Factor & " AND Rango_superior >= " & Factor)

                                ' If no range matches, dbValorProporcional stays at 0 and the
                                ' resulting Total is 0.
                                If rowsTABLA_DESCUENTOS_INFONAVIT.Length > 0 Then

                                    ' A credit value of 20, 25 or 30 selects the column of that
                                    ' name; any other value is used directly as the percentage.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        dbValorProporcional = CDbl(rowsTABLA_DESCUENTOS_INFONAVIT(0).Item("20%"))
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        dbValorProporcional = CDbl(rowsTABLA_DESCUENTOS_INFONAVIT(0).Item("25%"))
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        dbValorProporcional = CDbl(rowsTABLA_DESCUENTOS_INFONAVIT(0).Item("30%"))
                                    Else
                                        dbValorProporcional = mTRABAJADOR.ValorCredito
                                    End If

                                End If
                            Else
                                dbValorProporcional = mTRABAJADOR.ValorCredito
                            End If

                            'Calcular el descuento proporcional.
                            mCONCEPTO.Total = (dbValorProporcional * (mTRABAJADOR.SueldoIntegrado * DiasPagadosCredito)) / 100
                            Factor_30Dias = (mTRABAJADOR.SueldoIntegrado * dbValorProporcional / 100) / 30

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            'Calculo del Credito en VSM.
                            mCONCEPTO.Total = ((mTRABAJADOR.ValorCredito / BaseLiquidacion) * DiasPagadosCredito)
                            Factor_30Dias = (mTRABAJADOR.ValorCredito) / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 multiplies the credit value by FactorSubcidio when it is
                            ' positive, otherwise by the daily UMA or minimum wage, doubles it and
                            ' spreads it over the period's Dias_Bim days.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim def_SUBSIDIO As Object = gPARAMS02.FactorSubcidio
                                mCONCEPTO.Total = (((def_SUBSIDIO * mTRABAJADOR.ValorCredito) * 2) / gPERIODO.Dias_Bim) * DiasPagadosCredito
                                Factor_30Dias = CDbl(def_SUBSIDIO * mTRABAJADOR.ValorCredito) / 30
                            Else
                                SalarioMinimo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' e.g. minimum 100, value 15, Dias_Bim 60, 15 days: 100 * 15 * 2 /
                                ' 60 * 15 = 750.
                                mCONCEPTO.Total = (SalarioMinimo * mTRABAJADOR.ValorCredito * 2) / gPERIODO.Dias_Bim * DiasPagadosCredito
                                Factor_30Dias = (SalarioMinimo * mTRABAJADOR.ValorCredito * 1) / 30
                            End If
                        End If

                    End If
                Else
                    mCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    Public Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ';**********************************************************************************
        ';DESCRIPCION:  REEMBOLSO_INFONAVIT_
        ';**********************************************************************************
        Const ROUTINE As String = "d_56B_REEMBOLSO_INFONAVIT_"
        Try

            With mCONCEPTOS
                ' Only a captured value sets the reimbursement; otherwise its Total keeps whatever
                ' it already held.
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_56A_AJUSTE_INFONAVIT_"

        Try

            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2, Cap3 wins; Capturado is not checked, and when
                ' all three are zero the Total is not reset.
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

    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Const ROUTINE As String = "d_56C_ComplementoInfonavit"

        Try
            With mCONCEPTOS
                ' Same precedence as the adjustment concept: first non-zero capture wins, and
                ' all-zero leaves the Total unchanged.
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

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_58_CUOTA_SINDICAL_"
        Dim SalarioMinimo As Double

        Try

            With mCONCEPTOS
                SalarioMinimo = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                ' A captured Cap1 overrides every rule below.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005" Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        ' Percentage of salary per paid nominal day, e.g. 400 * 0.03 * 15 = 180; a
                        ' TipoTrabajador starting with SM gets nothing assigned here.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total

                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        ' Company 003 applies 3% over nominal, vacation and pending days together,
                        ' with no worker-type exclusion.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)

                    End If

                    ' Company 004 charges the full configured amount in the period that opens the
                    ' month.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    ' It also charges at month end, but only if nothing was accumulated for
                    ' concept 58 earlier in the month.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    ' Company 005 branch 005 is charged once, at month end.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If


                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                        ' Company 012 pays half the configured amount in each period.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto / 2
                    End If


                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Seguro para el sindicato CROC
        Const ROUTINE As String = "d_58A_SEGURO_VIDA_CROC_"
        Try
            With mCONCEPTOS
                ' Applies only to category S workers of companies 009 and 012; for others the
                ' Total is not touched.
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1

                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then

                        .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual

                    Else
                        ' This also covers a month end where the accumulated amount already
                        ' reached 69.
                        .Item("58A").Total = 34.5
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_58B_OTROS_DESCUENTOS_SINDICAL_"
        Try
            With mCONCEPTOS
                ' Same scheme as concept 58A with a monthly amount of 5 charged as 2.5 per period
                ' and topped up at month end.
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then


                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1


                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                        .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                    Else
                        .Item("58B").Total = 2.5
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_59_COMEDOREMPLEADOS_"

        Try
            With mCONCEPTOS
                Dim SalarioMinimo As Double
                SalarioMinimo = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Reset first so a worker matching no branch ends with 0 rather than a leftover
                ' value.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' Cap1 is a direct amount; Cap2 is a quantity multiplied by the configured
                    ' Alimentos price, e.g. 10 * 35 = 350.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Uncaptured category C workers are charged the sum of concepts 40 and 41,
                    ' which must already be computed.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_60A_SEGURO_VIDA_"
        Try
            With mCONCEPTOS
                ' Reset first; only a capture or category S in company 005 branch 005 yields a
                ' non-zero charge.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_61_ANTICIPO_SUELDO_"
        Try
            With mCONCEPTOS
                ' Cap1 is read as days of daily salary and Cap2 as an extra amount, e.g. 400 * 3 +
                ' 500 = 1700; Capturado is not checked, so empty captures give 0.
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_63_PRES_CAJA_AHORRO_"
        Try



            With mCONCEPTOS
                ' Only a captured value sets the loan repayment; otherwise the Total is kept.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function


    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_65_OTRAS_DEDUCCIONES_"
        Try
            With mCONCEPTOS
                ' Other deductions come only from capture; with nothing captured the Total keeps
                ' its prior value.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Const ROUTINE As String = "d_65A_GASTOS_FUNERALES_"
        Try
            With mCONCEPTOS
                ' A capture wins; otherwise category S workers of company 001 who are not SMA are
                ' charged a fixed 5.
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    .Item("65A").Total = 5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_65B_ANTICIPO_CAJA_CHICA_"
        Try
            With mCONCEPTOS
                ' Captured-only concept; the prior Total stays when nothing is captured.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_65C_DescuentoLlamadas_"
        Try
            With mCONCEPTOS
                ' Captured-only concept; the prior Total stays when nothing is captured.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function


    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Const ROUTINE As String = "d_65F_ReposicionTarjeta_"
        Try
            With mCONCEPTOS
                ' Captured-only concept; the prior Total stays when nothing is captured.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

End Class
