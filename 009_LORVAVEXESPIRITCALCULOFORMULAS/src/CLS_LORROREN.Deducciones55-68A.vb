' Computes the deduction concepts numbered 55 through 68A for one worker in one pay period. Each
' method writes its result into the Total of its own entry in the concept collection passed in.
' Most methods follow one pattern: when the entry is marked Capturado, a manually entered Cap
' value becomes the Total; otherwise a rule built from worker fields, period flags and the global
' parameters in gPARAMS02 decides it, and some leave the Total untouched. Several methods read
' Totals that other concepts produced (51, 40, 41, DNOM, DVAC, 56), so those concepts must be
' calculated first; d_66 in particular relies on concept 56 already holding this period's value.
' Each method catches any exception and shows its message, prefixed with a method label, in a
' message box instead of rethrowing it.
Imports System.Windows.Forms

Imports MinetraLogic

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Concept 55 takes Cap1 when captured; otherwise it delegates to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia. That call receives the worker and period keys, the
    ''' PERC total, a base made from the 51, 51B and 51C totals, the 51A and 52 totals, and the NOGR
    ''' total.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("55").Capturado Then
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        ' The base adds three related totals. For example, 51 = 4000, 51B = 500
                        ' and 51C = 0 give a TotalBase of 4500.
                        Dim TotalBase As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total

                        ' The kardex load happens only on the calculated path, so a captured value
                        ' skips it. The load must stay ahead of the shared calculation call below.
                        mTRABAJADOR.LoadKardexBasico()

                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(mPERIODO.TipoNomina), mPERIODO.Clave, mCONCEPTOS.Item("PERC").Total, TotalBase, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 56 takes the first nonzero captured Cap value when captured. Otherwise it derives
    ''' the deduction from a day count and the worker's credit type, where only types 1 through 4
    ''' produce a value. The mANUALES, mSALDOS and mTIEMPoEXTRA arguments are accepted but not read
    ''' here.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oConcepto As CLS_CONCEPTO
        Try

            oPeriodo = mPERIODO
            oTrabajador = mTRABAJADOR
            Dim dblDivisor As Double = 0
            ' The divisor is 30 when the trimmed CategoriaFactor is "C"; otherwise it is the real
            ' length of the month in which the period starts. For example, a non-"C" worker whose
            ' period starts in a 31-day month gets 31. Only credit type 2 uses this divisor.
            dblDivisor = IIf(oTrabajador.CategoriaFactor.Trim = "C", 30, System.DateTime.DaysInMonth(oPeriodo.FechaInicial.Year, oPeriodo.FechaInicial.Month))
            Dim resFDI As Integer = 0
            ' resFDI adds one extra day to the non-proportional day count only when all of these
            ' hold: the starting month has 31 days, the period category begins with Q or M, the
            ' period closes the month, CategoriaFactor equals "C" exactly (untrimmed, unlike
            ' above), and PagoConfianza is set.
            If System.DateTime.DaysInMonth(oPeriodo.FechaInicial.Year, oPeriodo.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then

                resFDI = 1

            End If

            oConcepto = mCONCEPTOS.Item("56")
            With oConcepto
                ' A captured entry may carry its amount in any of the three Cap slots. The first
                ' nonzero one wins, and all zeros give a Total of 0.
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

                    ' A Tipo_mov_infonavit of 1 forces zero before the credit type is considered.
                    ' A TipoCredito outside 1 to 4 leaves the Total as it already was.
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        .Total = 0
                    ElseIf mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        Dim dblFactor As Double
                        ' In proportional mode the day factor starts at DiasCalculoInfonavit. The
                        ' code then subtracts one day for every absence row and every incapacity
                        ' row dated from FechaIniciaCredito through the period's FechaFinal, and
                        ' clamps the result at zero. For example, 15 days with 2 absences and 1
                        ' incapacity gives 12.
                        If mTRABAJADOR.InfonavitProporcional Then
                            dblFactor = mTRABAJADOR.DiasCalculoInfonavit
                            'Busca Faltas 
                            Dim dt As DataRow()
                            Dim strFiltro As String
                            ' Only absence rows whose tipo is one of the five listed letters are
                            ' counted. The dates are written into the filter text in dd/MM/yyyy
                            ' form.
                            strFiltro = "(cve146='" & oTrabajador.Clave.Trim _
                                        & "') and (fha194>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") _
                                        & "') and (tipo IN ('F','O','P','R','S'))"
                            dt = gdtFALTAS.Select(strFiltro)

                            Dim aux = dt.Length

                            ' Incapacity rows are filtered the same way on their own column names,
                            ' with their own set of tipo codes.
                            strFiltro = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim _
                                        & "') and (FECHA>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") _
                                        & "' and FECHA<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") _
                                        & "') and (tipo in ('I','M','T'))"
                            dt = gdtINCAPACIDADES.Select(strFiltro)

                            aux += dt.Length

                            dblFactor -= aux
                            If dblFactor <= 0 Then dblFactor = 0
                        Else
                            ' In non-proportional mode the factor is the sum of the paid-day
                            ' concepts DNOM, DVAC, DIASC, DPEND and SEPD, plus resFDI. These
                            ' concepts must already be calculated for this worker.
                            dblFactor = (mCONCEPTOS.Item("DNOM").Total) + (mCONCEPTOS.Item("DVAC").Total) + (mCONCEPTOS.Item("DIASC").Total) + (mCONCEPTOS.Item("DPEND").Total) + mCONCEPTOS.Item("SEPD").Total
                            dblFactor += resFDI
                        End If
                        Dim mISS, mISV As Double

                        ' Credit types 1 and 4 deduct a percentage of SueldoIntegrado for each
                        ' counted day.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            Dim dblUMI As Double
                            Dim porcentajeFactor As Double = 0


                            ' For credits granted on or before the cutoff, the percentage comes
                            ' from the gdtDESCUENTOsINFONAVIT table. The row is chosen by how many
                            ' times the reference daily value fits into SueldoIntegrado. The
                            ' reference value is UMA_Diario when the concept's AplicaUma is "SI",
                            ' and SalarioMinimoDf otherwise. Later credits use ValorCredito
                            ' directly as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                dblUMI = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf)
                                Dim SMIxVeces As Double = mTRABAJADOR.SueldoIntegrado / dblUMI

                                Dim arrFactores As DataRow()

                                ' The range test excludes the lower bound and includes the upper
                                ' one. For example, a ratio of 2.5 matches a row spanning 2 to 3.
                                ' If no row matches, porcentajeFactor stays 0 and the deduction
                                ' becomes 0.
                                arrFactores = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SMIxVeces & " AND Rango_superior >= " & SMIxVeces)

                                If arrFactores.Length > 0 Then
                                    ' ValorCredito values of 20, 25 and 30 pick the matching
                                    ' column of the table row; any other value is used as the
                                    ' percentage itself.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        porcentajeFactor = arrFactores(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        porcentajeFactor = arrFactores(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        porcentajeFactor = arrFactores(0)("30%")
                                    Else
                                        porcentajeFactor = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcentajeFactor = mTRABAJADOR.ValorCredito
                            End If


                            ' For example, a percentage of 20, a SueldoIntegrado of 300 and a
                            ' factor of 15 days give 20 * (300 * 15) / 100 = 900.
                            .Total = porcentajeFactor * (mTRABAJADOR.SueldoIntegrado * dblFactor) / 100
                            mISS = mTRABAJADOR.SueldoIntegrado
                            mISV = porcentajeFactor / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Credit type 2 prorates a fixed monthly amount by day. For example, a
                            ' ValorCredito of 3000, a divisor of 30 and 15 days give 1500.
                            .Total = (mTRABAJADOR.ValorCredito / dblDivisor) * dblFactor
                            mISV = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then


                            ' Credit type 3 multiplies ValorCredito either by FactorSubcidio, when
                            ' that parameter is positive, or by the reference daily value. It
                            ' spreads twice that product over the period's Dias_Bim days and then
                            ' multiplies by the day factor.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim dblFactorSubsidio As Double = gPARAMS02.FactorSubcidio

                                .Total = dblFactorSubsidio * mTRABAJADOR.ValorCredito * 2 / oPeriodo.Dias_Bim * dblFactor
                                mISV = dblFactorSubsidio * mTRABAJADOR.ValorCredito / 30
                            Else
                                Dim dblUMI As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' For example, a reference value of 100, a ValorCredito of 20,
                                ' Dias_Bim of 61 and 15 days give 100 * 20 * 2 / 61 * 15, about
                                ' 983.61.
                                .Total = dblUMI * mTRABAJADOR.ValorCredito * 2 / oPeriodo.Dias_Bim * dblFactor
                                mISV = dblUMI * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56B is set only from Cap1 when captured; otherwise its Total is left unchanged.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56A ignores the Capturado flag and takes the first nonzero Cap value. When all three
    ''' are zero, the existing Total is kept rather than reset.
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
    ''' Concept 56C follows the same first-nonzero Cap rule as 56A and also keeps its Total when all
    ''' slots are zero. The extra collection arguments are not read.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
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
    ''' Concept 58 takes Cap1 when captured. Otherwise, only for workers whose CategoriaFactor
    ''' begins with "S", it prorates the monthly CuotaSindicalMonto over the actual days of the
    ''' month and charges the days paid in DNOM, DVAC and DPEND.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Dividir As Double
        Try
            With mCONCEPTOS
                ' The proration uses the calendar length of the month in which the period starts,
                ' not a fixed 30.
                Dim dblDias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dividir = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                        ' For example, a monthly amount of 310 in a 31-day month with 15 paid days
                        ' gives 310 / 31 * 15 = 150.
                        .Item("58").Total = (gPARAMS02.CuotaSindicalMonto / dblDias) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58A takes Cap1 when captured. Otherwise it charges the fixed amount 34.5 to workers
    ''' whose trimmed TipoTrabajador is a single letter found in "SAK".
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    .Item("58A").Total = .Item("58A").Cap1
                ElseIf mTRABAJADOR.TipoTrabajador.Trim.Length = 1 AndAlso InStr("SAK", mTRABAJADOR.TipoTrabajador.Trim) > 0 Then
                    .Item("58A").Total = 34.5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58B applies only to the two listed company keys with a trimmed CategoriaFactor of
    ''' "S"; for anyone else the Total is untouched.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        ' At month end the charge tops the monthly accumulated amount up to 5;
                        ' every other period charges 2.5. For example, 2.5 already accumulated
                        ' gives 2.5, 0 accumulated gives 5, and an accumulated amount of 5 or more
                        ' falls to the 2.5 branch.
                        If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                        Else
                            .Item("58B").Total = 2.5
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 59 is reset to zero first, so a worker who matches no rule ends with 0 and not a
    ''' value left over.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim dblUMI As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("59").Total = 0

                If .Item("59").Capturado Then
                    ' Cap1 is a direct amount, while Cap2 is a quantity multiplied by the
                    ' Alimentos parameter. For example, a Cap2 of 10 with Alimentos at 25 gives
                    ' 250.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' This matches whole codes in the comma-separated list.
                    If InStr(",CEN,CJH,CAM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") > 0 Then
                        ' The deduction equals the sum of concepts 40 and 41, so both must be
                        ' calculated before this method runs.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60A is reset to zero, then takes Cap1 when captured. Otherwise SeguroVidaSindicato
    ''' applies only to "S" category workers of the listed company and branch key pair.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 61 is always computed and ignores Capturado. Cap1 counts days of SueldoDiario and
    ''' Cap2 adds a flat amount. For example, a daily salary of 400, 2 days and 100 give 900.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc
        Try
            oTrabajador = mTRABAJADOR
            With mCONCEPTOS
                .Item("61").Total = oTrabajador.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 63 only accepts a captured Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65 only accepts a captured Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65A takes Cap1 when captured. Otherwise it charges a flat 5 to "S" category workers
    ''' of company key "001", except those whose TipoTrabajador is "SMA".
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else

                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 65B only accepts a captured Cap1 and never computes a value of its own.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65C only accepts a captured Cap1 and never computes a value of its own.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    ''' <summary>
    ''' Concept 65F only accepts a captured Cap1 and never computes a value of its own.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 is charged only when concept 56 has a nonzero Total, so d_56 must run before this
    ''' method. A zero credit deduction forces this concept to zero, even when values were captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The outer block on mPERIODO adds nothing to the inner calls, which all name their
            ' objects explicitly.
            With mPERIODO

                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' This branch is reached only when all three Cap values are zero,
                                ' so it yields 0.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' The uncaptured charge spreads PolizaSeguroInfonavit evenly over the
                            ' bimester's periods, and the last period charges whatever remains.
                            ' For example, a premium of 60 over 4 periods charges 15 each. At
                            ' bimester end with 45 accumulated, the charge is 15. Once the
                            ' accumulated amount reaches the premium, the charge is 0.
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
        End Try
    End Function

    ''' <summary>
    ''' Concept 67 only accepts a captured Cap1; otherwise its Total is left as it was.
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
        End Try
    End Function

    ''' <summary>
    ''' Concept 68 only accepts a captured Cap1; otherwise its Total is left as it was.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Concept 68A only accepts a captured Cap1; otherwise its Total is left as it was.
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
        End Try
    End Function

End Class
