' Sets the Total of payroll deduction concepts, plus the aguinaldo-days concept, for one worker
' and one period. Each routine looks up concepts by key code in the shared concept collection and
' writes their Total; most simply copy the captured amount Cap1 when Capturado is set and
' otherwise leave Total as it was. A few compute a value instead: 66 from concept 56 and annual
' bimonthly accumulators, one 77 routine by worker type and company, another 77 routine from hours
' not worked, 99 from a stored overdraft lookup, and REDO by rounding TOTA and moving the
' difference into DEDU. Several depend on concepts computed earlier: 66 reads 56, the musicians'
' 77 reads DNOM, and REDO needs TOTA and DEDU to be final. Each routine catches its own
' exceptions, shows them in a message box and returns Nothing, so the caller keeps going.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.WFC
Imports LORVAVEX.ESPIRIT.LOGICA

Imports System.Windows.Forms

Partial Public Class CLS_DRATAVO_518
    Implements I_FORMULARIO

    ''' <summary>
    ''' Captured-amount pattern used by most routines here: when the concept was captured, its Total
    ''' becomes Cap1.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' When the concept is not captured, nothing is written, so Total keeps whatever
                ' value it already had.
                If .Item("65B").Capturado Then .Item("65B").Total = .Item("65B").Cap1

            End With

        Catch ex As Exception
            ' A missing concept key or any other exception ends up here, which shows the routine
            ' name and message; no concept is changed after the failing line.
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-amount copy as d_65B, applied to concept 65C.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("65F").Capturado Then .Item("65F").Total = .Item("65F").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only routine here that takes the annual collection; mANUALES supplies the amount already
    ''' accumulated for concept 66 in the current bimester.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mPERIODO
                With mCONCEPTOS

                    ' A zero Total for concept 56 forces 66 to zero even if 66 was captured, so 56
                    ' must be computed before this runs.
                    If mCONCEPTOS.Item("56").Total = 0 Then
                        mCONCEPTOS.Item("66").Total = 0
                    Else
                        If .Item("66").Capturado Then
                            ' Takes the first nonzero of Cap1, Cap2 and Cap3 in that order; for
                            ' example Cap1 0, Cap2 150 and Cap3 90 give 150.
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' Reached only when all three captures are zero, so Total becomes
                                ' zero.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else

                            With mANUALES
                                ' Without a capture, the policy amount is charged only while the
                                ' bimonthly accumulation is still below
                                ' gPARAMS02.PolizaSeguroInfonavit.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                    If mPERIODO.IsBimestreFin Then
                                        ' In the last period of the bimester the remainder is
                                        ' charged, so the bimester sums to the policy amount; a
                                        ' policy of 300 with 200 accumulated gives 100.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - (mANUALES.Item("66").AcumuladoBimestral)
                                    Else
                                        ' In any other period the policy is split evenly across
                                        ' the bimester's periods; a policy of 300 over 4 periods
                                        ' gives 75.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If

                                Else
                                    ' Once the accumulation reaches or passes the policy amount,
                                    ' nothing more is charged this period.
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End With

                        End If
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

                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function

    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Shares concept key 77 with d_77_HrsNoLaboradas_; whichever of the two runs last decides the
    ''' Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                With mTRABAJADOR

                    If mCONCEPTOS.Item("77").Capturado Then

                        ' A captured value takes precedence over the computed dues.
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1

                    Else

                        ' Only workers whose trimmed type code starts with "SM" get computed dues;
                        ' for any other worker Total is left unchanged.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then

                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Charges 5% of the daily wage for each day in DNOM; a daily wage
                                ' of 400 with DNOM 7 gives 400 × 0.05 × 7 = 140.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            ' Company "004" gets a fixed 284 whatever the days; companies other
                            ' than 001, 002 and 004 leave Total unchanged.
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

    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try

    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes the same concept key 69 as d_69_DESCUENTO_TIENDA_ and has the same effect.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes the same concept key 73 as d_73_CUOTA_REPOSICION_EQ_ and has the same effect.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the other captured-amount routines, this one resets Total first, so an uncaptured
    ''' concept 77 always ends at zero.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--USADO
        Try
            With mCONCEPTOS

                With mTRABAJADOR

                    ' Clearing Total here means a captured concept with both Cap1 and Cap2 zero
                    ' also yields zero.
                    mCONCEPTOS.Item("77").Total = 0

                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is read as hours: the daily wage divided by 8 gives an hourly
                            ' rate, so a wage of 400 with 3 hours gives 400 / 8 × 3 = 150.
                            mCONCEPTOS.Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A nonzero Cap2 is a direct amount and overrides the hour-based result;
                        ' with Cap1 3 and Cap2 200 the Total is 200.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Always runs the lookup, with no Capturado check, so any captured Cap1 for concept 99 is
    ''' replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With mTRABAJADOR

                    With mPERIODO

                        ' The overdraft amount is fetched by the trimmed worker key, the period's
                        ' current sequence and the period key, and is stored in Cap1 before it is
                        ' copied into Total.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1

                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Must run after TOTA and DEDU are final, because it rewrites TOTA and adds its difference to
    ''' DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Applies only to cash-paid workers; the payment type is trimmed and upper-cased,
                ' so "efectivo " also matches, and any other payment type leaves all three
                ' concepts untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    Dim xTOTAL, xREDONDEO As Double

                    ' Math.Round with zero digits uses the .NET default of rounding midpoints to
                    ' even, so 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    xTOTAL = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is computed from the unrounded TOTA, so this line has to come
                    ' before TOTA is overwritten; 1234.56 minus 1235 gives -0.44.
                    xREDONDEO = .Item("TOTA").Total - xTOTAL
                    ' Rounding to cents removes the floating-point residue of the subtraction,
                    ' leaving exactly -0.44 rather than a long fraction.
                    xREDONDEO = Math.Round(xREDONDEO, 2)
                    .Item("REDO").Total = xREDONDEO
                    .Item("TOTA").Total = xTOTAL
                    ' The rounding amount is added to the deductions, so a negative REDO lowers
                    ' DEDU; with TOTA 1234.56 the net becomes 1235 and DEDU falls by 0.44, and
                    ' with 1234.30 the net becomes 1234 and DEDU rises by 0.30.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Aguinaldo days follow the same captured-amount rule: Cap1 becomes Total only when DAGU was
    ''' captured, otherwise Total is kept.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

End Class
