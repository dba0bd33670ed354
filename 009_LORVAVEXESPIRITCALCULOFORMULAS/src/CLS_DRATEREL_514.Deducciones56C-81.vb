' Computes the Total of each deduction concept in a payroll run, one method per concept key, by
' writing into the entry of mCONCEPTOS looked up by that key. Most methods copy Cap1 into Total
' when the entry's Capturado flag is set and otherwise leave Total as it was. A few derive an
' amount from worker fields (CategoriaFactor, ClaveCompania, ClaveSucursal, TipoTrabajador,
' SueldoDiario), from period flags, from accumulations held in mANUALES or from global parameters
' in gPARAMS02. Some methods read the Totals of other concepts ("40", "41", "56", "DNOM"), so
' those must already be computed when these run. Every method catches any exception, shows its
' message in a MessageBox prefixed by a label, and does not rethrow, so a failure leaves the
' concept's Total at whatever value it held at that moment.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CORE
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CONCEPTO_ZONA

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' Capturado is not consulted. Total takes the first nonzero of Cap1, Cap2 and Cap3, in that
    ''' order: Cap1=0, Cap2=150 and Cap3=80 give 150. When all three are zero, Total is not assigned
    ''' and keeps its prior value.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, _
                                                   mPERIODO As CLS_PERIODO, _
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If (.Item("56C").Cap1 <> 0) Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf (.Item("56C").Cap2 <> 0) Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf (.Item("56C").Cap3 <> 0) Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function


    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim MontoBase As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A captured value wins. Otherwise only a worker whose trimmed CategoriaFactor is
                ' "S", with a nonzero CuotaSindicalPorcentaje, is charged, and only in a period
                ' where IsMesInicio is true. For example, SueldoDiario 400 at 2.5 percent gives
                ' 400 * 0.025 = 10. In every other case Total is not written here and keeps
                ' whatever it held before.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalPorcentaje <> 0 Then
                    If mPERIODO.IsMesInicio Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * (gPARAMS02.CuotaSindicalPorcentaje / 100)
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, _
                        mPERIODO As CLS_PERIODO, _
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES

                    With mPERIODO
                        ' Only the innermost With supplies leading-dot members, so .ClaveCompania
                        ' and .CategoriaFactor below read mTRABAJADOR. The concepts, the annual
                        ' collection and the period must therefore be named explicitly.
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' An uncaptured charge spreads a monthly target of 69.
                                        ' Each period that is not the month end charges 34.5, and
                                        ' the period with IsMesFin charges what the month's
                                        ' AcumuladoMensual still lacks of 69. With two periods,
                                        ' the first charges 34.5 and the month end charges 69 -
                                        ' 34.5 = 34.5. If the accumulation has already reached 69,
                                        ' the month end charges 0.
                                        If mPERIODO.IsMesFin = True And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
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
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                mPERIODO As CLS_PERIODO, _
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES

                    With mPERIODO
                        ' As in d_58A, the innermost With makes the leading-dot members read
                        ' mTRABAJADOR, so the same companies "009" and "012" and category "S" are
                        ' filtered here.
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        ' Same month spreading with a target of 5. Periods before
                                        ' the month end charge 2.5 each. At the month end, an
                                        ' accumulation of 2.5 yields 5 - 2.5 = 2.5, and an
                                        ' accumulation of 7 falls to the ElseIf and yields 0.
                                        If mPERIODO.IsMesFin = True And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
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
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim MontoBase As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Resetting to 0 first means that a captured entry with both Cap1 and Cap2 zero,
                ' or an uncaptured worker outside category "C", ends this run with 0 rather than a
                ' value left from before.
                .Item("59").Total = 0
                If .Item("59").Capturado Then

                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ' Cap2 is a count multiplied by the Alimentos parameter: Cap2=3 with
                    ' Alimentos=45 gives 135. Cap1 takes precedence whenever it is nonzero.
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' An uncaptured worker in category "C" is charged the sum of the already
                    ' computed Totals of concepts "40" and "41". Those methods must run before
                    ' this one, or their current Totals are used as they stand.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, _
            mPERIODO As CLS_PERIODO, _
            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Reset so that a worker who is not captured and does not meet the category,
                ' company and branch test ends with 0.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then

                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    With mTRABAJADOR
                        If .CategoriaFactor.Trim = "S" Then
                            ' Both the trimmed ClaveCompania and the trimmed ClaveSucursal must
                            ' equal "005". The amount is the flat SeguroVidaSindicato parameter,
                            ' with no proration by period.
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If
                        End If
                    End With

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' There is no Capturado check, so Total is always overwritten as SueldoDiario
                    ' * Cap1 + Cap2. SueldoDiario 300 with Cap1 2 and Cap2 50 gives 650. With both
                    ' Cap1 and Cap2 zero, Total becomes 0.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured entry is charged, with Cap1. When Capturado is not set, Total is
                ' left untouched and keeps any value it already held; no reset to 0 happens as in
                ' d_59 and d_60A.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is copied even when it is zero, so a captured entry with Cap1 0 sets Total
                ' to 0.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                               mPERIODO As CLS_PERIODO, _
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else

                    With mTRABAJADOR
                        ' All three conditions are checked on trimmed values. A category "S"
                        ' worker at company "001" whose TipoTrabajador is exactly "SMA" gets no
                        ' automatic charge, while any other type gets the fixed 5. Workers who
                        ' fail the test keep their prior Total.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End With
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, _
                   mPERIODO As CLS_PERIODO, _
                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-only rule, with Cap1 as the amount.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is copied unchanged, with no rounding, scaling or sign change.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES

                        ' Concept "56" must be computed before this method. Whenever its Total is
                        ' zero, this concept is forced to 0, even if it was captured.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("66").Capturado Then
                                ' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3.
                                ' When all are zero, the final branch assigns Cap1, which is then
                                ' 0.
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
                                ' An uncaptured charge spreads PolizaSeguroInfonavit over the
                                ' periods of a bimestre, and the period with IsBimestreFin charges
                                ' what remains. With a poliza of 30 and PeriodosBimestre 4, the
                                ' first three periods charge 7.5 each, so the accumulation is
                                ' 22.5, and the bimestre end charges 30 - 22.5 = 7.5. Once the
                                ' bimestral accumulation reaches the poliza, every later period
                                ' charges 0.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                    If mPERIODO.IsBimestreFin = True Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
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
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Cap1 is read, unlike d_66, which falls through to Cap2 and Cap3.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' No worker, company or period condition applies. A captured amount is charged in
                ' whichever period it is captured.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                   mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, _
                           mPERIODO As CLS_PERIODO, _
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, _
                          mPERIODO As CLS_PERIODO, _
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, _
                          mPERIODO As CLS_PERIODO, _
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, _
                         mPERIODO As CLS_PERIODO, _
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, _
                       mPERIODO As CLS_PERIODO, _
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid is 1-based, so this tests the first two characters of the trimmed
                        ' TipoTrabajador for "SM". The test includes type "SMA", which d_65A
                        ' excludes.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Companies "001" and "002" pay 5 percent of SueldoDiario for each
                                ' unit in the Total of concept "DNOM", which must be computed
                                ' before this runs: SueldoDiario 500 with DNOM 15 gives 500 * 0.05
                                ' * 15 = 375.
                                mCONCEPTOS.Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            ' Company "004" pays a flat 284 per period, whatever the salary. An
                            ' "SM" worker at any other company gets no automatic charge and keeps
                            ' the prior Total.
                            If .ClaveCompania.Trim = "004" Then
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

    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, _
                           mPERIODO As CLS_PERIODO, _
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' As with the other captured-only concepts, neither the worker's category nor the
                ' company is examined.
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc, _
                                       mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 alone decides the amount. The period argument is not consulted, so the same
                ' captured value is charged whichever period is being calculated.
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

End Class
