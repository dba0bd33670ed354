' Computes payroll deduction concepts 56C through 75 for one worker and period, writing each
' result into the Total of the matching entry in mCONCEPTOS. Each method reads the captured inputs
' (Capturado, Cap1 to Cap3), worker attributes (company, branch, category factor, worker type),
' period flags (month start or end, bimester end) and, for the recurring fees, the monthly or
' bimonthly accumulators in mANUALES. Some rules read totals of other concepts (DNOM, DVAC, DPEND,
' 40, 41, 56), so those must already hold this period's values when these methods run. Each method
' catches its own exceptions and shows them in a message box, leaving Total at whatever value it
' had when the failure happened.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.NASACFG
Imports LORVAVEX.CORE.MENSAJE

Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO


#Region "Complemento Infonavit"
    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3, in that order. Example: Cap1 = 0, Cap2
    ''' = 150, Cap3 = 200 gives 150. When all three are zero, no assignment happens and Total keeps
    ''' the value it had on entry.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If (.Item("56C").Cap1 <> 0) Then
                    .Item("56C").Total = .Item("56C").Cap1

                Else
                    If (.Item("56C").Cap2 <> 0) Then
                        .Item("56C").Total = .Item("56C").Cap2

                    Else
                        If (.Item("56C").Cap3 <> 0) Then
                            .Item("56C").Total = .Item("56C").Cap3
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            ' The exception is not rethrown, so control returns normally to the caller after the
            ' message is dismissed.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CUOTA_SINDICAL_"
    ''' <summary>
    ''' A captured value always wins. Otherwise the fee depends on company, branch, category factor
    ''' and worker type. Total is not cleared first, so a worker who matches no rule keeps whatever
    ''' Total the concept already had.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Picks the daily UMA value when the concept's AplicaUma flag is exactly "SI",
                ' otherwise the minimum daily wage parameter. The company 012 rule below is the
                ' only place in this method that uses it.
                Dim Diario As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' When captured, Cap1 is taken as is, even when it is zero.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' In VB, And binds tighter than Or. The test is therefore (category S, a
                    ' nonzero flat amount and a company outside the listed seven) Or (company
                    ' 005 at any branch other than 005). The second part applies whatever the
                    ' category or the amount. Company 005 at branch 005 falls through to the
                    ' month-end block below.
                    If (mTRABAJADOR.CategoriaFactor.Trim() = "S") And (gPARAMS02.CuotaSindicalMonto <> 0) And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        ' Only category S workers reach the per-company rules. Companies outside
                        ' the seven listed above were already handled by the flat-amount test, so
                        ' only 001 to 006 and 012 can match here.
                        If (mTRABAJADOR.CategoriaFactor.Trim() = "S") Then

                            ' Company 001 charges 3% of the daily wage for each payroll day in
                            ' DNOM. Types whose first two characters are "SM" are excluded.
                            ' Example: SueldoDiario 400 and DNOM 15 give 400 × 0.03 × 15 = 180.
                            If (mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                            End If

                            ' Company 002 uses the same rule at 2%, with the same "SM" prefix
                            ' exclusion. Example: 400 × 0.02 × 15 = 120.
                            If (mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                            End If

                            If (mTRABAJADOR.ClaveCompania.Trim = "003") Then
                                ' Company 003 charges 3% over payroll, vacation and pending days
                                ' together, with no worker-type exclusion. Example: 400 × 0.03 ×
                                ' (12 + 2 + 1) = 180.
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                            End If

                            ' Company 004 excludes only the exact type "SMA", unlike the prefix
                            ' test used for 001 and 002. It charges the flat amount in the period
                            ' that starts the month.
                            If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio) Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' At month end, company 004 charges the flat amount only when the
                            ' monthly accumulator for 58 is still zero, meaning no earlier period
                            ' of the month posted it.
                            If (mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin) Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' Company 005 at branch 005 is charged the flat amount only
                            ' at month end.
                            If (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin) Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' Company 006 charges 2% of the daily wage per DNOM day, with no
                            ' worker-type exclusion.
                            If (mTRABAJADOR.ClaveCompania.Trim = "006") Then
                                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total

                            End If

                            If (mTRABAJADOR.ClaveCompania.Trim = "012") Then
                                ' Company 012 charges half of Diario. Example: with Diario at 100
                                ' the fee is 50.
                                .Item("58").Total = Diario / 2
                            End If

                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SEGURO_VIDA_CROC_"
    ''' <summary>
    ''' Applies only to category S workers of companies 009 and 012. For anyone else Total is not
    ''' assigned and keeps its prior value.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' With the nested With blocks, the innermost one (mTRABAJADOR) binds
                            ' the leading dot. That is why concept, annual and period members are
                            ' written out in full instead.
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                                If (.CategoriaFactor.Trim() = "S") Then
                                    If (mCONCEPTOS.Item("58A").Capturado) Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' This keeps a monthly total of 69. Each period
                                        ' charges 34.5, and month end tops up to 69. Example:
                                        ' 34.5 already accumulated gives 34.5, and nothing
                                        ' accumulated gives 69. At month end with 69 or more
                                        ' accumulated, nothing more is charged.
                                        If (mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69) Then
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                        ElseIf (mPERIODO.IsMesFin) Then
                                            mCONCEPTOS.Item("58A").Total = 0
                                        Else
                                            mCONCEPTOS.Item("58A").Total = 34.5
                                        End If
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
#End Region

#Region "OTROS_DESCUENTOS_SINDICAL"
    ''' <summary>
    ''' Follows the same scheme as 58A, but with a monthly target of 5 and a per-period charge of
    ''' 2.5. Example at month end: 2.5 accumulated gives 2.5, nothing accumulated gives 5, and 5 or
    ''' more gives 0. Only category S workers of companies 009 and 012 are affected.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                                If (.CategoriaFactor.Trim() = "S") Then
                                    If (mCONCEPTOS.Item("58B").Capturado) Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        If (mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5) Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                        ElseIf (mPERIODO.IsMesFin) Then
                                            mCONCEPTOS.Item("58B").Total = 0
                                        Else
                                            mCONCEPTOS.Item("58B").Total = 2.5
                                        End If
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
#End Region

#Region "COMEDOREMPLEADOS_"
    ''' <summary>
    ''' Total is cleared first, so every path ends with a defined value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim Diario As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("59").Total = 0
                If (.Item("59").Capturado) Then
                    If (.Item("59").Cap1 <> 0) Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf (.Item("59").Cap2 <> 0) Then
                        ' When Cap1 is zero, Cap2 is multiplied by the Alimentos parameter.
                        ' Example: Cap2 = 10 and Alimentos = 25 give 250. When both caps are zero
                        ' the result is 0.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Uncaptured category C workers are charged the sum of the totals of concepts
                    ' 40 and 41. Those concepts must be computed before this one.
                    If (mTRABAJADOR.CategoriaFactor.Trim = "C") Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SEGURO_VIDA_"
    ''' <summary>
    ''' Total is cleared first. A captured Cap1 overrides everything else. Otherwise only category S
    ''' workers at company 005, branch 005 get the SeguroVidaSindicato parameter, and everyone else
    ''' stays at 0.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0

                    If (mCONCEPTOS.Item("60A").Capturado) Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' AndAlso skips the company and branch test when the category is not S.
                        ' Inside that test, And still evaluates both the company and the branch
                        ' comparisons.
                        If (.CategoriaFactor.Trim() = "S") AndAlso (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005") Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ANTICIPO_SUELDO_"
    ''' <summary>
    ''' This runs whether or not the concept is captured. Cap1 counts days of salary and Cap2 adds a
    ''' fixed amount. Example: SueldoDiario 400, Cap1 3, Cap2 200 give 1400. With both caps zero the
    ''' result is 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PRES_CAJA_AHORRO_"
    ''' <summary>
    ''' Takes the captured Cap1 as the deduction. When the concept is not captured, Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("63").Capturado) Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "OTRAS_DEDUCCIONES_"
    ''' <summary>
    ''' Deduction 65 has no computed rule; only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("65").Capturado) Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "GASTOS_FUNERALES_"
    ''' <summary>
    ''' Without a capture, category S workers of company 001 pay a fixed 5, unless their type is
    ''' exactly "SMA". A type such as "SMB" therefore pays this fee but is excluded from the 3% rule
    ''' for company 001 in d_58.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If (mCONCEPTOS.Item("65A").Capturado) Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        If (.CategoriaFactor.Trim() = "S") And (.ClaveCompania.Trim = "001") And (.TipoTrabajador.Trim <> "SMA") Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ANTICIPO_CAJA_CHICA_"
    ''' <summary>
    ''' Takes the captured amount only; otherwise Total keeps its previous value.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("65B").Capturado) Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DescuentoLlamadas_"
    ''' <summary>
    ''' Set only from Cap1 when captured.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("65C").Capturado) Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ReposicionTarjeta_"
    ''' <summary>
    ''' Captured amount only. There is no default charge.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("65F").Capturado) Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SEGURO_VIVIENDA_"
    ''' <summary>
    ''' Deduction 66 applies only when concept 56 has a nonzero total in this period, so 56 must be
    ''' computed first. Otherwise Total is forced to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mPERIODO
                With mCONCEPTOS
                    If (.Item("56").Total <> 0) Then
                        If (.Item("66").Capturado) Then
                            If (.Item("66").Cap1 <> 0) Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf (.Item("66").Cap2 <> 0) Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf (.Item("66").Cap3 <> 0) Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' This branch is reached only when all three caps are zero, so
                                ' Total becomes 0.
                                .Item("66").Total = .Item("66").Cap1
                            End If


                        Else
                            ' The policy amount is spread over the periods of the bimester, and
                            ' the final period tops up the remainder. Example: policy 30 over 4
                            ' periods charges 7.5 each time. At bimester end, 22.5 accumulated
                            ' gives 7.5, but only 15 accumulated gives 15. Once the accumulator
                            ' reaches the policy amount, nothing more is charged.
                            If (mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                                If (mPERIODO.IsBimestreFin) Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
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
#End Region

#Region "HABITACION_"
    ''' <summary>
    ''' Set from Cap1 only when captured.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("67").Capturado) Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "RESPONSABILIDADES_"
    ''' <summary>
    ''' Only a captured Cap1 produces this deduction.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("68").Capturado) Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DESCUENTO_DENTISTA_"
    ''' <summary>
    ''' Copies the captured Cap1 into Total. An uncaptured concept is not touched.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("68A").Capturado) Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DESCUENTO_TIENDA_"
    ''' <summary>
    ''' Store deduction: captured amount only.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("69").Capturado) Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SEGURO_AUTOMOVIL_"
    ''' <summary>
    ''' Captured Cap1 only. No automatic charge exists.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("70").Capturado) Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DESCUENTO_CALZADO_"
    ''' <summary>
    ''' Set only from a captured Cap1.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("71D").Capturado) Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FUNCIONARIOS_EMPLEADOS_"
    ''' <summary>
    ''' Takes Cap1 when captured and otherwise leaves Total as it was.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("72").Capturado) Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CUOTA_REPOSICION_EQ_"
    ''' <summary>
    ''' Captured amount only.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("73").Capturado) Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "UNIFORMES_"
    ''' <summary>
    ''' Uniform deduction comes only from a captured Cap1.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("74").Capturado) Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DESCUENTOS_COMEDOR_"
    ''' <summary>
    ''' Set from Cap1 when captured. This concept is independent of the computed canteen charge in
    ''' d_59.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("75").Capturado) Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
