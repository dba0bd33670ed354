' Computes payroll deductions for one worker in one period by writing each concept's Total inside
' the mCONCEPTOS collection, keyed by concept code such as "58" or "66". Each method combines
' several inputs: the captured inputs Capturado and Cap1 to Cap3, worker data (company, branch,
' category, type, daily salary), period flags for month and bimester boundaries, the accumulations
' in mANUALES and the global parameters in gPARAMS02. Several methods read the Totals of other
' concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must be calculated earlier in the same run.
' No method assigns a return value, and each one catches its own exceptions, shows them in a
' message box and returns without rethrowing.
Imports CONE.LIB.VB.ESPIRIT
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_PELRELIA_033

    Implements I_FORMULARIO

    'FUNCIONES PRESTAMOS DE CONSUMO
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado, so
                ' Cap1 0, Cap2 150 and Cap3 80 give 150. When all three are zero, no branch runs
                ' and Total keeps whatever value it already held.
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

    'CUOTA SINDICAL60%
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUMADiario As Double
                ' Picks the daily base used only by the company 012 rule below: UMA_Diario when
                ' the concept's AplicaUma is "SI", otherwise SalarioMinimoDf. IIf evaluates both
                ' parameter reads and returns an Object, which is converted to Double here.
                mUMADiario = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' A captured Cap1 amount overrides every rule below. Total is not cleared
                ' beforehand, so a worker who matches no rule keeps the concept's prior value.
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so this reads as (category S, nonzero
                    ' CuotaSindicalMonto and a company outside 001, 002, 003, 004, 006 and 012) Or
                    ' (company 005 outside branch 005). The second clause alone is enough to
                    ' charge the flat amount. The And operators do not short-circuit, so every
                    ' Trim call runs.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim() <> "001" And mTRABAJADOR.ClaveCompania.Trim() <> "002" And mTRABAJADOR.ClaveCompania.Trim() <> "003" And mTRABAJADOR.ClaveCompania.Trim() <> "004" And mTRABAJADOR.ClaveCompania.Trim() <> "006" And mTRABAJADOR.ClaveCompania.Trim() <> "012") Or (mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        ' The company rules below are independent Ifs, but they test different
                        ' company codes, so only one company's rules can apply. Company 001
                        ' charges 3% of the daily salary per paid day in DNOM and skips worker
                        ' types that start with "SM". For example, 300 × 0.03 × 15 days = 135.
                        If mTRABAJADOR.ClaveCompania.Trim() = "001" And (Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM") Then
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
                        End If
                        ' Company 002 uses 2% with the same "SM" exclusion, so 300 × 0.02 × 15 =
                        ' 90.
                        If mTRABAJADOR.ClaveCompania.Trim() = "002" And (Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM") Then
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                        End If
                        ' Company 003 charges 3% for every worker type and counts vacation and
                        ' pending days as well: 300 × 0.03 × (15 + 3 + 0) = 162.
                        If mTRABAJADOR.ClaveCompania.Trim() = "003" Then
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        End If
                        ' For company 004, every type except SMA pays the flat amount in the first
                        ' period of a month.
                        If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mPERIODO.IsMesInicio = True Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        ' At month end the flat amount is charged only if nothing of concept 58
                        ' has accumulated that month, so a month whose start period charged
                        ' nothing still gets one charge. If a period is both start and end of
                        ' month, both blocks assign the same value rather than adding it twice.
                        If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin = True Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" And mPERIODO.IsMesFin = True Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                        ' Company 006 charges 2% of the daily salary times DNOM and has no
                        ' worker-type exclusion.
                        If mTRABAJADOR.ClaveCompania.Trim() = "006" Then
                            .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
                        End If
                        ' Company 012 charges half the daily base chosen above whatever the days
                        ' worked, so a base of 100 gives 50.
                        If mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                            .Item("58").Total = mUMADiario / 2
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies 009 and 012 in category S. It charges 34.5 per period and tops up
    ''' to a monthly target of 69 at month end.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' The nested With blocks have no effect, because every member is fully
                            ' qualified. For other companies or categories, Total is left
                            ' untouched.
                            If (mTRABAJADOR.ClaveCompania.Trim() = "009" Or mTRABAJADOR.ClaveCompania.Trim() = "012") AndAlso
                        mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                                If (mCONCEPTOS.Item("58A").Capturado) Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    ' At month end the charge is the remainder up to 69: with 34.5
                                    ' already accumulated it is 34.5, and with nothing accumulated
                                    ' it is 69. Every other period, and a month end where 69 is
                                    ' already reached, falls to the fixed 34.5.
                                    If mPERIODO.IsMesFin = True And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    Else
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
    ''' Uses the same scheme as concept 58A for companies 009 and 012 in category S, with a monthly
    ''' target of 5 and a per-period charge of 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (mTRABAJADOR.ClaveCompania.Trim() = "009" Or mTRABAJADOR.ClaveCompania.Trim() = "012") AndAlso
                        mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                                If (mCONCEPTOS.Item("58B").Capturado) Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    ' For example, a month end with 2.5 accumulated gives 5 − 2.5
                                    ' = 2.5, and one with 0 accumulated gives 5.
                                    If mPERIODO.IsMesFin = True And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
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

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mUMADiario As Double
            mUMADiario = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                ' Resets to zero first, so a worker who matches no rule ends with 0 rather than a
                ' stale value.
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    ' Cap1 is taken as a direct amount. Only when Cap1 is zero is Cap2 read, as a
                    ' quantity multiplied by gPARAMS02.Alimentos, so 10 × 35 = 350.
                    If .Item("59").Cap1 <> 0 Then  'SUELDO DIARIO
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Without a capture, the total is the sum of concepts 40 and 41, which must
                    ' already be calculated in this run. Both conditions assign the same sum, so a
                    ' category C worker in company 009 gets it once, not twice.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        'SUELDO DIARIO INTEGRADO
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim() = "009" Then
                        'SUELDOS SUBCONTRATADOS CROC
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
                ' Cleared first, so only a matching rule below leaves a nonzero amount.
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    ' Only category S is charged. Company 005 branch 005 pays the flat
                    ' SeguroVidaSindicato once per period, while companies 021 and 022 pay it per
                    ' paid day, so 2 × 15 DNOM days = 30. The company and branch are tested
                    ' separately, so company 021 with branch 022 also matches.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        '60 % SEGURO DE VIDA SINDICATO
                        If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        ElseIf (mTRABAJADOR.ClaveCompania.Trim() = "021" Or mTRABAJADOR.ClaveCompania.Trim() = "022") And (mTRABAJADOR.ClaveSucursal.Trim() = "021" Or mTRABAJADOR.ClaveSucursal.Trim() = "022") Then
                            ' 60 % SEGURO VIDA
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato * .Item("DNOM").Total
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Calculated on every call, with no Capturado check: Cap1 is a number of days at the
            ' worker's daily salary and Cap2 an extra fixed amount. For example, 300 × 2 + 100 =
            ' 700, and zero in both captures gives 0.
            With mTRABAJADOR
                With mCONCEPTOS
                    'Verificado
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    'PRESTAMOS CAJA DE AHORRO
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Pass-through: the captured Cap1 amount becomes the total. With nothing captured,
                ' Total is left as it was and not zeroed. The same pattern repeats for concepts
                ' 65, 65B, 65C, 65F and 67 to 75 below.
                If .Item("63").Capturado = True Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    'OTRAS DEDUCCIONES
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the captured-only rule described for concept 63.
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''Gasto funerarios
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                ' A capture wins. Otherwise a flat 5 is charged, but only to category S workers of
                ' company 001 whose type is not SMA; anyone else keeps the prior Total.
                If .Item("65A").Capturado = True Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mTRABAJADOR.ClaveCompania.Trim() = "001" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" Then
                        .Item("65A").Total = 5
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    'funcion antiguada ANTICIPO CAJA CHICA
    'nueva funcion DESCUENTO VARIOS BIMESTRAL OBRA
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount is applied, with no calculated default.
                If .Item("65B").Capturado = True Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    ''Descuento por llamadas 
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the captured-only pattern, so an uncaptured period leaves the previous
                ' Total in place.
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    'Reposicion Tarjeta
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the captured-only pattern, the same as concept 63.
                If .Item("65F").Capturado = True Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    'funcion antigua SEGURO VIDA
    'funcion POLIZA BANCO INBURSA

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' This insurance applies only when concept 56 has a nonzero total in this
                        ' run, so concept 56 must be calculated before this method. Otherwise the
                        ' total is forced to 0.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            ' A capture uses the first nonzero of Cap1, Cap2 and Cap3. When all
                            ' three are zero, the final Else assigns Cap1, which is then 0.
                            If mCONCEPTOS.Item("66").Capturado = True Then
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
                                ' Without a capture, the bimonthly target is
                                ' PolizaSeguroInfonavit. Once the amount accumulated in the
                                ' bimester reaches that target, nothing more is charged.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' The last period of the bimester charges the exact remainder,
                                    ' which absorbs any earlier differences. With a target of 100,
                                    ' 75 accumulated gives 25 and 90 accumulated gives 10.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    Else
                                        ' Earlier periods charge an even share of the target, so
                                        ' 100 over 4 periods is 25 each.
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

    'HABITACION
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Applied only when captured; the Total is not recalculated otherwise.
                If .Item("67").Capturado = True Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    'RESPONSABILIDADES
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the captured-only pattern: Cap1 becomes the total, and an uncaptured
                ' period leaves the previous Total.
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    'SOLICITADO AUTORIZADO HASTA QUE EL TRABAJADOR INDIQUE LO CONTRARIO
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The deduction is taken from Cap1 only while Capturado is true for the period; no
                ' recurring amount is calculated here.
                If .Item("68A").Capturado = True Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    'Descuento de la tienda
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the captured-only pattern, the same as concept 63.
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    ' seguro automovil
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The captured Cap1 amount is copied as is, with no caps or proration.
                If .Item("70").Capturado = True Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    ''DESCUENTO CALZADO 
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the captured-only pattern, the same as concept 63.
                If .Item("71D").Capturado = True Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    'Funcionarios y empleados
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The captured Cap1 amount is copied as is, and without a capture nothing is
                ' changed.
                If .Item("72").Capturado = True Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function


    'Cuota Reposicion herramienta Obras
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the captured-only pattern, with no company or category conditions.
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    '  'Uniformes.
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the captured-only pattern, the same as concept 63.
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
                ' Follows the captured-only pattern, so an uncaptured period leaves Total as it
                ' was.
                If .Item("75").Capturado = True Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

End Class
