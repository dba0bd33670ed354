' Works out payroll deduction concepts 56C to 75 for one worker in one period, each method writing
' only the Total of its own entry in the concepts collection. Most methods copy the captured
' amount Cap1 when the entry is flagged Capturado. A few derive the amount from the worker's
' company, branch, category, worker type and daily wage, from the period's month and bimonth
' flags, from monthly or bimonthly sums kept in the annual collection, and from global parameters
' in gPARAMS02. Some methods read Totals of other concepts (DNOM, DVAC, DPEND, 40, 41 and 56), so
' those must already be filled in the same collection before these run. Every method catches its
' own exception and shows it in a message box, leaving its Total as it stood when the error
' happened.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_MOS : Implements I_FORMULARIO

    ''' <summary>
    ''' The first non-zero capture wins, in the order Cap1, Cap2, Cap3. If all three are zero, Total
    ''' is not assigned and keeps whatever it held before this call.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Example: Cap1 = 0, Cap2 = 150 and Cap3 = 200 give a Total of 150, and Cap3 is
                ' never looked at.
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

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim x As CLS_PERIODO = mPERIODO
                Dim y As CLS_TRABAJADORc = mTRABAJADOR
                Dim z As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' IIf evaluates both parameters and returns an Object, which is converted to
                ' Double here. This factor is read only in the company 012 branch further down.
                Dim vFactor As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A captured entry overrides every rule below, and Cap1 is taken even when it is
                ' zero.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so this reads as (category S, a non-zero
                    ' CuotaSindicalMonto and a company outside 001, 002, 003, 004, 005, 006
                    ' and 012) Or (company 005 outside branch 005). A company 005 worker outside
                    ' branch 005 therefore takes the flat amount whatever the category or the
                    ' amount; branch 005 falls to the month-end rule below. And does not
                    ' short-circuit, so every Trim runs, and a Nothing key throws into the Catch.
                    If y.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (y.ClaveCompania.Trim <> "001" And y.ClaveCompania.Trim <> "002" And y.ClaveCompania.Trim <> "003" And _
                                                              y.ClaveCompania.Trim <> "004" And y.ClaveCompania.Trim <> "005" And y.ClaveCompania.Trim <> "006" And y.ClaveCompania.Trim <> "012") Or (y.ClaveCompania.Trim = "005" And y.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf y.CategoriaFactor.Trim = "S" Then
                        ' Mid(..., 1, 2) takes the first two characters, so any type starting with
                        ' "SM" is excluded. Example: SueldoDiario 300 and DNOM Total 15 give 300 ×
                        ' 0.03 × 15 = 135.
                        If y.ClaveCompania.Trim = "001" And Mid(y.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            .Item("58").Total = (y.SueldoDiario * 0.03) * (.Item("DNOM").Total)
                        End If

                        If y.ClaveCompania.Trim = "002" And Mid(y.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                            .Item("58").Total = (y.SueldoDiario * 0.02) * (.Item("DNOM").Total)
                        End If

                        If y.ClaveCompania.Trim = "003" Then
                            ' Company 003 adds vacation and pending days to the paid days.
                            ' Example: SueldoDiario 300 with DNOM 15, DVAC 2 and DPEND 1 gives 300
                            ' × 0.03 × 18 = 162.
                            .Item("58").Total = (y.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        End If

                        ' Unlike the prefix test used for 001 and 002, this compares the whole
                        ' type, so only exactly "SMA" is excluded.
                        If y.ClaveCompania.Trim = "004" And y.TipoTrabajador.Trim <> "SMA" And x.IsMesInicio Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' At month end the flat amount is charged only when mANUALES shows zero
                        ' accumulated for 58 in the month. If a month-start period has already
                        ' built up an amount, the month-end period leaves the Total unchanged.
                        If y.ClaveCompania.Trim = "004" And y.TipoTrabajador.Trim <> "SMA" And z.Item("58").AcumuladoMensual = 0 And x.IsMesFin Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' For company 005 branch 005, this is the only path that sets the amount,
                        ' and it fires only in a month-end period.
                        If y.ClaveCompania.Trim = "005" And y.ClaveSucursal.Trim = "005" And x.IsMesFin Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        If y.ClaveCompania.Trim = "006" Then
                            .Item("58").Total = (y.SueldoDiario * 0.02) * (.Item("DNOM").Total)
                        End If

                        If y.ClaveCompania.Trim = "012" Then
                            ' Half of the daily factor. Example: if vFactor is 100, the Total is
                            ' 50.
                            .Item("58").Total = vFactor / 2
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim za As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim x As CLS_PERIODO = mPERIODO
                Dim y As CLS_TRABAJADORc = mTRABAJADOR
                ' Only companies 009 and 012 with category S get this deduction. Every other
                ' worker's Total is left untouched, even when the entry is captured.
                If y.ClaveCompania.Trim = "009" Or y.ClaveCompania.Trim = "012" Then
                    If y.CategoriaFactor.Trim = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            ' At month end this tops the month up to 69. Example: 34.5 already
                            ' accumulated gives 34.5, and 50 accumulated gives 19. When 69 or more
                            ' has already accumulated, the condition fails and the Else still
                            ' charges 34.5.
                            If x.IsMesFin And za.Item("58A").AcumuladoMensual < 69 Then
                                .Item("58A").Total = 69 - za.Item("58A").AcumuladoMensual
                            Else
                                .Item("58A").Total = 34.5
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function


    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim za As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim x As CLS_PERIODO = mPERIODO
                Dim y As CLS_TRABAJADORc = mTRABAJADOR
                ' Same structure as 58A, but with a monthly target of 5 and a per-period charge of
                ' 2.5.
                If y.ClaveCompania.Trim = "009" Or y.ClaveCompania.Trim = "012" Then
                    If y.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If x.IsMesFin And za.Item("58B").AcumuladoMensual < 5 Then
                                ' Example: 2.5 already accumulated at month end gives 2.5, and 4
                                ' accumulated gives 1.
                                .Item("58B").Total = 5 - za.Item("58B").AcumuladoMensual
                            Else
                                .Item("58B").Total = 2.5
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vFactor As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Resetting first ensures that a non-captured worker outside category C ends at 0
                ' rather than keeping a prior value.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is multiplied by gPARAMS02.Alimentos. Example: Cap2 = 10 with
                        ' Alimentos = 25 gives 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Concepts 40 and 41 must already hold this period's Totals, or their
                        ' stale values are summed.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim y As CLS_TRABAJADORc = mTRABAJADOR
                ' Starts from 0, so any worker who is neither captured nor category S in company
                ' 005 branch 005 ends with no charge.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf y.CategoriaFactor.Trim = "S" AndAlso (y.ClaveCompania.Trim = "005" And y.ClaveSucursal.Trim = "005") Then
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim x As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Runs with no Capturado check, so the Total is recomputed on every call. Example:
                ' SueldoDiario 300, Cap1 = 2 and Cap2 = 100 give 300 × 2 + 100 = 700. With both
                ' captures at zero, the Total is 0.
                .Item("61").Total = x.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only concept: when the entry is not captured, Total is not assigned and
                ' keeps its prior value. The same pattern repeats in 65, 65B, 65C, 65F and 67 to
                ' 75.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' No worker or period field is read here. The deduction comes only from the
                ' captured Cap1.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim y As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' A flat 5 per period for category S workers of company 001 whose type is not
                    ' exactly "SMA". Others keep their prior Total.
                    If y.CategoriaFactor.Trim = "S" And y.ClaveCompania.Trim = "001" And y.TipoTrabajador.Trim <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same copy-only rule. An uncaptured entry is left as it was.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same copy-only rule as 63, keyed on "65C".
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same copy-only rule as 63, keyed on "65F".
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function


    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim x As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim yz As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' Concept 56 must already be computed. Whenever its Total is zero, this deduction
                ' is forced to 0, even if 66 was captured.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' Reached only when Cap1, Cap2 and Cap3 are all zero, so this assigns
                            ' zero.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Spreads the policy evenly over the bimonth's periods, and the
                        ' bimonth-end period charges whatever remains. Example: a policy of 30
                        ' over 4 periods charges 7.5 per period. At the end with 22.5 accumulated
                        ' it charges 7.5, and once 30 has accumulated it charges 0.
                        If yz.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If x.IsBimestreFin Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - yz.Item("66").AcumuladoBimestral
                            Else
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / x.PeriodosBimestre
                            End If
                        Else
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

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "67".
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "68".
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "68A".
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "69".
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "70".
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "71D". Uncaptured entries keep their prior Total.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "72".
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "73".
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "74".
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copy-only, keyed on "75". Like the other copy-only methods, it reads nothing
                ' from the worker or the period.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

End Class
