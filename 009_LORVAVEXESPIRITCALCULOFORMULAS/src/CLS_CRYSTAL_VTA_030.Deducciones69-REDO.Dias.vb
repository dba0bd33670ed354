' Computes payroll deduction and day-count concepts for one worker and period. Each result is
' written into the Total (and sometimes Cap1) of an entry in the shared concept collection, looked
' up by key. Most methods just copy a captured Cap1 amount. The others derive a value from worker
' fields, from other concept totals, from a CLS_CONCEPTO lookup, or by counting matching rows in
' global absence and disability tables within a date window chosen by gPARAMS02. Because some
' methods read totals that must already be set (DNOM, TOTA, DEDU), the caller has to run those
' first. Every method traps its own exceptions, shows them in a message box and returns Nothing,
' so the caller never sees a failure and the affected Total keeps whatever it held.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_EXCEL
Imports LORVAVEX.ESPIRIT.PROC_CONSULTA
Imports LORVAVEX.ESPIRIT.PROC_PRESTACIONES
Imports LORVAVEX.ESPIRIT.PROC_REGISTROS
Imports ConsoftLogic

Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured Cap1 overrides any formula. Otherwise an amount is set only for workers whose
    ''' type starts with "SM" and only for companies 001, 002 and 004; every other worker or company
    ''' leaves Total untouched. d_77_HrsNoLaboradas_ also writes concept "77", so whichever runs
    ''' later decides its value.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Inside this inner With the dot refers to the worker, so concept lookups are
                ' spelled out through mCONCEPTOS.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado = True Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid takes the first two characters of the trimmed type; a shorter string
                        ' simply yields fewer characters and fails the comparison.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If (.ClaveCompania.Trim = "001") Or (.ClaveCompania.Trim = "002") Then
                                ' Five percent of the daily salary times the DNOM concept's Total,
                                ' which must already be calculated. For example, a daily salary of
                                ' 500 with DNOM at 15 gives 500 × 0.05 × 15 = 375.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' Company 004 gets a fixed amount, independent of salary or DNOM.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so the remaining concepts are still calculated
            ' with this Total as it stood.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through pattern: when the concept was captured, Total takes Cap1. When it was not
    ''' captured nothing is written, so Total keeps any earlier value. The single-key methods that
    ''' follow use the same pattern with their own key.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado = True Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado = True Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado = True Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado = True Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado = True Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado = True Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado = True Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado = True Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    'Notas de Consumo
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    'Aportacion Emme
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured concept or zero captures give 0 rather than a
    ''' stale value. Cap1 is priced in units of one eighth of the daily salary. A nonzero Cap2 is
    ''' taken as a direct amount and replaces that figure.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado = True Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' For example, a daily salary of 400 with Cap1 = 3 gives (400 / 8) × 3
                            ' = 150. If Cap2 were 200, the next step would overwrite this with
                            ' 200.
                            mCONCEPTOS.Item("77").Total = ((.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1)
                        End If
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
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado = True Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado = True Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado = True Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the captured concepts, Cap1 is always overwritten from CLS_CONCEPTO.GetSobreGiro
    ''' without checking Capturado, and Total mirrors it.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside With mPERIODO, .SecuenciaActual and .Clave belong to the period,
                        ' so the worker key has to be qualified explicitly.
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
    ''' Applies only when TipoPago, trimmed and upper-cased, is "EFECTIVO"; other pay types change
    ''' nothing. It reads TOTA and DEDU, so both must be final before this runs.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim mEntero As Double
                    Dim mDecimal As Double

                    ' Math.Round with no mode uses banker's rounding, so an exact .50 goes to the
                    ' even integer: 1234.50 becomes 1234, but 1235.50 becomes 1236.
                    mEntero = Math.Round(.Item("TOTA").Total, 0)
                    ' The fraction is negative when the total was rounded up.
                    mDecimal = (.Item("TOTA").Total - mEntero)

                    ' Rounding to two places removes floating-point noise. For example, TOTA
                    ' 1234.56 gives mEntero 1235 and a difference of -0.4399…, which becomes
                    ' -0.44.
                    mDecimal = Math.Round(mDecimal, 2)
                    .Item("REDO").Total = mDecimal
                    .Item("TOTA").Total = mEntero


                    ' The fraction is added to DEDU. In the example above, DEDU drops by 0.44
                    ' while TOTA goes from 1234.56 to 1235.
                    .Item("DEDU").Total += (.Item("REDO").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' These two day counts come only from capture; without a capture their Total is left as is.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    'Falta Injustificada
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts the worker's type 'F' rows in gdtFALTAS inside a date window and stores the count
        ' in both Cap1 and Total.
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0
            ' A captured value wins. Otherwise days are counted only when PagoVigencia is "NO";
            ' for any other setting neither Cap1 nor Total is written.
            If vCONCE.Item("DIASF").Capturado = True Then
                vCONCE.Item("DIASF").Total = vCONCE.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sFILTRO As String
                    Dim dFechaInicial As Date
                    Dim dFechaFinal As Date
                    ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaInicial = vPERIODO.FechaCorteInicial
                        dFechaFinal = vPERIODO.FechaCorteFinal
                    Else
                        dFechaInicial = vPERIODO.FechaInicial
                        dFechaFinal = vPERIODO.FechaFinal
                    End If

                    ' If the worker's last movement date falls inside the window, counting starts
                    ' from that date instead. For example, a window of days 1–15 with a movement
                    ' on day 5 counts days 5–15. A movement outside the window changes nothing.
                    If (vTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (vTRABAJADOR.FechaUltimoMov <= dFechaFinal) Then
                        dFechaInicial = vTRABAJADOR.FechaUltimoMov
                    End If

                    ' Builds a DataTable filter expression. Single quotes in the worker key are
                    ' doubled so the literal stays well formed, both date bounds are inclusive,
                    ' and the dates are written as dd/MM/yyyy text.
                    sFILTRO = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                    "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and " &
                    "(tipo ='F')"

                    ' The day count is the number of matching rows.
                    Dias = gdtFALTAS.Select(sFILTRO).Length
                    ' Payroll type "1" is capped at 6 days, so 8 matching rows give 6. Other
                    ' payroll types are not capped.
                    If vTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6

                    vCONCE.Item("DIASF").Cap1 = Dias
                    vCONCE.Item("DIASF").Total = Dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    'Permiso de Paternidad
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same window logic as the DIASF method but counts type 'PP' rows in
        ' gdtAUSENTISMOSc. There is no PagoVigencia check and no cap, so when the concept is not
        ' captured the count is always written, even when it is 0.
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0
            If vCONCE.Item("DPXP").Capturado = True Then
                vCONCE.Item("DPXP").Total = vCONCE.Item("DPXP").Cap1
            Else
                Dim sFILTRO As String
                Dim dFechaInicial As Date
                Dim dFechaFinal As Date
                ' Uses the same absence cut-off setting as the DIASF method.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dFechaInicial = vPERIODO.FechaCorteInicial
                    dFechaFinal = vPERIODO.FechaCorteFinal
                Else
                    dFechaInicial = vPERIODO.FechaInicial
                    dFechaFinal = vPERIODO.FechaFinal
                End If

                If (vTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (vTRABAJADOR.FechaUltimoMov <= dFechaFinal) Then
                    dFechaInicial = vTRABAJADOR.FechaUltimoMov
                End If

                sFILTRO = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and " &
                "(tipo ='PP')"

                ' Counts from the general absence table, not gdtFALTAS.
                Dias = gdtAUSENTISMOSc.Select(sFILTRO).Length

                vCONCE.Item("DPXP").Cap1 = Dias
                vCONCE.Item("DPXP").Total = Dias
            End If



        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    'Incapacidad E-G
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts gdtINCAPACIDADES rows with tipo 'I' and clasificacion 'E'. This table's columns
        ' are CLAVE_TRABAJADOR and FECHA rather than the absence tables' cve146 and fha194.
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0

            If vCONCE.Item("DINCAP").Capturado = True Then
                vCONCE.Item("DINCAP").Total = vCONCE.Item("DINCAP").Cap1
            Else
                ' As with the DIASF method, nothing is computed or written unless PagoVigencia is
                ' "NO".
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sFILTRO As String
                    Dim dFechaInicial As Date
                    Dim dFechaFinal As Date

                    ' The window is governed by TipoCorteIncapacidades, a setting separate from
                    ' the absence cut-off used above.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dFechaInicial = vPERIODO.FechaCorteInicial
                        dFechaFinal = vPERIODO.FechaCorteFinal
                    Else
                        dFechaInicial = vPERIODO.FechaInicial
                        dFechaFinal = vPERIODO.FechaFinal
                    End If

                    If (vTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (vTRABAJADOR.FechaUltimoMov <= dFechaFinal) Then
                        dFechaInicial = vTRABAJADOR.FechaUltimoMov
                    End If

                    sFILTRO = "(CLAVE_TRABAJADOR='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                "(FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and " &
                                "(tipo ='I') and (clasificacion = 'E')"

                    Dias = gdtINCAPACIDADES.Select(sFILTRO).Length

                    ' A period category starting with "S" caps the count at 6. A category starting
                    ' with "Q" caps it at 15, but only when the worker's CategoriaFactor is "C"
                    ' and PagoConfianza is True. For example, 9 rows give 6 in an S period and
                    ' stay 9 in a Q period. 18 rows give 15 in a Q period when both conditions
                    ' hold, and stay 18 otherwise.
                    If Mid(vPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                    If Mid(vPERIODO.Categoria, 1, 1) = "Q" And vTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                        If Dias > 15 Then
                            Dias = 15
                        End If
                    End If


                    vCONCE.Item("DINCAP").Cap1 = Dias
                    vCONCE.Item("DINCAP").Total = Dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    'Incapacidad Maternidad
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Works like the DINCAP method except that rows must have clasificacion 'M'. The same
        ' PagoVigencia gate, incapacity cut-off setting and 6/15 caps apply.
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCE As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0
            If vCONCE.Item("DIASM").Capturado = True Then
                vCONCE.Item("DIASM").Total = vCONCE.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sFILTRO As String
                    Dim dFechaInicial As Date
                    Dim dFechaFinal As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dFechaInicial = vPERIODO.FechaCorteInicial
                        dFechaFinal = vPERIODO.FechaCorteFinal
                    Else
                        dFechaInicial = vPERIODO.FechaInicial
                        dFechaFinal = vPERIODO.FechaFinal
                    End If

                    If (vTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (vTRABAJADOR.FechaUltimoMov <= dFechaFinal) Then
                        dFechaInicial = vTRABAJADOR.FechaUltimoMov
                    End If

                    ' Only the clasificacion value differs from the DINCAP filter, so a row is
                    ' counted by at most one of the two methods.
                    sFILTRO = "(CLAVE_TRABAJADOR='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                    "(FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and " &
                    "(tipo ='I') and (clasificacion = 'M')"

                    Dias = gdtINCAPACIDADES.Select(sFILTRO).Length

                    If Mid(vPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                    If Mid(vPERIODO.Categoria, 1, 1) = "Q" And vTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                        If Dias > 15 Then
                            Dias = 15
                        End If
                    End If

                    ' Cap1 is overwritten with the computed count along with Total, so a later
                    ' read of Cap1 sees the derived value.
                    vCONCE.Item("DIASM").Cap1 = Dias
                    vCONCE.Item("DIASM").Total = Dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
End Class
