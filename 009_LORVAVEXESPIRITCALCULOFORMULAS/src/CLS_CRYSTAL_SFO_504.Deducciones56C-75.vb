' Computes payroll deduction concepts 56C through 75 for one worker and period. Each function
' reads the worker, the period flags and the global parameters in gPARAMS02, then writes its
' result into the Total of its own item in mCONCEPTOS. A captured value takes precedence over any
' computed rule, and many concepts are capture-only. Some results read totals that must already be
' filled: 58 reads DNOM, DVAC and DPEND, 59 reads 40 and 41, and 66 reads 56. Each function traps
' its own exceptions and shows them in a message box, so a failing concept keeps whatever Total it
' had and the caller carries on.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_504 : Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the total without checking Capturado. With
    ''' Cap1 = 0, Cap2 = 150 and Cap3 = 200 the total is 150. When all three are zero, Total is not
    ''' touched and keeps its value from before the call.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then : .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then : .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then : .Item("56C").Total = .Item("56C").Cap3
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues. Unlike 59 or 60A, Total is not reset first, so a worker who matches no branch
    ''' below keeps the prior Total of 58. A captured Cap1 wins even when it is zero.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UMA_DIARIO As Double
                ' Base used only for company 012: the daily UMA when the concept's AplicaUma is
                ' "SI", otherwise the minimum wage parameter. IIf evaluates both arguments before
                ' choosing.
                UMA_DIARIO = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("58").Capturado Then : .Item("58").Total = .Item("58").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                        (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And
                            mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005" Then
                    ' VB's And binds tighter than Or, so this branch fires when (category S, a
                    ' nonzero CuotaSindicalMonto and a company outside the listed seven) or when
                    ' company 005 is paired with a branch other than 005. The second case
                    ' needs neither category S nor a nonzero amount. Company 005's branch 005
                    ' reaches the month-end rule below.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Multiplies the daily salary by a rate and by days already counted in the day
                    ' concepts. For example, SueldoDiario 300 at 3 % with DNOM 15 gives 300 × 0.03
                    ' × 15 = 135. Companies 001 and 002 skip worker types whose first two
                    ' characters are SM. These If lines are independent, but each tests a
                    ' different company, so only one formula applies; the two company 004 lines
                    ' set the same amount.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    ' Company 003 also counts vacation and pending days. With SueldoDiario 300,
                    ' DNOM 12, DVAC 2 and DPEND 1, the dues are 300 × 0.03 × 15 = 135.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    ' Company 004 charges the fixed amount in the first period of the month. The
                    ' next line charges it at month end only if the monthly accumulation of 58 in
                    ' mANUALES is still zero, so a month whose opening period carried no charge
                    ' still gets one.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ' Company 005 reaches this line only for branch 005 in category S, because
                    ' every other branch of 005 took the fixed-amount branch above. Here the
                    ' charge falls only in the month-end period.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    ' Half the base chosen above, so a base of 100 gives 50 per period.
                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then .Item("58").Total = UMA_DIARIO / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance, applied only to category S workers of companies 009 and 012; everyone else
    ''' keeps their prior Total. The target is 69 per month.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mANUALES58A As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO58A As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR58A As CLS_TRABAJADORc = mTRABAJADOR

                If (mTRABAJADOR58A.ClaveCompania.Trim = "009" Or mTRABAJADOR58A.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR58A.CategoriaFactor.Trim = "S" Then
                    ' A captured Cap1 wins. Otherwise, at month end the charge tops the monthly
                    ' accumulation up to 69: with 20 accumulated it is 69 - 20 = 49, and with 34.5
                    ' accumulated it is 34.5.
                    If .Item("58A").Capturado Then : .Item("58A").Total = .Item("58A").Cap1
                    ElseIf mPERIODO58A.IsMesFin And mANUALES58A.Item("58A").AcumuladoMensual < 69 Then : .Item("58A").Total = 69 - mANUALES58A.Item("58A").AcumuladoMensual
                    Else
                        ' Reached outside month end, and also at month end once the accumulation
                        ' is already 69 or more, so that period still takes 34.5.
                        .Item("58A").Total = 34.5
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as 58A, with a monthly target of 5 and 2.5 per period. At month end with 2.5
    ''' accumulated the charge is 5 - 2.5 = 2.5; with nothing accumulated it is 5.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mANUALES58B As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO58B As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR58B As CLS_TRABAJADORc = mTRABAJADOR

                If (mTRABAJADOR58B.ClaveCompania.Trim = "009" Or mTRABAJADOR58B.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR58B.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado Then : .Item("58B").Total = .Item("58B").Cap1
                    ElseIf mPERIODO58B.IsMesFin And mANUALES58B.Item("58B").AcumuladoMensual < 5 Then : .Item("58B").Total = 5 - mANUALES58B.Item("58B").AcumuladoMensual
                    Else
                        ' Also taken at month end when the accumulation has already reached 5.
                        .Item("58B").Total = 2.5
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Canteen deduction. Total is cleared first, so a worker who has no capture and is not in
    ''' category C ends with 0.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UMA_DIARIO As Double
                UMA_DIARIO = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a count priced by gPARAMS02.Alimentos, so 10 × 25 = 250. Cap1
                        ' takes precedence when both are nonzero.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Category C workers without a capture pay the sum of concepts 40 and 41, so
                    ' those totals must already hold this period's values.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is cleared first. Apart from a capture, only category S workers of company 005, branch
    ''' 005 get the SeguroVidaSindicato parameter amount.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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

    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Computed on every call regardless of Capturado. Cap1 counts days of salary and
                ' Cap2 adds a fixed amount, so SueldoDiario 400 with Cap1 2 and Cap2 100 gives
                ' 900. With both captures at zero the total is 0.
                .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Capture-only: without Capturado nothing is written and Total keeps its earlier value.
    ''' Concepts 65, 65B, 65C, 65F and 67 to 75 below work the same way.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then : .Item("63").Total = .Item("63").Cap1 : End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then : .Item("65").Total = .Item("65").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Apart from a capture, category S workers of company 001 whose type is not SMA pay a fixed 5
    ''' per period; others keep their prior Total.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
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

    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then : .Item("65B").Total = .Item("65B").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then : .Item("65C").Total = .Item("65C").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then : .Item("65F").Total = .Item("65F").Cap1 : End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance applies only while concept 56 has a nonzero Total for this period, so 56
    ''' must be computed first; otherwise 66 is set to 0.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                ' Inside the nested With, leading dots resolve to mCONCEPTOS, so period members
                ' are reached through mPERIODO by name.
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            ' When captured, the total is the first nonzero of Cap1, Cap2 and
                            ' Cap3; if all three are zero, the fallback Cap1 gives 0.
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
                            ' Spreads the PolizaSeguroInfonavit premium over the bimester. Each
                            ' period takes premium / PeriodosBimestre, and the bimester's last
                            ' period takes whatever is left. With a premium of 15 over 4 periods,
                            ' each takes 3.75; at bimester end with 10 accumulated, the charge is
                            ' 5. Once the accumulation reaches the premium, the total is 0.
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

    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only. Only Cap1 is read, unlike 56C and 66, which fall back to Cap2 and
                ' Cap3.
                If .Item("67").Capturado Then : .Item("67").Total = .Item("67").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then : .Item("68").Total = .Item("68").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then : .Item("68A").Total = .Item("68A").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then : .Item("69").Total = .Item("69").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured zero writes 0 and clears any earlier amount; without a capture the
                ' old Total stays.
                If .Item("70").Capturado Then : .Item("70").Total = .Item("70").Cap1 : End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then : .Item("71D").Total = .Item("71D").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then : .Item("72").Total = .Item("72").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function


    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then : .Item("73").Total = .Item("73").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then : .Item("74").Total = .Item("74").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only, and kept separate from the computed canteen concept 59.
                If .Item("75").Capturado Then : .Item("75").Total = .Item("75").Cap1 : End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function


End Class
