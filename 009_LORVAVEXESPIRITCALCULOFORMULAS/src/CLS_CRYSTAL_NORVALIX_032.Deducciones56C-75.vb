' Computes payroll deduction concepts for one worker, with one method per concept code. Each
' method writes its result only into the Total of its entry in mCONCEPTOS. Inputs are the entry's
' captured values Cap1 to Cap3 and its Capturado flag, worker attributes such as company, branch,
' category, type and daily salary, period flags, monthly or bimonthly accumulated amounts in
' mANUALES, and global parameters in gPARAMS02. Several methods read Totals of other concepts
' (DNOM, DVAC, DPEND, 40, 41, 56), so those concepts must be calculated first. Any exception is
' caught and shown in a message box, and the Total keeps whatever it held before the failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_NORVALIX_032

    Implements I_FORMULARIO

#Region "Nominas 032"


    ''' <summary>
    ''' Takes the first nonzero captured value in the order Cap1, Cap2, Cap3, without checking
    ''' Capturado. For example, Cap1 = 0, Cap2 = 120 and Cap3 = 80 give 120. If all three are zero,
    ''' Total is not touched.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                Else
                    If .Item("56C").Cap2 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap2
                    Else
                        If .Item("56C").Cap3 <> 0 Then
                            .Item("56C").Total = .Item("56C").Cap3
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim SMG As Double

        Try

            With mCONCEPTOS
                ' Picks the daily UMA when the concept is flagged AplicaUma = "SI", otherwise the
                ' minimum wage. Only the company 012 rule below uses this value. IIf evaluates
                ' both arguments whichever one it returns.
                SMG = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' A captured amount overrides every rule below it.
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf ((mTRABAJADOR.CategoriaFactor.Trim = "S") And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005")) Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                Else
                    ' Company-specific rules for category S. They are separate Ifs, so a later
                    ' match overwrites an earlier one. If none matches, Total is left unchanged.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Mid(...,1,2) takes the first two characters of the trimmed worker type,
                        ' so any type starting with "SM" is excluded. Example: daily salary 300
                        ' and DNOM total 15 give 300 * 0.03 * 15 = 135.
                        If (mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                        End If

                        ' Same shape as company 001 but at 2%: 300 * 0.02 * 15 = 90.
                        If (mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM") Then
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                        End If

                        If (mTRABAJADOR.ClaveCompania.Trim = "003") Then
                            ' Company 003 applies 3% to the days from DNOM, DVAC and DPEND
                            ' combined. For example, 12 + 2 + 1 = 15 days at 300 gives 135. It has
                            ' no worker-type exclusion.
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        End If
                        ' Company 004 compares the full type against "SMA" rather than a prefix.
                        ' This rule charges the flat fee in a month's first period.
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio = True Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        ' At month end the fee is charged again only when nothing has yet
                        ' accumulated for concept 58 in the month. Both 004 rules may match the
                        ' same period and set the same value.
                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin = True Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        If (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin = True) Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        If (mTRABAJADOR.ClaveCompania.Trim = "006") Then
                            .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                        End If
                        If (mTRABAJADOR.ClaveCompania.Trim = "012") Then
                            ' Half the daily base chosen on the SMG line. For example, SMG 200
                            ' gives 100.
                            .Item("58").Total = SMG / 2
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Applies only to category S at companies 009 or 012; for anyone else Total is
                ' left unchanged.
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado = True Then
                        .Item("58A").Total = .Item("58A").Cap1
                    ElseIf mPERIODO.IsMesFin = True And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                        .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                    Else
                        .Item("58A").Total = 34.5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same scheme as 58A with a monthly target of 5 and a per-period charge of 2.5.
                ' For example, at month end with 2.5 accumulated the charge is 2.5, and with 1
                ' accumulated it is 4.
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado = True Then
                        .Item("58B").Total = .Item("58B").Cap1
                    ElseIf mPERIODO.IsMesFin = True And mANUALES.Item("58B").AcumuladoMensual < 5 Then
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

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SMG As Double

        Try

            With mCONCEPTOS
                SMG = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Reset first, so a worker matching no branch ends with 0 rather than a previous
                ' value.
                .Item("59").Total = 0

                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        If .Item("59").Cap2 <> 0 Then
                            ' When Cap1 is zero, Cap2 is multiplied by gPARAMS02.Alimentos. For
                            ' example, Cap2 = 10 and Alimentos = 25 give 250. If both captures are
                            ' zero the result is 0.
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Uncaptured category C workers are charged the sum of the Totals of
                        ' concepts 40 and 41, which must already be computed.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Reset to 0 so that only a captured value or the branch rule below leaves a
                ' nonzero amount.
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf (mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005")) Then
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try


    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Recomputed on every call without checking Capturado. Cap1 is multiplied by the
                ' daily salary and Cap2 is added as a fixed amount. For example, salary 300, Cap1
                ' = 2 and Cap2 = 100 give 700.
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Captured-only pattern shared by most of the remaining concepts. Unlike 59 and
                ' 60A, Total is not reset to 0 when nothing is captured.
                If .Item("63").Capturado = True Then
                    .Item("63").Total = .Item("63").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try

    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Same captured-only rule as 63, applied to concept 65.
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                ' A captured Cap1 wins. Otherwise category S workers of company 001 whose type is
                ' not exactly "SMA" pay a flat 5, and everyone else keeps the current Total.
                If .Item("65A").Capturado = True Then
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

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Captured-only: Cap1 is copied when Capturado is True, and Total is not touched
                ' otherwise.
                If .Item("65B").Capturado = True Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only, like 65B; an uncaptured 65C keeps its existing Total.
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only, like 65C; an uncaptured 65F keeps its existing Total.
                If .Item("65F").Capturado = True Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function


    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Inside the inner With, leading dots refer to mCONCEPTOS, so the period is always
            ' referenced explicitly as mPERIODO.
            With mPERIODO
                With mCONCEPTOS
                    ' Concept 66 applies only while concept 56 has a nonzero Total in this run, so
                    ' 56 must be calculated before 66. Otherwise 66 is forced to 0.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado = True Then
                            ' Takes the first nonzero capture in the order Cap1, Cap2, Cap3. When
                            ' all are zero the final Else assigns Cap1, which is 0.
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


                            ' Spreads the premium gPARAMS02.PolizaSeguroInfonavit over the
                            ' bimester. For example, a premium of 30 over 4 periods charges 7.5
                            ' per period. At bimester end it charges the remainder, so 25
                            ' accumulated gives 5. Once the accumulated amount reaches the
                            ' premium, the charge is 0.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin = True Then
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

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only: concept 67 takes Cap1 when captured and otherwise keeps its
                ' Total.
                If .Item("67").Capturado = True Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only: concept 68 takes Cap1 when captured and otherwise keeps its
                ' Total.
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try


    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only: concept 68A takes Cap1 when captured and otherwise keeps its
                ' Total.
                If .Item("68A").Capturado = True Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try


    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS
                ' Captured-only: concept 69 takes Cap1 when captured and otherwise keeps its
                ' Total.
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try


    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only: concept 70 takes Cap1 when captured and otherwise keeps its
                ' Total.
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try


    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only: concept 71D takes Cap1 when captured and otherwise keeps its
                ' Total.
                If .Item("71D").Capturado = True Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only: concept 72 takes Cap1 when captured and otherwise keeps its
                ' Total.
                If .Item("72").Capturado = True Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try


    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only: concept 73 takes Cap1 when captured and otherwise keeps its
                ' Total.
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function


    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                ' Captured-only: concept 74 takes Cap1 when captured and otherwise keeps its
                ' Total.
                If .Item("74").Capturado = True Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function


    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only: concept 75 takes Cap1 when captured and otherwise keeps its
                ' Total. It does not depend on the comedor amount computed for concept 59.
                If .Item("75").Capturado = True Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function
#End Region


End Class
