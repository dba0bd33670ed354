' Calculates payroll deduction amounts, a cash rounding adjustment and day counts for one worker
' in one period, writing every result into the concept collection passed in. Each function follows
' the same pattern: a concept marked Capturado takes its manual Cap1 as Total, and only uncaptured
' concepts get a calculated value. The day counts come from filtering the global tables gdtFALTAS,
' gdtAUSENTISMOSc and gdtINCAPACIDADES over a date window chosen by gPARAMS02 settings. Order of
' calls matters because functions share concept items: musician dues read DNOM, the rounding step
' rewrites TOTA and DEDU, and two functions both write item "77". The functions declare no return
' type and assign no return value, so callers get Nothing, and every error is shown in a message
' box and swallowed.
Option Strict Off
Option Explicit On

Imports CONSTANTES.FG_CONSTANTES
Imports CRYSTAL_SFO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCTIONS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_PROCEDIMIENTOS
Imports NomOpen

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured value wins outright. Otherwise only worker types whose first two characters are
    ''' "SM" get an amount, and only for companies 001, 002 or 004. For any other worker or company,
    ''' Total keeps whatever value it already had; it is not reset to zero.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Exit Function inside the Try skips the calculation entirely, so a manual
                    ' capture is never blended with the computed amount.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                        Exit Function
                    End If
                    If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' The amount is 5% of the daily wage times the DNOM total, for example
                            ' 400 × 0.05 × 7 = 140. DNOM must already be computed when this runs,
                            ' or a stale or zero count is used.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If .ClaveCompania.Trim = "004" Then
                            ' Company 004 gets a flat amount that does not depend on wage or days.
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch EX As Exception
            ' The exception is swallowed so the payroll run continues, and any Total written
            ' before the failure stays as it is.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' This is the plain capture pattern that most deduction functions below repeat for their own
    ''' concept key: the captured amount is copied into Total. When the concept is not captured,
    ''' Total is left untouched rather than zeroed, so the item keeps any value set elsewhere.
    ''' </summary>
    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & EX.Message)
        End Try
    End Function
    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & EX.Message)
        End Try
    End Function
    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & EX.Message)
        End Try
    End Function
    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & EX.Message)
        End Try
    End Function
    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & EX.Message)
        End Try
    End Function
    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & EX.Message)
        End Try
    End Function
    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & EX.Message)
        End Try
    End Function
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & EX.Message)
        End Try
    End Function
    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same capture-only pattern for item "69"; nothing is calculated when it is not
    ''' captured.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & EX.Message)
        End Try
    End Function
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same concept item "77" as the musician dues function, so whichever of the two
    ''' runs later decides the final Total.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is zeroed first, so an uncaptured concept ends at 0 instead of carrying a
                ' value from an earlier calculation.
                .Item("77").Total = 0
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is read as a number of hours priced at an eighth of the daily wage.
                        ' For example, a wage of 400 and Cap1 of 3 gives 400 / 8 × 3 = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        ' A nonzero Cap2 is taken as a direct amount and overrides the hour-based
                        ' result, even when Cap1 was also filled in.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & EX.Message)
        End Try
    End Function
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & EX.Message)
        End Try
    End Function
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & EX.Message)
        End Try
    End Function
    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & EX.Message)
        End Try
    End Function
    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & EX.Message)
        End Try
    End Function
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other deductions, this one ignores Capturado: Cap1 is always overwritten with the
    ''' value from GetSobreGiro, so a manual capture on item "99" does not survive.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside the nested With blocks, .SecuenciaActual and .Clave resolve to
                        ' mPERIODO. The worker key is therefore qualified explicitly, because
                        ' .Clave alone would read the period's key.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With

            End With
        Catch EX As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to workers whose TipoPago, trimmed and uppercased, is "EFECTIVO". It must run
    ''' after TOTA and DEDU are final, because it rewrites TOTA and adds the rounding difference to
    ''' DEDU. For any other payment type, TOTA, DEDU and REDO are all left as they were.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses banker's rounding, so an exact half goes to the
                    ' even unit: 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    Dim TOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' REDO is the original total minus the rounded total. For example, 1234.40
                    ' gives 0.40 and 1234.56 gives -0.44, so the sign records the direction of the
                    ' adjustment.
                    Dim REDO As Double = .Item("TOTA").Total - TOTA
                    ' Rounding to two decimals removes the binary floating-point residue left by
                    ' the subtraction before the value is stored.
                    REDO = Math.Round(REDO, 2)
                    .Item("REDO").Total = REDO
                    .Item("TOTA").Total = TOTA
                    ' Adding REDO to DEDU keeps deductions in step with the rounded total. With
                    ' 1234.56, deductions drop by 0.44 while TOTA rises to 1235, and with 1234.40
                    ' deductions rise by 0.40 while TOTA falls to 1234.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & EX.Message)
        End Try
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '                                                    '
    '                 C ON C E P T O S                   '
    '                                                    '
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Day-count concepts DAGU and DPTU use the same capture-only pattern as the deductions, so
        ' their Total is set only by manual capture.
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & EX.Message)
        End Try
    End Function
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified-absence days only when there is no manual capture and
    ''' gPARAMS02.PagoVigencia is "NO". When neither condition applies, DIASF keeps its previous
    ''' Total and Cap1.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Ausentismos As String
                        Dim FechaInicio, FechaTermino As Date
                        Dim CANTIDAD As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                            Exit Function
                        End If
                        ' When PagoVigencia is not "NO", nothing is counted or written, so
                        ' downstream code sees whatever DIASF held before this call.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' TipoCorteAusentismo "A" counts absences within the period's cut
                            ' dates; any other value counts within the period's own start and end
                            ' dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicio = .FechaCorteInicial
                                FechaTermino = .FechaCorteFinal
                            Else
                                FechaInicio = .FechaInicial
                                FechaTermino = .FechaFinal
                            End If
                            'Si las fechas de ingreso y cese estan entre las fechas corte, se seleccionara como fecha inicial la de ingreso o cese.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then FechaInicio = mTRABAJADOR.FechaUltimoMov
                            ' The filter is a DataTable.Select expression. Doubling single quotes
                            ' in the worker key keeps a quote inside the key from ending the
                            ' literal early. The dates are written as dd/MM/yyyy text, and both
                            ' ends of the window are inclusive.
                            Ausentismos = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaTermino, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' Each matching row in gdtFALTAS counts as one day, so the result is a
                            ' row count rather than a sum of any column.
                            CANTIDAD = gdtFALTAS.Select(Ausentismos).Length
                            ' Payroll type "1" is capped at 6 days. For example, 8 matching rows
                            ' become 6, while other payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And CANTIDAD > 6 Then CANTIDAD = 6
                            ' The count goes into Cap1 as well as Total, so later readers of Cap1
                            ' see the calculated value and not a stale capture.
                            mCONCEPTOS.Item("DIASF").Cap1 = CANTIDAD
                            mCONCEPTOS.Item("DIASF").Total = CANTIDAD
                        End If
                    End With
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the absence and disability counts, this has no PagoVigencia check and no day cap. An
    ''' uncaptured DPXP is always recounted from gdtAUSENTISMOSc rows of type 'PP'.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Ausentismos As String
                        Dim FechaInicio, FechaTermino As Date
                        Dim CANTIDAD As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicio = .FechaCorteInicial
                                FechaTermino = .FechaCorteFinal
                            Else
                                FechaInicio = .FechaInicial
                                FechaTermino = .FechaFinal
                            End If
                            'Si las fechas de ingreso y cese estan entre las fechas corte, se seleccionara como fecha inicial la de ingreso o cese.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then FechaInicio = mTRABAJADOR.FechaUltimoMov
                            Ausentismos = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaTermino, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            CANTIDAD = gdtAUSENTISMOSc.Select(Ausentismos).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = CANTIDAD
                            mCONCEPTOS.Item("DPXP").Total = CANTIDAD
                        End If
                    End With
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts disability rows classified 'E' in gdtINCAPACIDADES. This table filters on
    ''' CLAVE_TRABAJADOR and FECHA rather than the column names used by the absence tables, and the
    ''' window comes from TipoCorteIncapacidades instead of TipoCorteAusentismo.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Incapacidades As String
                        Dim FechaInicio, FechaTermino As Date
                        Dim CANTIDAD As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaInicio = .FechaCorteInicial
                                FechaTermino = .FechaCorteFinal
                            Else
                                FechaInicio = .FechaInicial
                                FechaTermino = .FechaFinal
                            End If
                            'Si las fechas de ingreso y cese estan entre las fechas corte, se seleccionara como fecha inicial la de ingreso o cese.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then FechaInicio = mTRABAJADOR.FechaUltimoMov
                            Incapacidades = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaTermino, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            CANTIDAD = gdtINCAPACIDADES.Select(Incapacidades).Length
                            ' Periods whose category starts with "S" cap the count at 6, so 9
                            ' matching rows become 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And CANTIDAD > 6 Then CANTIDAD = 6
                            ' Periods whose category starts with "Q" cap at 15 only when all three
                            ' hold: the worker's CategoriaFactor is "C", PagoConfianza is True,
                            ' and the count exceeds 15. Other "Q" workers keep the full count.
                            ' VB's And evaluates every operand here rather than stopping at the
                            ' first false one.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And CANTIDAD > 15 Then CANTIDAD = 15
                            mCONCEPTOS.Item("DINCAP").Cap1 = CANTIDAD
                            mCONCEPTOS.Item("DINCAP").Total = CANTIDAD

                        End If
                    End With
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the same way as the 'E' disability function, including both caps, but selects rows
    ''' classified 'M' and writes the DIASM concept.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Incapacidades As String
                        Dim FechaInicio, FechaTermino As Date
                        Dim CANTIDAD As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaInicio = .FechaCorteInicial
                                FechaTermino = .FechaCorteFinal
                            Else
                                FechaInicio = .FechaInicial
                                FechaTermino = .FechaFinal
                            End If
                            'Si las fechas de ingreso y cese estan entre las fechas corte, se seleccionara como fecha inicial la de ingreso o cese.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicio And mTRABAJADOR.FechaUltimoMov <= FechaTermino Then FechaInicio = mTRABAJADOR.FechaUltimoMov
                            ' Apart from the concept key, the 'M' classification is the only
                            ' difference from the 'E' filter, so both functions count from the
                            ' same gdtINCAPACIDADES table.
                            Incapacidades = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaTermino, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            CANTIDAD = gdtINCAPACIDADES.Select(Incapacidades).Length
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And CANTIDAD > 6 Then CANTIDAD = 6
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And CANTIDAD > 15 Then CANTIDAD = 15
                            mCONCEPTOS.Item("DIASM").Cap1 = CANTIDAD
                            mCONCEPTOS.Item("DIASM").Total = CANTIDAD
                        End If
                    End With
                End With
            End With
        Catch EX As Exception
            ' As in every function here, a failure shows its message and the run continues, which
            ' can leave DIASM with a value from before this call.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & EX.Message)
        End Try
    End Function
End Class
