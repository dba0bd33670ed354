' Fills payroll deduction and day-count concepts for one worker and one period by reading and
' writing entries of the concepts collection, which are looked up by code strings such as "69",
' "TOTA" or "DIASF". Most methods copy a captured amount (Cap1) into Total when the concept is
' marked Capturado; otherwise Total keeps whatever it already held. A few methods compute their
' value from other inputs: union dues from daily salary and the DNOM total, unworked hours from
' daily salary, an overdraft from CLS_CONCEPTO.GetSobreGiro, cash rounding that changes TOTA and
' DEDU, and absence and paternity days counted from the global tables gdtFALTAS and
' gdtAUSENTISMOSc. Every method catches its own exceptions and shows them in a message box, so the
' caller never sees a failure. Each Function declares no return type and returns Nothing, so all
' results live only in the collection.
Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO


#Region "CONBAJOS1"
    ''' <summary>
    ''' Uses the capture-only pattern that most methods here repeat. When concept "69" is Capturado,
    ''' Total becomes Cap1. When it is not, Total is left as it was rather than set to zero. The
    ''' worker and period arguments are not read.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1

            End With
        Catch ex As Exception
            ' Puts the method name before the exception text so the message shows which concept
            ' failed. Processing then goes on as if the call had returned normally.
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
    ''' A captured amount always wins. Without one, only workers whose TipoTrabajador starts with
    ''' "SM" get a computed value. Mid returns fewer characters for a shorter string, so a
    ''' one-letter type such as "S" never matches.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("77").Capturado Then
                    .Item("77").Total = .Item("77").Cap1
                ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    ' Companies "001" and "002" pay 5% of daily salary times the DNOM concept's
                    ' total, so DNOM must be filled before this runs. For example, SueldoDiario
                    ' 400 and DNOM 15 give 400 × 0.05 × 15 = 300.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Then .Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total
                    ' Company "004" gets a fixed 284. For any other company, and for workers whose
                    ' type does not start with "SM", Total is left unchanged.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" Then .Item("77").Total = 284
                End If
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
    ''' Writes concept "69" exactly as d_69_DESCUENTO_TIENDA_ does, so running both gives the same
    ''' Total.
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
    ''' Targets the same concept "73" as d_73_CUOTA_REPOSICION_EQ_, with the same captured-only
    ''' rule.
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
    ''' Writes concept "77", which d_77_CUOTA_SINDICAL_MUSICOS_ also sets. Whichever of the two runs
    ''' last decides the final Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Resets Total first, unlike the capture-only methods. A concept that is not
                ' captured therefore ends at 0 here instead of keeping an earlier value.
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    ' Treats Cap1 as hours, valued at one eighth of the daily salary per hour. For
                    ' example, SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150.
                    If .Item("77").Cap1 <> 0 Then .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    ' A nonzero Cap2 is taken as a direct amount and replaces the hour-based
                    ' value, even when Cap1 was also given.
                    If .Item("77").Cap2 <> 0 Then .Item("77").Total = .Item("77").Cap2
                End If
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
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado completely. Cap1 is always overwritten with the looked-up overdraft, so
    ''' any amount typed into Cap1 is lost.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The overdraft is looked up by the trimmed worker key, the period's current
                ' sequence and the period key.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only when the trimmed TipoPago equals "EFECTIVO", in any letter case. For other pay
    ''' types, REDO, TOTA and DEDU are all left untouched. TOTA and DEDU must already hold their
    ''' final values, because this method changes both of them.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses banker's rounding, so an exact half goes to the
                    ' even whole number. For example, 1234.5 becomes 1234 and 1235.5 becomes 1236.
                    Dim TOTAL As Double = Math.Round((.Item("TOTA").Total), 0)
                    ' The difference is the original total minus the rounded total. It is negative
                    ' when TOTA was rounded up: 1234.56 becomes 1235, which gives -0.44. It is
                    ' positive when TOTA was rounded down: 1234.40 becomes 1234, which gives 0.40.
                    Dim REDONDEO As Double = (.Item("TOTA").Total - TOTAL)
                    ' Rounding the difference to two decimals removes floating-point noise such as
                    ' 0.4399999.
                    REDONDEO = Math.Round(REDONDEO, 2)
                    .Item("REDO").Total = REDONDEO
                    .Item("TOTA").Total = TOTAL
                    ' Adds the signed difference to deductions. A total rounded down therefore
                    ' counts as a larger deduction, and one rounded up lowers DEDU. A second call
                    ' adds 0, because TOTA is already a whole number by then.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only: the aguinaldo day count appears only when it was typed in.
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
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable, so a subclass can replace the counting rule. A captured value is used as is.
    ''' Otherwise the count runs only when gPARAMS02.PagoVigencia is "NO"; any other setting leaves
    ''' DIASF unchanged.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The nested With blocks hide each other. Inside With mPERIODO, a bare .Item would
            ' refer to the period, which is why the worker and the concepts are named explicitly
            ' further down.
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim cFILTER As String
                    Dim FechaInicial, FechaFinal As Date
                    Dim NumDiasFalta As Integer = 0
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    ElseIf gPARAMS02.PagoVigencia = "NO" Then
                        With mPERIODO
                            ' Setting "A" counts absences within the period's cut-off dates. Any
                            ' other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = .FechaCorteInicial
                                FechaFinal = .FechaCorteFinal
                            Else
                                FechaInicial = .FechaInicial
                                FechaFinal = .FechaFinal
                            End If
                            ' When the worker's last movement falls inside the window, counting
                            ' starts from that date. For example, a window of the 1st to the 15th
                            ' with a last movement on the 5th counts from the 5th to the 15th. A
                            ' movement before or after the window leaves the window unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Doubles single quotes in the worker key so the DataTable filter
                            ' expression stays well formed. Both dates are inserted as quoted text
                            ' in dd/MM/yyyy form, and only rows whose tipo is 'F' are kept.
                            cFILTER = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' Each matching row counts as one absence day. No matching rows gives
                            ' 0.
                            NumDiasFalta = gdtFALTAS.Select(cFILTER).Length
                            ' For payroll type "1", the count is capped at 6. For example, 8
                            ' matching rows give 6, and 4 rows stay 4.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And NumDiasFalta > 6 Then
                                NumDiasFalta = 6
                            End If
                            ' Stores the count in Cap1 as well as Total, so both read the same
                            ' number afterwards.
                            mCONCEPTOS.Item("DIASF").Cap1 = NumDiasFalta
                            mCONCEPTOS.Item("DIASF").Total = NumDiasFalta
                        End With
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as c_DIASF_DiasFaltaInjustificada with three differences. It has no
    ''' PagoVigencia condition, it has no cap on the count, and it counts rows of type 'PP' in
    ''' gdtAUSENTISMOSc instead of gdtFALTAS.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim cFILTER As String
                    Dim FechaInicial, FechaFinal As Date
                    Dim NumDias As Integer = 0
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        With mPERIODO
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = .FechaCorteInicial
                                FechaFinal = .FechaCorteFinal
                            Else
                                FechaInicial = .FechaInicial
                                FechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Uses the same quote doubling and dd/MM/yyyy date text as the absence
                            ' filter, with the window possibly shortened to the last movement
                            ' date.
                            cFILTER = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' The number of matching rows becomes both Cap1 and Total. If no rows
                            ' match, both are 0.
                            NumDias = gdtAUSENTISMOSc.Select(cFILTER).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = NumDias
                            mCONCEPTOS.Item("DPXP").Total = NumDias
                        End With
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region

End Class
