' Computes the per-period totals of payroll deduction concepts, plus an unjustified-absence day
' count, for one worker. Each method reads and writes entries of the concept collection passed in,
' looked up by keys such as "56", "59" or "TOTA". Most methods let captured values win, usually
' the first nonzero of Cap1, Cap2 and Cap3, and otherwise fall back to a formula built from worker
' fields, the period, gPARAMS02 parameters and global DataTables such as gdtINCAPACIDADES and
' gdtFALTAS. Call order matters: concept 56 reads day concepts like DVIG and DINCAP,
' d_66_SEGURO_VIVIENDA_ adds onto concept 56, and d_REDO_REDONDEO_ adjusts the final TOTA and DEDU
' totals. No method returns a value; each catches its own exceptions, shows them in a message box
' and keeps whatever totals were set before the failure.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO
    'CREDITO INFONAVIT
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Starting at 0 matters: if the rate-table lookup below finds no row, a type 1 or 4 credit
        ' is charged only PolizaSeguroInfonavit.
        Dim vPorcentreal As Double = 0
        Dim DiasMes As Double
        Dim xDivisor As Double, pDiasInc As Integer, SQ As String
        Dim vSalMin As Double
        Dim vSdoMin_v_Sdi As Double
        Dim cETV() As DataRow, IncFilter As String
        Dim SalarioMinimoGeneral As Double

        Try
            With mPERIODO
                ' Days in the month of the period start, for example 31 for a January start or 28
                ' for a non-leap February start; credit types 2 and 3 prorate their monthly amount
                ' by it.
                DiasMes = System.DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                ' Daily base for credit type 3: UMA_Diario when the worker's Aplica_Uma is "SI",
                ' otherwise SalarioMinimoDf.
                SalarioMinimoGeneral = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            End With
            ' Precedence is: a captured value wins, then Tipo_mov_infonavit = 1 forces zero, then
            ' credit types 1 to 4 are computed; any other credit type leaves Total as it was.
            With mCONCEPTOS("56")
                If .Capturado Then
                    ' The first nonzero of Cap1, Cap2, Cap3 is taken; if all three are zero the
                    ' deduction is 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    .Total = 0
                ElseIf (mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 2) Or (mTRABAJADOR.TipoCredito = 3) Or (mTRABAJADOR.TipoCredito = 4) Then


                    ' xDivisor is the number of days charged. In proportional mode it starts at
                    ' DiasCalculoInfonavit and loses one day per incapacity row of type I, M or T
                    ' dated from FechaIniciaCredito to the period end, floored at 0. Example: 15
                    ' days with 2 such rows gives 13.
                    If mTRABAJADOR.InfonavitProporcional Then
                        xDivisor = mTRABAJADOR.DiasCalculoInfonavit
                        pDiasInc = 0
                        SQ = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" &
                        Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        cETV = gdtINCAPACIDADES.Select(SQ)
                        ' Each matching row counts as one day, so two rows with the same date
                        ' subtract two days.
                        pDiasInc = pDiasInc + cETV.Length
                        xDivisor -= pDiasInc
                        If xDivisor <= 0 Then xDivisor = 0
                    Else
                        ' In non-proportional mode the days come from other concepts, which must
                        ' already be computed: DVIG + DVAC + DIASC + DPEND + SEPD - DINCAP. This
                        ' path has no floor at zero. Example: 14 + 0 + 0 + 1 + 0 - 2 = 13.
                        xDivisor = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        xDivisor = xDivisor - mCONCEPTOS("DINCAP").Total
                    End If


                    ' Types 1 and 4 charge a percentage of SueldoIntegrado for each charged day.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' For grant dates up to the cutoff in the comparison, the percentage comes
                        ' from gdtDESCUENTOsINFONAVIT, using the row whose range holds the
                        ' salary-to-minimum ratio. ValorCredito 20, 25 or 30 picks the matching
                        ' column, and any other value is used as the percentage itself. Later
                        ' grants use ValorCredito directly.
                        If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                            vSalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            ' Example: SueldoIntegrado 300 and a minimum of 100 give a ratio of 3,
                            ' which selects the row with Rango_inferior < 3 and Rango_superior >=
                            ' 3.
                            vSdoMin_v_Sdi = mTRABAJADOR.SueldoIntegrado / vSalMin
                            cETV = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vSdoMin_v_Sdi & " AND Rango_superior >= " & vSdoMin_v_Sdi)
                            If cETV.Length > 0 Then
                                If mTRABAJADOR.ValorCredito = 20 Then
                                    vPorcentreal = cETV(0)("20%")
                                ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                    vPorcentreal = cETV(0)("25%")
                                ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                    vPorcentreal = cETV(0)("30%")
                                Else
                                    vPorcentreal = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            vPorcentreal = mTRABAJADOR.ValorCredito
                        End If

                        ' Example: 20% of 300 over 13 days is 20 × 300 × 13 / 100 = 780, plus the
                        ' insurance amount.
                        .Total = ((vPorcentreal * (mTRABAJADOR.SueldoIntegrado * xDivisor)) / 100) + gPARAMS02.PolizaSeguroInfonavit
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then

                        ' Type 2 treats ValorCredito as a fixed monthly amount prorated by days.
                        ' Example: 3100 / 31 × 15 = 1500, plus the insurance amount.
                        .Total = (mTRABAJADOR.ValorCredito / DiasMes * xDivisor) + gPARAMS02.PolizaSeguroInfonavit

                        vSdoMin_v_Sdi = mTRABAJADOR.ValorCredito / 30

                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        ' Type 3 treats ValorCredito as a monthly multiple of the daily base.
                        ' Example: base 100, ValorCredito 31, a 31-day month and 15 days give 100
                        ' × 31 / 31 × 15 = 1500, plus the insurance amount.
                        .Total = (SalarioMinimoGeneral * mTRABAJADOR.ValorCredito / DiasMes * xDivisor) + gPARAMS02.PolizaSeguroInfonavit
                        vSdoMin_v_Sdi = (SalarioMinimoGeneral * mTRABAJADOR.ValorCredito) / 30
                    End If
                End If
            End With

        Catch ex As Exception
            ' On an exception, Total keeps whatever value was last assigned in the Try block.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the total of 56A without checking
    ''' Capturado; when all three are zero, Total is left unchanged rather than reset.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same first-nonzero capture rule as 56A, applied to concept 56C; when all captures are zero
    ''' the existing Total stays.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' A captured 58 takes its Cap1, or 0. Otherwise workers whose trimmed CategoriaFactor is "S"
    ''' are charged CuotaSindicalMonto only when concept 01 already has a positive total, so 01 must
    ''' be computed first. In all other cases Total is left unchanged.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And .Item("01").Total > 0 Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, the inscription fee applies to CategoriaFactor "S" workers only while the
    ''' annual accumulated PERC is still 0, so it is charged before any perception has accumulated
    ''' in the year.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    If (mTRABAJADOR.CategoriaFactor.Trim = "S") And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset first, so an uncaptured period always ends at 0 instead of carrying an
                ' earlier value.
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then

                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try



            With mCONCEPTOS
                Dim vPrecioAliemntos As Double = gPARAMS02.SalarioMinimoDf

                Dim DiasPago As Double
                Dim cETV() As DataRow        'Encuestas Valor
                Dim TieneDerechoC As String = ""

                ' Reset first, so every path that sets nothing ends at zero.
                .Item("59").Total = 0
                If .Item("59").Capturado Then


                    ' Cap1 is taken as an amount. Cap2 is a day count multiplied by Alimentos,
                    ' applied only when DescuentoComedor is off; with it on, a Cap2 capture leaves
                    ' the total at 0.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        If gPARAMS02.DescuentoComedor = False Then
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        End If
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Only the first extra-data row for the worker is read. A null or missing
                    ' uso_comedor becomes an empty string, which does not block the charge.
                    cETV = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'") 'Encuestas Integrantes
                    If cETV.Length > 0 Then TieneDerechoC = IIf(Not IsDBNull(cETV(0)("uso_comedor")), cETV(0)("uso_comedor"), "")

                    ' The automatic charge needs DescuentoComedor on, a positive PERC total, and
                    ' uso_comedor not starting with "N" in any case; "No" blocks it, while blank
                    ' allows it.
                    If gPARAMS02.DescuentoComedor And .Item("PERC").Total > 0 And Mid(TieneDerechoC.Trim.ToUpper, 1, 1) <> "N" Then
                        ' Days paid minus absences are floored at zero. Then one day comes off for
                        ' payroll type 1 and two for type 2. Example: 14 days, catorcenal, no
                        ' absences gives 12 × Alimentos.
                        DiasPago = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total
                        DiasPago = DiasPago - .Item("DAUS").Total
                        DiasPago = IIf(DiasPago < 0, 0, DiasPago)
                        If mPERIODO.TipoNomina = enuTipoNomina.TradionalC Then DiasPago = DiasPago - 1
                        If mPERIODO.TipoNomina = enuTipoNomina.CatorcenalV Then DiasPago = DiasPago - 2

                        ' The subtraction for the payroll type can push the count below zero again
                        ' after the earlier floor, for example 1 day on type 2 gives -1; only a
                        ' positive count is charged.
                        .Item("59").Total = IIf(DiasPago > 0, (gPARAMS02.Alimentos * DiasPago), 0)


                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)

        End Try

    End Function

    Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset first, so only a captured nonzero Cap1 produces a deduction.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then

                    If .Item("60A").Cap1 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' No Capturado check: Cap1 is a count of days at SueldoDiario and Cap2 an added
                ' amount. Example: 3 × 200 + 50 = 650. With both zero the total is 0.
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With


        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins; with all zero the existing Total is kept.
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

    Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured concept changes the total, to Cap1 or 0; uncaptured, Total is
                ' left as it was.
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is days at SueldoDiario plus the amount in Cap2. Example: 2 × 250 + 100 =
                ' 600.
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try

    End Function

    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Copies Cap1 straight into the total without checking Capturado, so an empty
                ' capture yields 0.
                .Item("65C").Total = .Item("65C").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same direct copy of Cap1, so an uncaptured concept totals 0.
                .Item("65E").Total = .Item("65E").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'SEGURO VIVIENDA
        Try

            With mCONCEPTOS
                ' Adds onto concept 56 rather than filling 66. A captured 66 adds its Cap1;
                ' otherwise a captured 56 receives PolizaSeguroInfonavit, which its captured value
                ' did not include. Running this twice adds the amount twice, and 66 is cleared
                ' only when 56 is zero.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        .Item("56").Total = .Item("56").Total + .Item("66").Cap1
                    ElseIf .Item("56").Capturado Then
                        .Item("56").Total = .Item("56").Total + gPARAMS02.PolizaSeguroInfonavit
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Direct Cap1 copy, as with the other note and card concepts.
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Direct Cap1 copy; an uncaptured concept yields 0.
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Direct Cap1 copy.
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Direct Cap1 copy.
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The fetched overdraft amount overwrites any captured Cap1, using the trimmed
                ' worker key, the current sequence and the period key.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                ' Rounding applies only to cash payment, matched as "EFECTIVO" after trimming and
                ' in any letter case.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim Entero As Double
                    Dim Decimales As Double

                    ' Math.Round with 0 digits rounds halves to even. Example: TOTA 1234.56
                    ' becomes 1235 with REDO -0.44, while 1234.50 becomes 1234 with REDO 0.50.
                    Entero = Math.Round(.Item("TOTA").Total, 0)
                    Decimales = .Item("TOTA").Total - Entero

                    Decimales = Math.Round(Decimales, 2)
                    .Item("REDO").Total = Decimales

                    .Item("TOTA").Total = Entero
                    ' DEDU absorbs the removed fraction; a negative REDO lowers DEDU.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences for the period into DIASF, unless a capture or PagoVigencia
    ''' decides otherwise.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only the innermost With applies, so bare members such as .FechaInicial come
                    ' from mPERIODO; worker and concept members are qualified explicitly.
                    With mPERIODO


                        Dim vFechaIniQ As Date, vFechaFinQ As Date
                        Dim i As Integer = 0
                        ' A captured DIASF takes Cap1 as the day count and skips the lookup.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' The lookup runs only when PagoVigencia is "NO"; otherwise DIASF
                            ' keeps its existing values.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' TipoCorteAusentismo "A" counts within the absence cut-off dates;
                                ' any other value uses the period dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFechaIniQ = .FechaCorteInicial
                                    vFechaFinQ = .FechaCorteFinal
                                Else
                                    vFechaIniQ = .FechaInicial
                                    vFechaFinQ = .FechaFinal
                                End If

                                ' A last movement inside the window moves its start to that date,
                                ' so absences dated before the movement are not counted.
                                If (mTRABAJADOR.FechaUltimoMov >= vFechaIniQ) And (mTRABAJADOR.FechaUltimoMov <= vFechaFinQ) Then
                                    vFechaIniQ = mTRABAJADOR.FechaUltimoMov
                                End If

                                Dim CadBusqueda As String
                                CadBusqueda = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                                Format(vFechaIniQ, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(vFechaFinQ, "dd/MM/yyyy") & "') and (tipo ='F')"

                                Dim dtTemp As DataTable = gdtFALTAS

                                ' Each matching row of type F counts as one day.
                                i = dtTemp.Select(CadBusqueda).Length
                                ' For ClaveTipoNomina "1" the count is capped at 6. Example: 8
                                ' rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then
                                    i = 6
                                End If
                                ' Cap1 is also set, so the computed count is stored alongside the
                                ' total.
                                mCONCEPTOS.Item("DIASF").Cap1 = i
                                mCONCEPTOS.Item("DIASF").Total = i
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

End Class
