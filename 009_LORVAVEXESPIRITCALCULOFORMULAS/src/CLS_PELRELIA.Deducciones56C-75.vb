' Computes the period amount of each payroll deduction concept for one worker by writing the
' `Total` of the matching entry in `mCONCEPTOS`, looked up by its concept code. A captured value
' (`Capturado` with `Cap1`, `Cap2` or `Cap3`) usually wins; otherwise the amount comes from the
' worker's company, branch, category and worker type, the daily salary, day-count concepts such as
' DNOM, and global parameters in `gPARAMS02`. Several methods read `Total` values of other
' concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those concepts must already be computed when these
' methods run. Some methods spread a monthly or bimonthly target over the periods: they compare
' the amount accumulated in `mANUALES` with the target and charge the remainder in the closing
' period. Any exception is shown in a message box and not rethrown, so the concept keeps whatever
' `Total` it had before the failure.
Imports System.CodeDom
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.CallType
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.Common
Imports MinetraLogic


Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Takes the first nonzero of `Cap1`, `Cap2` and `Cap3`, in that order, whether or not the
    ''' concept is flagged `Capturado`; for example `Cap1` = 0 and `Cap2` = 150 gives 150. When all
    ''' three are zero, `Total` is not touched and keeps its previous value.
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
            ' A failure here, such as a missing "56C" key, is only displayed, and the caller
            ' continues with the rest of the concepts.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function


    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Daily reference for concept 58: the UMA daily value when the concept's `AplicaUma`
            ' is "SI", otherwise the minimum wage parameter. Only the company "012" branch below
            ' uses it.
            Dim DiarioUMA As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS

                'CUOTA SINDICAL
                If .Item("58").Capturado Then
                    ' A captured cuota always overrides every company rule below.
                    .Item("58").Total = .Item("58").Cap1
                ElseIf ((mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0) And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012")) Or ((mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005")) Then

                    ' The flat parameter amount applies in two cases. The first is a category "S"
                    ' worker with a nonzero `CuotaSindicalMonto` whose company has no formula of
                    ' its own (not 001, 002, 003, 004, 006 or 012). The second is any company
                    ' "005" worker outside branch "005", regardless of category or amount. Company
                    ' "005" in branch "005" falls through to the category "S" block.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' In the category "S" block, each company has its own formula, and a worker
                    ' matching none of them keeps the previous `Total`. Company "001" charges 3%
                    ' of pay for nominal days, except worker types whose first two characters are
                    ' "SM"; for example 300 daily × 0.03 × 15 days = 135.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        ' Company "002" uses the same exclusion at 2%: 300 × 0.02 × 15 = 90.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If

                    ' CUOTA SINDICAL
                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        ' Company "003" charges 3% over nominal, vacation and pending days
                        ' together, with no worker-type exclusion; for example 300 × 0.03 × (10 +
                        ' 3 + 2) = 135.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    End If

                    'CUOTA SINDICAL VARIABLE AYUNTAMIENTO
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                        ' Company "004" non-"SMA" workers pay the flat amount in the period that
                        ' starts the month.
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        'CUOTA SINDICAL EVENTUAL AYUNTAMIENTO
                    End If
                    ' In the period that ends the month, the amount is charged again only when
                    ' nothing has been accumulated for concept 58 this month, so a charge already
                    ' made at month start is not repeated.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        'CUOTA SINDICAL
                    End If
                    ' Reached only by category "S" workers, because the earlier flat-amount branch
                    ' excludes branch "005"; they pay once, at month end.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If


                    '********************************************************************
                    ' CUOTA SINDICAL
                    '********************************************************************
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        ' Company "006" applies the 2% rule of company "002" with no worker-type
                        ' exclusion.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If

                    'CUOTA SINDICAL
                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                        ' Company "012" pays half the daily reference every period; for example
                        ' 100 gives 50.
                        .Item("58").Total = DiarioUMA / 2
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
                ' Applies only to category "S" workers of companies "009" and "012"; for everyone
                ' else `Total` is left untouched.
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                        Else
                            .Item("58A").Total = 34.5
                        End If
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
                ' Same scheme as concept 58A, with a monthly target of 5 and 2.5 per period; for
                ' example, 2.5 accumulated at month end leaves a charge of 2.5.
                If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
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


    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiarioUMA As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                ' Reset first, so a worker matching no rule ends with 0 instead of a value left
                ' over from an earlier calculation.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' `Cap2` is taken as a count multiplied by the `Alimentos` parameter; for
                        ' example 4 × 50 = 200. `Cap1` takes priority when both are nonzero.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        ' Category "C" workers repay the full sum of concepts 40 and 41, so those
                        ' concepts must be computed before this one.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                        ' Company "009" gets the same charge whatever its category; a category "C"
                        ' worker in "009" gets the same value twice, not double.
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
                ' Reset so that workers matching no rule end with 0.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        ' Flat parameter amount per period for company "005" in branch "005".
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato

                        'Se incluyen a promotora inmobiliaria y consultores de patrimonio
                    ElseIf (mTRABAJADOR.ClaveCompania.Trim = "021" Or mTRABAJADOR.ClaveCompania.Trim = "022") And (mTRABAJADOR.ClaveSucursal.Trim = "021" Or mTRABAJADOR.ClaveSucursal.Trim = "022") Then
                        ' Company and branch each only need to be "021" or "022", so company "021"
                        ' with branch "022" also qualifies. The parameter is charged per nominal
                        ' day; for example 10 × 15 days = 150.
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato * .Item("DNOM").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Computed on every call, whether or not the concept is captured: daily salary times
            ' the factor in `Cap1`, plus the captured amount in `Cap2`. For example 300 × 2 + 100
            ' = 700; with both captures zero, the result is 0.
            With mCONCEPTOS
                'Modificado el 05/02/2021 Cap2 es monto capturado Cap1 es factor
                .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only deduction: `Total` is set only when the concept is captured, and
                ' otherwise keeps its prior value, because nothing resets it.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'OTRAS DEDUCCIONES
            With mCONCEPTOS
                ' Like the other captured-only concepts, only `Cap1` is read, so values typed into
                ' `Cap2` or `Cap3` have no effect.
                If .Item("65").Capturado Then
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
                '*******************************************************
                'POSICION DE APOYO A LA FAMILIA
                '*******************************************************
                If .Item("65A").Capturado Then
                    ' A captured amount overrides the fixed rule.
                    .Item("65A").Total = .Item("65A").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                    ' Fixed 5.0 per period for category "S" company "001" workers. The exclusion
                    ' matches only type "SMA" exactly, unlike the two-character "SM" check in the
                    ' cuota sindical rules.
                    .Item("65A").Total = 5.0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    ' Captured-only; a non-captured concept keeps its previous `Total`.
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    ' DESCUENTA A LOS EMPLEADOS EN BASE A LAS LLAMADAS POR EL TELEFONO
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    ' Captured-only, with the amount entered directly in `Cap1`.
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ' DESCUENTA A LOS EMPLEADOS POR GASTOS RELACIONADOS AL REEMPLAZO DE TARJETA BANCARIA
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    ' Captured-only, with the amount entered directly in `Cap1`.
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTO INFONAVIT VIVIENDA
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' This insurance is charged only while the Infonavit concept 56 has a nonzero
                    ' `Total` in this period, so concept 56 must be computed first; otherwise it
                    ' is forced to 0.
                    If .Item("56").Total <> 0 Then
                        If mCONCEPTOS.Item("66").Capturado Then
                            ' The first nonzero capture wins, in the order `Cap1`, `Cap2`, `Cap3`;
                            ' when all are zero the result is `Cap1`, that is 0.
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
                            ' Bimonthly target `PolizaSeguroInfonavit`. While the accumulated
                            ' amount is below it, ordinary periods charge an equal share, and the
                            ' closing period charges the remainder. For example, with a target of
                            ' 200 over 4 periods, each charges 50; if 120 has accumulated by the
                            ' last period, it charges 80. Once the target is reached, the charge
                            ' is 0.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Then
                                    mCONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit) - (mANUALES.Item("66").AcumuladoBimestral)
                                Else
                                    mCONCEPTOS.Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit) / mPERIODO.PeriodosBimestre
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
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTO POR RENTA
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only; a non-captured concept keeps its previous `Total`.
                If .Item("67").Capturado Then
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
                ' Captured-only, with the amount entered directly in `Cap1`.
                If .Item("68").Capturado Then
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
                ' Captured-only; a non-captured concept keeps its previous `Total`.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTO POR USO DE LA TIENDA
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only, with the amount entered directly in `Cap1`.
                If .Item("69").Capturado Then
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
                ' Captured-only; a non-captured concept keeps its previous `Total`.
                If .Item("70").Capturado Then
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
                ' Captured-only, with the amount entered directly in `Cap1`.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    ' DESCUENTA A LOS EMPLEADOS POR CONSUMO DE COMEDOR ETC
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only; this concept is independent of concept 59, which also covers meal
                ' charges but is derived from concepts 40 and 41.
                If .Item("72").Capturado Then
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
                ' Captured-only, with the amount entered directly in `Cap1`.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    ' DESCUENTA POR DAÑOS DE UNIFORMES
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only; a non-captured concept keeps its previous `Total`.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    ' DESCUENTA POR COMEDOR
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only and separate from concepts 59 and 72, so a meal charge entered in
                ' more than one of them is deducted each time.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function


End Class
