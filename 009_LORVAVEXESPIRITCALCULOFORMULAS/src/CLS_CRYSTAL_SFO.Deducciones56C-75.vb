' Computes payroll deduction concepts, one method per concept code, by writing the Total of that
' code in the period's concept collection. Most methods let a captured amount (Capturado with
' Cap1, Cap2 or Cap3) take priority. The rest derive the amount from worker attributes (company,
' branch, category, worker type, daily salary), period flags (month or bimester start and end),
' the monthly or bimestral accumulations in the annual collection, and global parameters in
' gPARAMS02. Some methods read Totals of other concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those
' must already be computed in the same collection before these run. Each method catches its own
' exceptions, shows them in a message box and returns without rethrowing.
Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the first non-zero capture in the order Cap1, Cap2, Cap3, so Cap1=0, Cap2=150, Cap3=80
    ''' gives 150; when all three are zero, Total is not written and keeps whatever value it already
    ''' held.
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
            ' An exception here is only displayed and swallowed; the caller carries on, and Total
            ' may be unset or partly set.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        Finally

        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim UmaVigente As Double
                ' The daily UMA is the base when the concept's AplicaUma is "SI", otherwise the
                ' daily minimum wage; in this method the value is only used for company 012.
                UmaVigente = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A captured amount overrides every company rule below.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    With mTRABAJADOR
                        ' Charges the flat union fee to category S workers when the fee parameter
                        ' is non-zero and the company is not 001, 002, 003, 004, 005, 006 or 012.
                        ' Company 005 outside branch 005 also gets the flat fee, whatever its
                        ' category and even if the fee is zero.
                        If (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "005" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012")) Or _
                        (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ' Reached only by category S workers of companies 001 to 006 and 012, or
                        ' by others when the fee parameter is zero. Company 005 outside branch 005
                        ' was already handled above, so the 005 rule here only sees branch 005.
                        ' When no rule matches, Total is left unchanged rather than reset.
                        ElseIf .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "001" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                ' Three percent of daily salary per paid payroll day, skipping
                                ' worker types whose first two characters are "SM": SueldoDiario
                                ' 200 and DNOM 15 give 200 * 0.03 * 15 = 90.
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "002" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                ' Same as company 001 but at two percent: 200 * 0.02 * 15 = 60.
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS("DNOM").Total
                            End If
                            If .ClaveCompania.Trim() = "003" Then
                                ' Three percent over payroll, vacation and pending days combined,
                                ' with no worker-type exclusion: 200 * 0.03 * (12 + 2 + 1) = 90.
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total)
                            End If

                            ' Company 004 charges the flat fee once a month, in the month's first
                            ' period; only worker type exactly "SMA" is excluded.
                            If .ClaveCompania.Trim() = "004" And .TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' At month end the flat fee is charged again only if nothing was
                            ' accumulated for 58 this month, covering a month whose first period
                            ' did not charge it. When one period is both month start and month
                            ' end, both rules assign the same amount, so the fee is not doubled.
                            If .ClaveCompania.Trim() = "004" And .TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' Company 005 branch 005 pays the flat fee only in the month's last
                            ' period.
                            If .ClaveCompania.Trim() = "005" And .ClaveSucursal.Trim() = "005" And mPERIODO.IsMesFin Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If .ClaveCompania.Trim() = "006" Then
                                ' Company 006 uses two percent of daily salary per payroll day
                                ' and, unlike 001 and 002, does not exclude "SM" worker types.
                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS("DNOM").Total
                            End If

                            If .ClaveCompania.Trim() = "012" Then

                                ' Half of the selected daily base per period: a base of 100 gives
                                ' 50.
                                mCONCEPTOS.Item("58").Total = UmaVigente / 2
                            End If
                        End If
                    End With
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Applies only to category S workers of companies 009 and 012; for anyone else Total is not
    ''' touched. A captured amount wins. Otherwise each period charges 34.5, and the month's last
    ''' period charges whatever is missing to reach 69. With 34.5 already accumulated the end period
    ''' charges 34.5; with 0 accumulated it charges 69. When 69 or more is already accumulated, the
    ''' condition fails and the Else still charges 34.5.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                        If .CategoriaFactor.Trim = "S" Then
                            If mCONCEPTOS.Item("58A").Capturado Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            Else
                                mCONCEPTOS.Item("58A").Total = 34.5
                            End If

                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same scheme as 58A with a monthly target of 5 and a per-period charge of 2.5. If an earlier
    ''' period was skipped and nothing accumulated, the month end charges the full 5. At 5 or more
    ''' accumulated, the Else still charges 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") Then
                        If .CategoriaFactor.Trim = "S" Then

                            If mCONCEPTOS.Item("58B").Capturado Then
                                mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                            ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            Else
                                mCONCEPTOS.Item("58B").Total = 2.5
                            End If

                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 first, so a worker who is neither captured nor category C ends with 0
    ''' instead of a stale value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim UmaVigente As Double
                UmaVigente = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                .Item("59").Total = 0

                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is read as a quantity priced at the Alimentos parameter: Cap2 = 10
                        ' and Alimentos = 25 give 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Category C workers are charged the sum of concepts 40 and 41, which must
                    ' already hold this period's Totals.
                    .Item("59").Total = mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Resets Total to 0 before choosing, so workers outside the rule always end with zero. A
    ''' captured Cap1 wins. Otherwise only category S workers of company 005, branch 005, get the
    ''' SeguroVidaSindicato parameter.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    ElseIf .CategoriaFactor.Trim = "S" AndAlso (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005") Then
                        mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        Finally

        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Recomputed on every call whether or not the concept is captured: Cap1 counts
                    ' days of daily salary and Cap2 adds a fixed amount. SueldoDiario 200, Cap1 3
                    ' and Cap2 100 give 700; empty captures give 0.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        Finally

        End Try


    End Function


    ''' <summary>
    ''' Capture-only concept: when Capturado is true, Cap1 becomes Total even if it is zero; when it
    ''' is false, Total is not reset and keeps its previous value.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Follows the same capture-only rule as concept 63, with no derived default.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise category S workers of company 001 pay a fixed 5. Only worker
    ''' type exactly "SMA" is excluded, unlike concept 58, which excludes any type starting with
    ''' "SM". Workers outside the rule keep their prior Total.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    ElseIf .CategoriaFactor.Trim = "S" And (.ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA") Then
                        mCONCEPTOS.Item("65A").Total = 5
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Capture-only like concept 63; a missing capture leaves Total untouched.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        Finally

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
        Finally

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
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Charged only while concept 56 has a non-zero Total in this period, so 56 must be computed
    ''' first; otherwise Total is forced to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            ' Captured values are tried in the order Cap1, Cap2, Cap3, taking the
                            ' first non-zero one.
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' Reached only when all three captures are zero, so Total becomes
                                ' 0.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Spreads the PolizaSeguroInfonavit parameter over the bimester. Each
                            ' ordinary period charges the parameter divided by PeriodosBimestre,
                            ' and the last period charges the remainder. With 300 and 4 periods,
                            ' each charges 75 and the end period 300 - 225 = 75; if one period was
                            ' missed, the end charges 150. Once the accumulation reaches the
                            ' parameter, Total is 0.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Then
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
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Capture-only; as in every method of this form, a captured zero writes 0, whereas 56C lets
    ''' zeros fall through to the next capture.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        Finally

        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Capture-only; without a capture the Total from any earlier calculation stays in place.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        Finally

        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Capture-only; like the other capture-only concepts, mPERIODO and mTRABAJADOR are not read
    ''' here.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        Finally

        End Try
    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Capture-only; the amount comes solely from Cap1, and Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        Finally
        End Try
    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Capture-only with the same rule as concept 63.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Capture-only; this total is computed independently of concept 59 and of concepts 40 and 41.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        Finally
        End Try
    End Function


End Class
