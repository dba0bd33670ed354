' Computes one payroll deduction concept at a time for a worker and period, writing the result
' into that concept's Total inside the mCONCEPTOS collection, keyed by concept code. In most
' methods a captured entry (Capturado with Cap1, sometimes Cap2 or Cap3) wins over any calculated
' amount, and otherwise the code applies worker filters such as CategoriaFactor, ClaveCompania or
' TipoTrabajador. Some methods top up to a fixed amount across a month or two-month span by
' reading accumulators from mANUALES and period flags from mPERIODO, with limits taken from the
' shared gPARAMS02. A few read other concepts' totals ("40", "41", "56", "DNOM"), so those must
' already be computed when these run. Every method catches its own exceptions and shows the
' message prefixed by a label.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.ROOT
Imports LORVAVEX.DATOS
Imports LORVAVEX.ZALBENO.CALCULO.CLASSES
Imports LORVAVEX.ZALBENO.CALCULO.ENUMS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_DRATEREL
        Implements I_FORMULARIO


        ''' <summary>
        ''' Total takes the first non-zero value among Cap1, Cap2 and Cap3, in that order. For
        ''' example, Cap1 = 0, Cap2 = 150 and Cap3 = 80 gives 150. When all three are zero, Total is
        ''' not written and keeps whatever it held before.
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
                MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured entry sets Total to Cap1. Otherwise only a worker with CategoriaFactor "S" is
        ''' charged, and only when the percentage parameter is non-zero. In every other case Total
        ''' is left untouched.
        ''' </summary>
        Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    Dim _importeConcepto As Double
                    _importeConcepto = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If (.Item("58").Capturado) Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalPorcentaje <> 0 Then
                            ' The charge falls only in the period flagged as the start of a month.
                            ' For example, SueldoDiario 500 at 2% gives 500 * 0.02 = 10.
                            If mPERIODO.IsMesInicio Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * (gPARAMS02.CuotaSindicalPorcentaje / 100)
                            End If
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Applies only to workers of company keys "009" or "012" with CategoriaFactor "S". For
        ''' anyone else, Total is left as it was.
        ''' </summary>
        Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' Inside this inner With, leading-dot references resolve to mANUALES, which is
                    ' why every write to the current concept names mCONCEPTOS explicitly.
                    With mANUALES
                        If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                If (mCONCEPTOS.Item("58A").Capturado) Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    ' Periods that do not close the month charge 34.5 each. The
                                    ' month-closing period charges only what is missing to reach
                                    ' 69 this month. For example, an accumulated 34.5 leads to 69
                                    ' - 34.5 = 34.5. An accumulated 69 or more falls to the next
                                    ' branch and charges 0.
                                    If mPERIODO.IsMesFin And (.Item("58A").AcumuladoMensual < 69) Then
                                        mCONCEPTOS.Item("58A").Total = 69 - (.Item("58A").AcumuladoMensual)
                                    ElseIf mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58A").Total = 0
                                    Else
                                        mCONCEPTOS.Item("58A").Total = 34.5
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same top-up scheme as concept "58A", with the same company and category filter, but with
        ''' a monthly target of 5 and a per-period charge of 2.5.
        ''' </summary>
        Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    With mANUALES
                        If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                If (mCONCEPTOS.Item("58B").Capturado) Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    ' At month end the charge is 5 minus the month's accumulated
                                    ' amount in mANUALES. For example, 2.5 accumulated leads to
                                    ' 2.5, and 7 accumulated leads to 0.
                                    If mPERIODO.IsMesFin And (.Item("58B").AcumuladoMensual < 5) Then
                                        mCONCEPTOS.Item("58B").Total = 5 - (.Item("58B").AcumuladoMensual)
                                    ElseIf mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58B").Total = 0
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Total is reset to 0 first. As a result, an uncaptured worker outside category "C", or a
        ''' capture with both Cap1 and Cap2 at zero, always ends at 0 rather than a stale value.
        ''' </summary>
        Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    Dim _importeConcepto As Double
                    _importeConcepto = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("59").Total = 0

                    If (.Item("59").Capturado) Then
                        If .Item("59").Cap1 <> 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        ' Cap2 is treated as a quantity priced at gPARAMS02.Alimentos. For
                        ' example, Cap1 = 0, Cap2 = 3 and Alimentos = 25 gives 75. Cap1 takes
                        ' precedence whenever it is non-zero.
                        ElseIf .Item("59").Cap2 <> 0 Then
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If
                    Else
                        ' Category "C" workers without a capture are charged the sum of the totals
                        ' of concepts "40" and "41", so those must be calculated before this
                        ' method runs.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("59").Total = .Item("40").Total + .Item("41").Total
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Total starts at 0. A captured entry uses Cap1. Otherwise only a category "S" worker in
        ''' company "005" and branch "005" gets the gPARAMS02.SeguroVidaSindicato amount.
        ''' </summary>
        Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        mCONCEPTOS.Item("60A").Total = 0
                        If (mCONCEPTOS.Item("60A").Capturado) Then
                            mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                ' Within With mTRABAJADOR, .ClaveSucursal is the worker's branch
                                ' key, so both the company and the branch must equal "005".
                                If mTRABAJADOR.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                    mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                                End If
                            End If
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' No capture flag is checked. Total is always SueldoDiario times Cap1 plus Cap2, and
        ''' multiplication binds first. For example, SueldoDiario 400, Cap1 = 3 and Cap2 = 100 gives
        ''' 1300. With both captures at zero, Total becomes 0.
        ''' </summary>
        Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        .Item("61").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Purely capture-driven: a captured entry copies Cap1 into Total. Otherwise Total is not
        ''' touched, so it keeps any value set earlier.
        ''' </summary>
        Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Like concept "63", this concept has no calculated amount and only takes Cap1 when
        ''' captured.
        ''' </summary>
        Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' A captured entry uses Cap1. Otherwise a flat 5 is charged to category "S" workers of
        ''' company "001" whose trimmed TipoTrabajador is not exactly "SMA". Other workers keep
        ''' their previous Total, since there is no reset here.
        ''' </summary>
        Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        If (mCONCEPTOS.Item("65A").Capturado) Then
                            mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And Not (mTRABAJADOR.TipoTrabajador.Trim = "SMA") Then
                                mCONCEPTOS.Item("65A").Total = 5
                            End If
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise unchanged.
        ''' </summary>
        Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise unchanged.
        ''' </summary>
        Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise unchanged.
        ''' </summary>
        Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Charged only while concept "56" has a non-zero Total in this calculation, so "56" must
        ''' be computed first. Otherwise Total is forced to 0 regardless of any capture.
        ''' </summary>
        Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                With mPERIODO
                    With mCONCEPTOS
                        ' In this innermost With, leading-dot references resolve to mANUALES, so
                        ' AcumuladoBimestral below is the running amount for the current two-month
                        ' span.
                        With mANUALES
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                ' A capture takes the first non-zero among Cap1, Cap2 and Cap3. If
                                ' all are zero, the final branch assigns Cap1, which is 0 at that
                                ' point.
                                If (mCONCEPTOS.Item("66").Capturado) Then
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
                                    ' The gPARAMS02.PolizaSeguroInfonavit amount is spread evenly
                                    ' over the periods of the two-month span. The closing period
                                    ' charges only the remainder. For example, with a policy of
                                    ' 120 and 4 periods, each period charges 30. At close, 90
                                    ' accumulated gives 30 and 100 accumulated gives 20. Once the
                                    ' accumulated amount reaches the policy, the charge is 0.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        If mPERIODO.IsBimestreFin Then
                                            mCONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit) - .Item("66").AcumuladoBimestral
                                        Else
                                            mCONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre)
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
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' Capture-only concept: Cap1 when Capturado, otherwise Total is left as it was.
        ''' </summary>
        Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

        ''' <summary>
        ''' A captured entry uses Cap1. Otherwise only workers whose trimmed TipoTrabajador begins
        ''' with "SM" are charged, and the amount depends on the company key. Companies other than
        ''' "001", "002" and "004" leave Total unchanged.
        ''' </summary>
        Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    With mTRABAJADOR
                        If (mCONCEPTOS.Item("77").Capturado) Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                        Else
                            ' Mid returns the whole string when it is shorter than two characters,
                            ' so a one-character type never matches "SM".
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                                If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then
                                    ' The charge is 5% of the daily wage times the Total of
                                    ' concept "DNOM", which must already be computed. For example,
                                    ' SueldoDiario 300 and DNOM 15 give 300 * 0.05 * 15 = 225.
                                    mCONCEPTOS.Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * (mCONCEPTOS.Item("DNOM").Total)
                                End If
                                ' Company "004" is charged a flat 284 per period, independent of
                                ' wage or the "DNOM" total.
                                If mTRABAJADOR.ClaveCompania.Trim = "004" Then
                                    mCONCEPTOS.Item("77").Total = 284
                                End If
                            End If
                        End If
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Capture-only concept: Total becomes Cap1 when Capturado, and keeps its earlier value
        ''' otherwise.
        ''' </summary>
        Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If (.Item("78").Capturado) Then
                        .Item("78").Total = .Item("78").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Capture-only concept: Total becomes Cap1 when Capturado, and keeps its earlier value
        ''' otherwise.
        ''' </summary>
        Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If (.Item("78A").Capturado) Then
                        .Item("78A").Total = .Item("78A").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Capture-only concept: Total becomes Cap1 when Capturado, and keeps its earlier value
        ''' otherwise.
        ''' </summary>
        Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If (.Item("79").Capturado) Then
                        .Item("79").Total = .Item("79").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Capture-only concept: Total becomes Cap1 when Capturado, and keeps its earlier value
        ''' otherwise.
        ''' </summary>
        Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If (.Item("80").Capturado) Then
                        .Item("80").Total = .Item("80").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Capture-only concept: Total becomes Cap1 when Capturado, and keeps its earlier value
        ''' otherwise.
        ''' </summary>
        Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If (.Item("81").Capturado) Then
                        .Item("81").Total = .Item("81").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
            End Try
        End Function
    End Class

End Namespace
