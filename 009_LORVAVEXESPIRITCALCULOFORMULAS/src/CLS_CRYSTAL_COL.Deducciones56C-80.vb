' Computes payroll deductions for one worker in one period. Each function fills the Total of one
' keyed entry in the period's concept collection. Most functions use a captured amount (Cap1,
' sometimes Cap2 or Cap3) when the entry is flagged Capturado. Otherwise they either leave Total
' untouched or derive it from worker fields (CategoriaFactor, ClaveCompania, ClaveSucursal,
' TipoTrabajador), from gPARAMS02 settings, or from accumulations held in mANUALES. Several read
' the Totals of other concepts (40, 41, 56, DNOM) from the same collection, so those must already
' be computed for the period when these run. Every function catches its own exceptions and shows
' them in a message box instead of rethrowing, so a failure leaves that concept's Total as it was
' and the caller carries on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

#Region "Formulas Predeterminadas"
#Region "Parte 9"
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 for 56C without looking at Capturado. For
    ''' example, Cap1 0, Cap2 150 and Cap3 80 gives 150. With all three zero, Total is not touched,
    ''' so any earlier value remains.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception in the lookups or assignments is reported by message box and swallowed;
        ' the function then simply returns.
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0D Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0D Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0D Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    'TIPOS DE DEDUCCIONES MONTO TOTAL "
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 58"
        Try
            With mCONCEPTOS
                Dim lUMA As Double

                ' Inside this block a leading dot refers to the worker, while every concept lookup
                ' names mCONCEPTOS explicitly.
                With mTRABAJADOR
                    lUMA = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' A captured Cap1 wins. Without a capture, only category "S" workers get the
                    ' fixed gPARAMS02.CuotaSindicalMonto; for anyone else Total is left as it was,
                    ' not zeroed.
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    ElseIf .CategoriaFactor.Trim = "S" Then
                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to workers of company "009" or "012" in category "S". The leading dots in the
    ''' condition resolve to mTRABAJADOR, the innermost With. Without a capture, ordinary periods
    ''' charge 34.5, and the month's last period charges whatever is still missing from 69 in the
    ''' monthly accumulation.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 58A_SEGURO VIDA DE CROC"
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") _
                               AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    ' Both sides of And are evaluated. Example: with 34.5
                                    ' accumulated at month end the charge is 69 − 34.5 = 34.5, and
                                    ' with 30 accumulated it is 39. If the accumulation has
                                    ' already reached 69 at month end, the Else branch charges
                                    ' 34.5.
                                    If (mPERIODO.IsMesFin) And (mANUALES.Item("58A").AcumuladoMensual < 69) Then
                                        mCONCEPTOS.Item("58A").Total = (69 - (mANUALES.Item("58A").AcumuladoMensual)) 'Para que redondee 
                                    Else
                                        ' Periods that are not the month's last always take the
                                        ' fixed per-period share, whatever has accumulated so far.
                                        mCONCEPTOS.Item("58A").Total = 34.5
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
    ''' <summary>
    ''' Same shape as 58A, for the same companies and category, with a monthly target of 5. It
    ''' charges 2.5 per period, and at month end charges 5 minus the AcumuladoMensual of 58B when
    ''' that is below 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 58B_OTROS_DESCTOs"
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") _
                               AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    ' Example: 2.5 accumulated at month end gives a final charge
                                    ' of 2.5. Nothing accumulated gives the full 5.
                                    If (mPERIODO.IsMesFin) And (mANUALES.Item("58B").AcumuladoMensual < 5) Then
                                        mCONCEPTOS.Item("58B").Total = (5 - (mANUALES.Item("58B").AcumuladoMensual)) 'Para que redondee 
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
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

    ''' <summary>
    ''' Canteen deduction. A captured Cap1 is used as the amount, and a captured Cap2 is multiplied
    ''' by gPARAMS02.Alimentos (Cap2 3 gives 3 × Alimentos). Without a capture, the charge is the
    ''' sum of concepts 40 and 41 unless the worker's extra data says otherwise.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 59_CuotaComedor"
        '   ver scQ
        Try
            With mCONCEPTOS
                Dim lExento As Double
                Dim lUMA As Double

                With mTRABAJADOR
                    lUMA = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Resetting first means a worker who falls through every branch ends with zero
                    ' for 59 rather than a leftover value.
                    mCONCEPTOS.Item("59").Total = 0
                    If mCONCEPTOS.Item("59").Capturado Then
                        ' Cap1 takes precedence over Cap2. A capture with both zero still ends at
                        ' zero.
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If
                    Else
                        Dim lUsoComedor As String = ""

                        ' The worker key is trimmed and any single quote doubled, so it stays a
                        ' valid string literal inside the DataTable.Select filter. Only the first
                        ' matching row is used.
                        Dim ldtADICIONALES_DATOS_EXTRAS() As DataRow =
                            gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        If ldtADICIONALES_DATOS_EXTRAS.Length > 0 Then
                            ' With no matching row or a DBNull value, lUsoComedor stays empty,
                            ' which counts as using the canteen below.
                            lUsoComedor = IIf(Not IsDBNull(ldtADICIONALES_DATOS_EXTRAS(0)("uso_comedor")),
                                ldtADICIONALES_DATOS_EXTRAS(0)("uso_comedor"), "")
                        End If
                        ' Only a first character of "N" (either case, after trimming) skips the
                        ' charge. Empty, null or any other value is charged. Mid on an empty
                        ' string returns an empty string, so no error is raised here.
                        If Mid(lUsoComedor.Trim.ToUpper, 1, 1) <> "N" Then
                            ' Concepts 40 and 41 must already be totaled for this period. For
                            ' example, 40 = 120 and 41 = 30 gives 150.
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    '60
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 60"
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Zeroed first, so only a capture or the company and branch rule below can
                    ' produce a charge.
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        ' Requires category "S" and both company and branch equal to "005". Every
                        ' other uncaptured worker keeps the zero set above.
                        If .CategoriaFactor.Trim = "S" AndAlso (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005") Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    '61
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 61"
        Try
            ' There is no Capturado check, so Total is recomputed on every call as SueldoDiario ×
            ' Cap1 plus Cap2. Example: SueldoDiario 300, Cap1 2, Cap2 50 gives 650; with Cap1 and
            ' Cap2 both zero it gives zero.
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            With lCONCEPTOS
                .Item("61").Total = lTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                '   o sea v.cap1 x s.d. + v.cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    '63
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 63"
        Try
            With mCONCEPTOS
                ' Pure pass-through: a captured Cap1 becomes Total, and without a capture Total is
                ' left unchanged rather than zeroed.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    '65
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 65"
        Try
            With mCONCEPTOS
                ' Same pass-through rule as 63, applied to 65.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, company "001" workers in category "S" are charged a flat 5 unless
    ''' TipoTrabajador is exactly "SMA" after trimming. "SM" and other types are still charged, and
    ''' And evaluates all three comparisons.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ''caso 2014 001 (--)
        ''caso 5445 001 (SMA)
        ''caso 4938 001 (SM)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" _
                                                    And .TipoTrabajador.Trim <> "SMA" Then
                            ' Workers outside the rule keep their previous Total, because this
                            ' function does not zero it first.
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 65B"
        Try
            With mCONCEPTOS
                ' Captured amount only; nothing is derived for 65B.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 65C"
        '   Ver ScQ, mnuTOOL_CONCEPTOs_Click
        Try
            With mCONCEPTOS
                ' Captured amount only; an uncaptured 65C keeps its previous Total.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured amount only; an uncaptured 65F keeps its previous Total.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
#End Region
    '66
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 66"
        Try
            ' Charges 66 only while concept 56 has a nonzero Total in this same collection, so 56
            ' must be calculated first. Otherwise Total is set to zero, even if something was
            ' captured.
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("66").Capturado Then
                                ' A capture uses the first nonzero of Cap1, Cap2 and Cap3. When
                                ' all three are zero, the last branch assigns Cap1, which is zero,
                                ' so Total becomes zero.
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' The leading dot resolves to mANUALES, the innermost With. The
                                ' bimester's accumulated 66 is therefore compared with
                                ' gPARAMS02.PolizaSeguroInfonavit.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        ' Charging the remaining gap at bimester end, instead of
                                        ' another even share, absorbs rounding and any periods
                                        ' that were missed.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                        'Para que redondee
                                    Else
                                        ' Spreads the policy evenly over the bimester's periods.
                                        ' With a policy of 100 over 4 periods, each charge is 25.
                                        ' At bimester end with 70 accumulated, the last charge is
                                        ' 30, so the bimester totals exactly 100.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    ' Once the accumulation reaches the policy amount, nothing
                                    ' more is charged until the next bimester.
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
    '67
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 67"
        Try
            With mCONCEPTOS
                ' Captured amount only, as for the other pass-through concepts.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    '68
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 68"
        Try
            With mCONCEPTOS
                ' Captured amount only; 68 has no derived value.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 68A"
        Try
            With mCONCEPTOS
                ' Captured amount only; 68A has no derived value.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    '69
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 69"
        Try
            With mCONCEPTOS
                ' Captured amount only; 69 has no derived value.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    '70
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 70"
        Try
            With mCONCEPTOS
                ' Captured amount only; 70 has no derived value.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 71D"
        Try
            With mCONCEPTOS
                ' Captured amount only; 71D has no derived value.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    '72
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 72"
        Try
            With mCONCEPTOS
                ' Captured amount only; 72 has no derived value.
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    '73
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 73"
        Try
            With mCONCEPTOS
                ' Captured amount only; 73 has no derived value.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    '74
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 74"
        Try
            With mCONCEPTOS
                ' Captured amount only; 74 has no derived value.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    '75
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 75"
        Try
            With mCONCEPTOS
                ' Captured amount only. This is separate from concept 59, which derives its own
                ' canteen charge.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    '77
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '_Aplica A NOMINAS FIJAS
        '"Calculo del Concepto 77, SM, Clave Compania 001,002,004 
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 overrides the salary-based rule for every company.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid with length 2 matches any type starting with "SM", so "SM" and "SMA"
                        ' both qualify here, unlike the exclusion in 65A.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Five percent of daily salary times the DNOM Total, which must be
                                ' computed before this runs. Example: SueldoDiario 200 and DNOM 7
                                ' give 200 × 0.05 × 7 = 70.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' Company "004" gets a fixed 284 regardless of salary. Other
                                ' companies with an SM type get nothing and keep their previous
                                ' Total.
                                mCONCEPTOS.Item("77").Total = 284 '_Inicia en 03-02-2003
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    '78
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 78"
        Try
            With mCONCEPTOS
                ' Captured amount only; 78 has no derived value.
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 78A"
        Try
            With mCONCEPTOS
                ' Captured amount only; 78A has no derived value.
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    '79
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 79"
        Try
            With mCONCEPTOS
                ' Captured amount only; 79 has no derived value.
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    '80
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''"Calculo del Concepto 80"
        Try
            With mCONCEPTOS
                ' Captured amount only. An uncaptured 80 keeps whatever Total it already had.
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            ' As in every function here, the error is shown with the function's name and not
            ' rethrown.
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
#End Region
End Class
