' Fills in the payroll deduction concepts for one worker and one period, reading and writing
' entries of the shared concepts collection by their code. Most methods only copy the captured
' Cap1 value into Total when the concept is marked captured, and otherwise leave Total as it was.
' A few compute the value instead: housing insurance spreads a policy amount over the two-month
' span, one union fee depends on worker type and company, unworked hours scale the daily salary,
' overdraft is looked up, and cash payments are rounded. Order matters: concept 66 reads "56", one
' of the two 77 methods reads "DNOM", and rounding reads and rewrites "TOTA" and "DEDU", so those
' entries must already hold their final values. Each method catches its own exceptions and shows
' them in a message box without rethrowing, so a failure leaves that concept partly set and the
' caller goes on.
Imports LORVAVEX.ESPIRIT.DA
Imports System.Math


Imports System.Windows


Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Three cases decide concept 66. When concept "56" is zero, 66 is forced to zero. When 66 was
    ''' captured, the first nonzero of Cap1, Cap2 and Cap3 is used. Otherwise the policy amount is
    ''' spread over the periods of the two-month span, based on what the annual collection already
    ''' holds. Example: a policy of 300 and 4 periods gives 75 in each non-final period; at the
    ''' final period, with 225 already accumulated, it charges the remaining 75.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Exit Try jumps past everything else, so neither the captured values nor the
                    ' annual accumulation are looked at.
                    If .Item("56").Total = 0.0 Then
                        .Item("66").Total = 0.0
                        Exit Try
                    End If
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0.0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0.0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0.0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' Reached only when all three captured values are zero, so Total ends
                            ' up zero.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Once the accumulation reaches or passes the policy amount, nothing more
                        ' is charged in this span.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If mPERIODO.IsBimestreFin Then
                                ' The final period charges the exact remainder rather than a fixed
                                ' share. This absorbs any gap left by the per-period shares, so
                                ' the span adds up to the policy amount.
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                .Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre)
                            End If
                        Else
                            .Item("66").Total = 0.0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same copy pattern as most methods here: Total is written only when the concept is captured.
    ''' An uncaptured concept keeps whatever Total it had before the call.
    ''' </summary>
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
    ''' <summary>
    ''' Writes the same concept "69" as d_69_NotasConsumo_. If both run, whichever runs last sets
    ''' the Total.
    ''' </summary>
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
    ''' <summary>
    ''' Shares concept "73" with d_73_CuotaEMME_, so the later call's result stands.
    ''' </summary>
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
    ''' Shares concept "77" with d_77_HrsNoLaboradas_. Both write the same Total, but with different
    ''' rules.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    ' A captured value overrides the computed fee, and Exit Try skips the
                    ' worker-type rules entirely.
                    If mCONCEPTOS.Item("77").Capturado Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1 : Exit Try

                    ' Mid takes the first two characters of the trimmed worker type. Only types
                    ' starting with "SM" get a computed fee, and all others keep their previous
                    ' Total.
                    If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        ' Company keys are compared after trimming. Companies other than "001",
                        ' "002" and "004" leave Total unchanged, even for "SM" workers.
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' Five percent of the daily salary times the "DNOM" total. Example: a
                            ' daily salary of 400 with DNOM 7 gives 400 × 0.05 × 7 = 140. "DNOM"
                            ' must be computed before this runs.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario * 0.05) * mCONCEPTOS.Item("DNOM").Total                        '== 5 % pue3stoque en 8 dias completos se revasan los $1771
                        End If
                        If .ClaveCompania.Trim = "004" Then
                            ' A fixed amount for this company, regardless of salary or the "DNOM"
                            ' total.
                            mCONCEPTOS.Item("77").Total = 284.0                                                               ' == Es 5 % pero sobre el minimo mas 1000 < fijas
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
    ''' Writes the same concept "69" as d_69_DESCUENTO_TIENDA_.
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
    ''' Writes the same concept "73" as d_73_CUOTA_REPOSICION_EQ_.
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
    ''' Unlike the copy methods, this first resets 77 to zero, so an uncaptured concept always ends
    ''' at zero. Cap1 is taken as a number of hours priced at one eighth of the daily salary.
    ''' Example: a salary of 400 and Cap1 of 3 gives 50 × 3 = 150. A nonzero Cap2 is assigned
    ''' afterwards, so it replaces the hour-based amount as a direct figure.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0.0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0.0 Then mCONCEPTOS.Item("77").Total = ((.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1)
                        If mCONCEPTOS.Item("77").Cap2 <> 0.0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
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
    ''' <summary>
    ''' Copies the captured Cap1 for concept "87". No limit or period check is applied.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copy pattern for concept "90"; uncaptured leaves Total as it was.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copy pattern for concept "91". Its error message text names the method above.
    ''' </summary>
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
    ''' Ignores the captured flag. Cap1 is replaced on every run with the value from
    ''' CLS_CONCEPTO.GetSobreGiro, so any manually captured overdraft is overwritten.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside the innermost With, SecuenciaActual and Clave come from the
                        ' period. Only the worker key is read explicitly from the worker and
                        ' trimmed.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies only when the trimmed, upper-cased payment type is "EFECTIVO". For any other type,
    ''' REDO, TOTA and DEDU are not touched. The net total is rounded to a whole amount and the
    ''' cut-off fraction is moved into deductions.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lREDONDEO As Double = 0.0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to the nearest even number, so 1234.5
                    ' becomes 1234 and 1235.5 becomes 1236.
                    lREDONDEO = Round(.Item("TOTA").Total, 0)
                    ' The difference is positive when TOTA was rounded down and negative when
                    ' rounded up. Example: 1234.40 gives 0.40, while 1234.56 gives 1235 and −0.44.
                    Dim lDIFERENCIA As Double = (.Item("TOTA").Total - lREDONDEO)
                    ' Rounding to cents removes binary fraction residue, such as 0.4399999, before
                    ' the difference is stored and added.
                    lDIFERENCIA = Round(lDIFERENCIA, 2)
                    .Item("REDO").Total = lDIFERENCIA
                    ' This must come after the difference is computed from the unrounded total,
                    ' because overwriting TOTA first would make the difference zero.
                    .Item("TOTA").Total = lREDONDEO
                    ' DEDU grows by exactly the amount TOTA lost, so TOTA plus DEDU stays as
                    ' before. A repeat call finds TOTA already whole and adds zero.
                    .Item("DEDU").Total += (.Item("REDO").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured Cap1 into "DAGU" when that concept is captured. Uncaptured leaves Total
    ''' unchanged.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured Cap1 into "DPTU" under the same rule; no value is computed when it is
    ''' not captured.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

End Class
