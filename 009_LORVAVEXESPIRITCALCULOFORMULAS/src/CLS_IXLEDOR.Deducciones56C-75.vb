' Computes payroll deduction concepts 56C through 75 for one worker and one period by writing each
' concept's total into the shared concepts collection. Each method looks up its own key in
' mCONCEPTOS and sets it from a manual capture (Capturado with Cap1 to Cap3), a rule on worker
' company, branch, category and type, period flags, accumulations in mANUALES, or global
' parameters in gPARAMS02. Several rules read totals of other concepts (DNOM, DVAC, DPEND, 40, 41,
' 56), so those must already be computed in the same collection before these run. The methods
' return no value: callers read the changed totals, and any exception is caught and shown in a
' message box, leaving the total as it was when the failure happened.
Imports LORVAVEX.ESPIRIT.DB
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO


Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 as the total, without checking Capturado; when
    ''' all three are zero the existing total is left untouched.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").total = .Item("56C").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Base amount chosen per concept: the daily UMA when AplicaUma is "SI", otherwise
                ' the daily minimum wage. It is used only by the company 012 rule below. IIf
                ' evaluates both parameters before choosing.
                Dim mSALARIOMINIMODF As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' A manual capture overrides every rule, using Cap1 as the total.
                If .Item("58").Capturado Then
                    .Item("58").total = .Item("58").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    .Item("58").total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Three percent of the daily wage per paid day in DNOM, skipped for worker
                    ' types starting with "SM". Example: wage 200 and DNOM 15 give 200 × 0.03 × 15
                    ' = 90.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        .Item("58").total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").total
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        .Item("58").total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").total
                    End If
                    ' Unlike 001 and 002, the day count also adds vacation days (DVAC) and pending
                    ' days (DPEND), and no worker type is excluded.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        .Item("58").total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").total + .Item("DVAC").total + .Item("DPEND").total)
                    End If
                    ' Company 004 charges the flat amount in the period that starts a month.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                        .Item("58").total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' At month end the flat amount is charged again only if nothing was
                    ' accumulated for 58 this month. When IsMesInicio and IsMesFin are both true,
                    ' both Ifs assign the same value.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                        .Item("58").total = gPARAMS02.CuotaSindicalMonto
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                        .Item("58").total = gPARAMS02.CuotaSindicalMonto
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        .Item("58").total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").total
                    End If
                    ' Half of the base chosen above. Example: a base of 100 gives 50.
                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                        .Item("58").total = (mSALARIOMINIMODF / 2)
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
                ' Applies only to category S workers of companies 009 and 012; for anyone else the
                ' total is not touched.
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58A").Capturado Then
                        .Item("58A").total = .Item("58A").Cap1
                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                        .Item("58A").total = 69 - mANUALES.Item("58A").AcumuladoMensual
                    ElseIf mPERIODO.IsMesFin Then
                        .Item("58A").total = 0
                    Else
                        .Item("58A").total = 69 / 2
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
                ' Same scheme as 58A, for the same companies and category, with a monthly limit of
                ' 5.
                If (mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If .Item("58B").Capturado Then
                        .Item("58B").total = .Item("58B").Cap1
                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                        .Item("58B").total = 5 - mANUALES.Item("58B").AcumuladoMensual
                    ElseIf mPERIODO.IsMesFin Then
                        .Item("58B").total = 0
                    Else
                        ' Periods that are not month end charge 2.5, half of the monthly 5.
                        .Item("58B").total = 5 / 2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mSALARIOMINIMODF As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Reset first, so a captured zero and a worker outside category C both end with 0.
                .Item("59").total = 0
                If .Item("59").Capturado Then
                    ' Cap1 is taken as an amount. When Cap1 is zero, Cap2 is multiplied by the
                    ' gPARAMS02.Alimentos rate. Example: Cap2 10 with rate 20 gives 200.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' Category C workers are charged the sum of the totals of concepts 40 and 41,
                    ' so those must be computed before this method.
                    .Item("59").total = .Item("40").total + .Item("41").total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset so that workers matching neither branch end with 0 instead of a previous
                ' value.
                .Item("60A").total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").total = .Item("60A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                    .Item("60A").total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCOLL As CLS_COLLECTION_CONCEPTOS
        Try
            mTRAB = mTRABAJADOR
            mCOLL = mCONCEPTOS
            ' Computed on every call, with no Capturado check: Cap1 times the daily wage plus a
            ' fixed Cap2. Example: wage 300, Cap1 2 and Cap2 100 give 700. Zero captures give 0.
            mCOLL.Item("61").total = (mTRAB.SueldoDiario * mCOLL.Item("61").Cap1) + mCOLL.Item("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept: without a capture the total keeps whatever value it
                ' already had.
                If .Item("63").Capturado Then
                    .Item("63").total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only pattern as 63: Cap1 becomes the total only when Capturado is
                ' set.
                If .Item("65").Capturado Then
                    .Item("65").total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").total = .Item("65A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    .Item("65A").total = 5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; Cap1 is taken as the amount.
                If .Item("65B").Capturado Then
                    .Item("65B").total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; nothing is derived from the worker or the period.
                If .Item("65C").Capturado Then
                    .Item("65C").total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; the uncaptured total is left unchanged.
                If .Item("65F").Capturado Then
                    .Item("65F").total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER As CLS_PERIODO
            Dim mMON As CLS_COLLECTION_CONCEPTOS
            Dim mMAN As CLS_COLLECTION_CONCEPTOS
            mPER = mPERIODO
            mMON = mCONCEPTOS
            mMAN = mANUALES
            ' The housing insurance is charged only when concept 56 has a non-zero total in this
            ' period, so 56 must be computed first. Otherwise the total is forced to 0.
            If mMON.Item("56").total <> 0 Then
                If mMON.Item("66").Capturado Then
                    ' A capture uses the first non-zero of Cap1, Cap2, Cap3. When all are zero,
                    ' the final branch assigns Cap1, which is 0.
                    If mMON.Item("66").Cap1 <> 0 Then
                        mMON.Item("66").total = mMON.Item("66").Cap1
                    ElseIf mMON.Item("66").Cap2 <> 0 Then
                        mMON.Item("66").total = mMON.Item("66").Cap2
                    ElseIf mMON.Item("66").Cap3 <> 0 Then
                        mMON.Item("66").total = mMON.Item("66").Cap3
                    Else
                        mMON.Item("66").total = mMON.Item("66").Cap1
                    End If
                ElseIf mMAN.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    If mPER.IsBimestreFin Then
                        ' The last period of the bimester charges the remainder, which absorbs
                        ' rounding and missed periods. Example: policy 30 with 22.5 accumulated
                        ' gives 7.5.
                        mMON.Item("66").total = gPARAMS02.PolizaSeguroInfonavit - mMAN.Item("66").AcumuladoBimestral
                    Else
                        ' Earlier periods charge an equal share. Example: policy 30 and 4 periods
                        ' per bimester give 7.5 each.
                        mMON.Item("66").total = gPARAMS02.PolizaSeguroInfonavit / mPER.PeriodosBimestre
                    End If
                Else
                    mMON.Item("66").total = 0
                End If
            Else
                mMON.Item("66").total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; Cap1 becomes the total when Capturado is set.
                If .Item("67").Capturado Then
                    .Item("67").total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept, handled the same way as 67.
                If .Item("68").Capturado Then
                    .Item("68").total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; no rule applies when nothing is captured.
                If .Item("68A").Capturado Then
                    .Item("68A").total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; the uncaptured total is left unchanged.
                If .Item("69").Capturado Then
                    .Item("69").total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; Cap1 is the amount.
                If .Item("70").Capturado Then
                    .Item("70").total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept, handled the same way as 70.
                If .Item("71D").Capturado Then
                    .Item("71D").total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; nothing is derived from the worker.
                If .Item("72").Capturado Then
                    .Item("72").total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; Cap1 is the amount.
                If .Item("73").Capturado Then
                    .Item("73").total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept; the uncaptured total keeps its previous value.
                If .Item("74").Capturado Then
                    .Item("74").total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capture-only concept, unlike 59, which derives its charge from concepts 40 and
                ' 41 for category C workers.
                If .Item("75").Capturado Then
                    .Item("75").total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
End Class
