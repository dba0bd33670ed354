' Fills in the Total, and for the counted cases also Cap1, of payroll concept entries held in a
' CLS_COLLECTION_CONCEPTOS, with one method per concept key and the same worker, period and
' collection arguments on each. Most methods copy the captured amount Cap1 into Total only when
' the entry is flagged Capturado, and otherwise leave Total as it was. When nothing was captured,
' the day-count methods count matching rows in the shared global tables gdtFALTAS, gdtAUSENTISMOSc
' or gdtINCAPACIDADES over a date window chosen from gPARAMS02 and the period, then cap that count
' by payroll type. d_REDO_REDONDEO_ reads the TOTA and DEDU entries, so it must run after those
' have been totalled. Every method shows any exception in a message box and does not rethrow, so a
' failed concept keeps whatever values it already had.
Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO

#Region " AYUDA_PRO_FAMILIAR_, MULTA_SINDICAL_, GASTOS_MEDICOS_MENORES_, GASTOS_MEDICOS_MAYORES_, "
    ''' <summary>
    ''' Pass-through concept: Total becomes the captured Cap1 only when entry 80 is flagged
    ''' Capturado. When it is not flagged, nothing is written, so a Total set earlier in the run
    ''' survives.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1

                End If

            End With
        Catch ex As Exception
            ' The error is reported to the user and swallowed, and the run continues with this
            ' concept unchanged. The same pattern closes every method below.
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through rule as concept 80, applied to key 81.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through rule, applied to key 82. The amount is taken as captured, with no limit or
    ''' sign check here.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through rule, applied to key 83.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    '84-84A - B2B Nuevos
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Pass-through for key 84. An uncaptured entry keeps its previous Total.
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Key "84A" is its own string key in the collection, separate from "84". Both are looked up
    ''' the same way.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " NotasConsumo_(==69), CuotaEMME(==73), HrsNoLaboradas_(==77),"
    ''' <summary>
    ''' Pass-through for key 69. Only captured amounts reach Total.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'NOTAS_DE_AUTOCONSUMO

            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through for key 73, following the same Capturado rule as the concepts above.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CUOTA_EMME

            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the pass-through concepts, this one derives its Total from the worker's daily wage,
    ''' and it always writes Total, even when nothing was captured.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'HORAS_NO_LABORADAS

            With mCONCEPTOS
                With mTRABAJADOR
                    ' The reset runs first so that an uncaptured entry, or one captured with both
                    ' Cap1 and Cap2 at zero, ends at 0 and does not carry a value from an earlier
                    ' calculation.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is taken as hours, and SueldoDiario / 8 is the hourly rate.
                        ' Example: SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                        If (mCONCEPTOS.Item("77").Cap1 <> 0) Then mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        ' A nonzero Cap2 is a fixed amount that replaces the hours result, because
                        ' this line runs second. With Cap1 3 and Cap2 120, Total is 120, not 150.
                        If (mCONCEPTOS.Item("77").Cap2 <> 0) Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " ReposicionTarjetaVales_ ReposicionTarjetaNomina_ ,"

    ''' <summary>
    ''' Pass-through for key 85. Total changes only when the entry is captured.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through for key 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

#End Region
    'Descuento Por Fondo_Fijo_Quincenal       (,87,)
    'Descuento Venta_Vales                    (,88,)
    'Descuento Venta_Vales                    (,89,)
    'Descuento_Por_Anticipo_Nomina_Quincenal  (,90,)
    'Descuento_Por_Anticipo_Nomina_Quincenal  (,91,)
#Region " FONDO_FIJO_, DESC_ANTICIPO_NOMINA_, "

    ''' <summary>
    ''' Pass-through for key 87.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through for key 90.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through for key 91. It runs independently of 90, so each key needs its own capture.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' This concept ignores Capturado. On every call it overwrites Cap1 with the value from
    ''' CLS_CONCEPTO.GetSobreGiro and then mirrors that value into Total, so any manual capture on
    ''' key 99 is replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' 501015102016 ---------------------------------------
            With mCONCEPTOS
                With mTRABAJADOR

                    ' The lookup uses the trimmed worker key together with the period's current
                    ' sequence and key. Padding on the key would make it a different string.
                    mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim(), mPERIODO.SecuenciaActual, mPERIODO.Clave)
                    mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay of cash-paid workers to a whole unit and records the difference under
    ''' REDO. It reads TOTA and DEDU, so those must already hold their final values when this runs.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'REDONDEO
            'Total a Pagar
            With mCONCEPTOS
                ' The match ignores case and surrounding spaces, so " efectivo " qualifies. For
                ' any other payment type, TOTA, REDO and DEDU are all left untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even. A total of 1234.50 becomes
                    ' 1234 and 1235.50 becomes 1236.
                    Dim mTotalEntero As Double = System.Math.Round(.Item("TOTA").Total, 0)
                    ' The sign depends on the direction of rounding. With TOTA 1234.40 the result
                    ' is 1234 and REDO is 0.40. With TOTA 1234.56 the result is 1235 and REDO is
                    ' -0.44.
                    Dim mRedondeo As Double = .Item("TOTA").Total - mTotalEntero
                    ' The second rounding strips binary floating-point residue from the
                    ' subtraction, so REDO stores two decimals, such as 0.40 and not 0.39999.
                    mRedondeo = System.Math.Round(mRedondeo, 2)

                    .Item("REDO").Total = mRedondeo
                    .Item("TOTA").Total = mTotalEntero

                    ' The rounding difference is added to the deductions so that deductions and
                    ' the new whole total stay consistent. A negative REDO lowers DEDU. The line
                    ' reads REDO after it is set, so it must stay below that assignment.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#Region "DIAS PERCEPCION CAPTURADO"
    ''' <summary>
    ''' Pass-through for the DAGU day count. The value is a number of days, not an amount, and is
    ''' copied as captured.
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

    ''' <summary>
    ''' Pass-through for the DPTU day count.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    'Dias de Falta Injustificada  Capturado --86-- 
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Days of unexcused absence. A captured value wins; otherwise the days are counted from
        ' gdtFALTAS rows of type F for this worker within the chosen window.
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim mclvJustificaciones As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    Dim mSQLFiltro As String
                    Dim mNumElementos As Integer = 0
                    ' For a captured entry only Total is set, and Cap1 keeps what was captured.
                    If .Item("DIASF").Capturado Then ' la formula obtiene Cap1
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    Else
                        ' Counting happens only when PagoVigencia is "NO". In any other case
                        ' neither Cap1 nor Total is written, so they keep their earlier values.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' TipoCorteAusentismo "A" selects the period's cut-off dates; any
                            ' other value selects the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            'gdtAUSENTISMOS : vienen solo los que caen en el Periodo
                            'Validar Fecha de Baja y Reingreso
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov

                            ' The filter matches the trimmed worker key, an inclusive date range
                            ' on fha194 and type F. The dates are written into the filter as
                            ' dd/MM/yyyy text. When the last movement date fell inside the window,
                            ' the range starts on that date, so absences before it are not
                            ' counted.
                            mSQLFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' Each matching row counts as one day, so two rows for the same date
                            ' count twice.
                            mNumElementos = gdtFALTAS.Select(mSQLFiltro).Length
                            ' The cap applies only when ClaveTipoNomina is "1". Example: 8
                            ' matching rows give 6 for that payroll type and stay 8 for any other.
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNumElementos > 6) Then mNumElementos = 6 '== SEMANAL max 6
                            ' The count is written to both Cap1 and Total, so Cap1 shows the
                            ' computed days even though nothing was captured.
                            .Item("DIASF").Cap1 = mNumElementos
                            .Item("DIASF").Total = mNumElementos
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    'Dias parto_ Capturado--87 
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Paternity leave days follow the same pattern with three differences: there is no
        ' PagoVigencia check, so uncaptured entries are always recounted; the rows come from
        ' gdtAUSENTISMOSc with type PP; and the count is never capped.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mclvJustificaciones As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    Dim mSQLFiltro As String
                    Dim mNumElementos As Integer = 0
                    If .Item("DPXP").Capturado Then ' la formula obtiene Cap1
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else

                        ' The window uses the absence cut-off setting, just like unexcused
                        ' absences, not the incapacity setting.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If
                        'gdtAUSENTISMOS : vienen solo los que caen en el Periodo
                        'Validar Fecha de Baja y Reingreso
                        If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov

                        ' A reingress or movement date inside the window moves the start forward
                        ' before this filter is built, exactly as in the absence count.
                        mSQLFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        mNumElementos = gdtAUSENTISMOSc.Select(mSQLFiltro).Length
                        .Item("DPXP").Cap1 = mNumElementos
                        ' No weekly or fortnightly maximum is applied, so a window with 10
                        ' matching rows yields 10.
                        .Item("DPXP").Total = mNumElementos
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    'Dias de Incapacidad-EG Capturados  --88-----
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mclvJustificaciones As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    Dim mSQLFiltro As String
                    Dim mNumElementos As Integer = 0
                    If .Item("DINCAP").Capturado Then ' la formula obtiene Cap1
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1

                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The window uses TipoCorteIncapacidades, not the absence setting, so
                            ' incapacities and absences can be cut on different dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            'gdtAUSENTISMOS : vienen solo los que caen en el Periodo
                            'Validar Fecha de Baja y Reingreso
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov

                            ' This table uses the columns CLAVE_TRABAJADOR and FECHA and needs
                            ' both a type and a classification to match.
                            mSQLFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            mNumElementos = gdtINCAPACIDADES.Select(mSQLFiltro).Length
                            ' The payroll kind comes from the first character of the period
                            ' category: "S" caps at 6, and the cap comes from the period, not from
                            ' the worker's ClaveTipoNomina.
                            If (Mid(mPERIODO.Categoria, 1, 1) = "S" And mNumElementos > 6) Then mNumElementos = 6 '== SEMANAL max 6
                            ' The 15-day cap needs all three conditions: a category starting with
                            ' Q, CategoriaFactor "C" and PagoConfianza switched on. Example: 17
                            ' rows give 15 when all hold, and stay 17 when PagoConfianza is off.
                            If (Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mNumElementos > 15) Then mNumElementos = 15 '== QUINCENAL + Confianza max 15 días []
                            ' The capped count is stored in both Cap1 and Total.
                            .Item("DINCAP").Cap1 = mNumElementos
                            .Item("DINCAP").Total = mNumElementos
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    'Dias de Incapacidad-Maternidad  Capturados  --89----
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Maternity incapacity days use the same window, table and caps as the general-illness
        ' count. Only the classification differs (M).
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mclvJustificaciones As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    Dim mSQLFiltro As String
                    Dim mNumElementos As Integer = 0
                    If .Item("DIASM").Capturado Then ' la formula obtiene Cap1
                        .Item("DIASM").Total = .Item("DIASM").Cap1

                    Else
                        ' When PagoVigencia is anything but "NO", an uncaptured entry is left with
                        ' its previous values.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            'gdtAUSENTISMOS : vienen solo los que caen en el Periodo
                            'Validar Fecha de Baja y Reingreso
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov

                            ' The date range is inclusive at both ends, and the start may have
                            ' been moved to the worker's last movement date.
                            mSQLFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            mNumElementos = gdtINCAPACIDADES.Select(mSQLFiltro).Length
                            ' Example: in a period whose category starts with S, 7 matching rows
                            ' become 6.
                            If (Mid(mPERIODO.Categoria, 1, 1) = "S" And mNumElementos > 6) Then mNumElementos = 6 '== SEMANAL max 6
                            ' The fortnightly cap applies only to workers with CategoriaFactor "C"
                            ' when PagoConfianza is on. Other fortnightly workers keep the raw
                            ' count.
                            If (Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mNumElementos > 15) Then mNumElementos = 15 '== QUINCENAL + Confianza max 15 []
                            .Item("DIASM").Cap1 = mNumElementos
                            .Item("DIASM").Total = mNumElementos
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function


    'Dias de Incapacidad-Riesgo de Trabajo  Capturados  --90----
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Work-risk incapacity days, counted like the other two incapacity concepts but with
        ' classification T.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mclvJustificaciones As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    Dim mSQLFiltro As String
                    Dim mNumElementos As Integer = 0
                    If .Item("DIAST").Capturado Then ' la formula obtiene Cap1
                        .Item("DIAST").Total = .Item("DIAST").Cap1

                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The incapacity cut-off setting picks between the cut-off dates and
                            ' the period dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            'gdtAUSENTISMOS : vienen solo los que caen en el Periodo
                            'Validar Fecha de Baja y Reingreso
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov

                            ' Classification T separates these rows from the E and M rows in the
                            ' same table, so each incapacity row feeds exactly one of the three
                            ' counts.
                            mSQLFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            mNumElementos = gdtINCAPACIDADES.Select(mSQLFiltro).Length
                            ' Both caps mirror the other incapacity concepts: 6 for categories
                            ' starting with S, and 15 for the confianza fortnightly case.
                            If (Mid(mPERIODO.Categoria, 1, 1) = "S" And mNumElementos > 6) Then mNumElementos = 6 '== SEMANAL max 6
                            If (Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mNumElementos > 15) Then mNumElementos = 15 '== QUINCENAL + Confianza max 15 []
                            .Item("DIAST").Cap1 = mNumElementos
                            .Item("DIAST").Total = mNumElementos
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    'Dias de Permiso Solidario   Capturados  --91----
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Solidarity leave days are counted like unexcused absences, from gdtFALTAS but with type
        ' O, and capped the same way by ClaveTipoNomina.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mclvJustificaciones As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    Dim mSQLFiltro As String
                    Dim mNumElementos As Integer = 0
                    If .Item("DIASO").Capturado Then ' la formula obtiene Cap1
                        .Item("DIASO").Total = .Item("DIASO").Cap1

                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The window follows the absence cut-off setting, so it matches the
                            ' one used for unexcused absences.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            'gdtAUSENTISMOS : vienen solo los que caen en el Periodo
                            'Validar Fecha de Baja y Reingreso
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov

                            ' Type O rows are kept separate from type F rows in the same table, so
                            ' one row never adds to both counts.
                            mSQLFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                            mNumElementos = gdtFALTAS.Select(mSQLFiltro).Length
                            ' Only payroll type "1" is capped at 6. Other payroll types keep the
                            ' full count of matching rows.
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mNumElementos > 6) Then mNumElementos = 6 '== SEMANAL max 6
                            .Item("DIASO").Cap1 = mNumElementos
                            .Item("DIASO").Total = mNumElementos
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

#End Region

End Class
