' Computes payroll concept totals for one worker and one period by writing into the shared
' CLS_COLLECTION_CONCEPTOS collection, keyed by concept codes such as "75", "99", "REDO" or
' "DIASF". Most methods copy a manually captured amount (Cap1) into Total only when the concept is
' flagged Capturado. The day-count methods, when nothing was captured, count matching rows in
' global absence and incapacity tables over a date window chosen by global parameters.
' d_REDO_REDONDEO_ reads and adjusts the TOTA and DEDU totals, so those must be filled before it
' runs. Each method catches its own exceptions and shows them in a message box instead of passing
' them to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.LOGICA
Imports LORVAVEX.datos

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO
    '28.75. Descuentos Comedor
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Pattern shared by the pass-through methods below: when the concept is flagged as
                ' captured, Total takes the first captured value; otherwise Total is left as it
                ' was, not reset to zero.
                If .Item("75").Capturado = True Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            ' Any exception raised inside the block is shown here and swallowed, so the caller
            ' carries on with whatever Total held before the call.
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    '28.76. -Cuota sindical para Miembros de Sindicato ** Clave: 77
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Key 77 is also written by d_77_HrsNoLaboradas_; when both run on the same
                ' collection, the later call decides Total.
                If .Item("77").Capturado = True Then
                    .Item("77").Total = .Item("77").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    '28.77. Estacionamiento ** Clave: 78
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured pass-through under key 78; an uncaptured concept keeps its earlier
                ' Total.
                If .Item("78").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    '28.77A.  Pago Boletos de Avion ** Clave: 78A
    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept keys are strings, so "78A" is a separate entry from "78" and is computed
                ' independently.
                If .Item("78A").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    '28.78. AGUINALDO PARA MIEMBROS DE SINDICATO ** Clave: 79
    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured pass-through under key 79.
                If .Item("79").Capturado = True Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    '28.79. AYUDA PRO FAMILIAR ** Clave: 80
    Public Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured pass-through under key 80.
                If .Item("80").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    '28.80. MULTA SINDICAL ** Clave: 81
    Public Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured pass-through under key 81.
                If .Item("81").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '28.81. GASTOS MEDICOS MENORES ** Clave: 82
    Public Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured pass-through under key 82; key 83 below is handled the same way.
                If .Item("82").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    '28.82. GASTOS MEDICOS MAYORES ** Clave: 83
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    '28.83. Duplicado de gafete ** Clave: 84
    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured pass-through under key 84; key 84A below is a separate entry.
                If .Item("84").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    '28.84. Lite support
    Public Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    '28.85. Notas de Consumo y Anticipo
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reads and writes key 69 even though it sits after the 84A method here; the key,
                ' not the position in the file, ties it to its concept.
                If .Item("69").Capturado = True Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    '28.86. Cuota Emme
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured pass-through under key 73.
                If .Item("73").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    '28.87. Horas no Laboradas en el Periodo
    '      Ingresaría (Capturaría) Hrs Descanso no validadas, Diferencia de Hrs Extras por lo Validadas, Permisos sin goce (1ra Vez)
    Public Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Reset first, so an uncaptured or all-zero capture ends at 0 instead of keeping
                ' an earlier value, unlike the pass-through methods.
                .Item("77").Total = 0
                If .Item("77").Capturado = True Then
                    ' Cap1 is read as hours, priced at the daily wage divided by 8. Example:
                    ' SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                    If .Item("77").Cap1 <> 0 Then
                        .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    ' A nonzero Cap2 is taken as a direct amount and overrides the hours-based
                    ' figure. Example: Cap1 3 and Cap2 120 leave Total at 120.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    '28.88. Reposición de Tarjta de Vales
    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured pass-through under key 85; keys 86 and 87 below follow the same
                ' rule.
                If .Item("85").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    '28.89. Reposición de Tarjta de Nómina
    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    '28.90. Fondo Fijo
    Public Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    '28.91. Desc-Anticipo 1era.Quincena Pagado en Efectivo
    Public Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured pass-through under key 90; key 91 below follows the same rule.
                If .Item("90").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '28.92. Desc-Anticipo por Fonacot
    Public Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado = True Then
                    '-Cap1:Monto Capturado
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '28.93. SOBREGIRO AJUSTE TXT
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Runs without checking Capturado. Cap1 is overwritten with the value looked up
                ' for the trimmed worker key, the period's current sequence and the period key, so
                ' any manual entry in Cap1 is replaced before Total copies it.
                .Item("99").CAP1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    '28.94. Capturar Redondeo a Favor o en contra
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rounding applies only when the pay type, trimmed and upper-cased, equals
                ' EFECTIVO. For any other pay type, REDO, TOTA and DEDU are left untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim mTotal As Double = 0
                    Dim mRedondeo As Double = 0
                    '-Redondeo al valor entero más cercano
                    mTotal = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the original minus the rounded value, so it is positive
                    ' when rounding went down. Example: TOTA 1234.40 gives mTotal 1234 and
                    ' mRedondeo 0.40; TOTA 1234.60 gives 1235 and -0.40.
                    mRedondeo = .Item("TOTA").Total - mTotal
                    ' Rounding to 2 places removes the binary floating-point residue the
                    ' subtraction can leave, so REDO holds whole cents.
                    mRedondeo = Math.Round(mRedondeo, 2)
                    ' TOTA and DEDU must already hold their totals. Example: TOTA 1234.40 and DEDU
                    ' 500 end as REDO 0.40, TOTA 1234 and DEDU 500.40, so the cents cut from the
                    ' total move into deductions.
                    .Item("REDO").Total = mRedondeo
                    ' TOTA is overwritten only after the difference has been taken from it;
                    ' reversing these steps would make the rounding difference always 0.
                    .Item("TOTA").Total = mTotal
                    '-DEDUCCIONES: Se Incluye el Redondeo
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes the day count from Cap1 only when it is captured. No table is consulted, so an
    ''' uncaptured DAGU keeps its previous Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    '16.- DEL TRABAJADOR (capturada,captura Asist o Incidencias):DIAS PTU;   DIAS PTU   Clave: DPTU,DPTU
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-only rule for DPTU, with no fallback source.
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Sólo Válido para la Clave de Faltas   tipo "F"
        Try
            With mTRABAJADOR
                Dim mFecha1 As Date
                Dim mFecha2 As Date
                Dim mSelect As String
                Dim mRows As Integer = 0
                With mCONCEPTOS
                    ' Inside the innermost With, a leading dot refers to mPERIODO, so the
                    ' FechaCorte and Fecha members below are period dates. This is why concept and
                    ' worker members are written fully qualified.
                    With mPERIODO
                        ' A captured value takes precedence over the count from the absence table.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' Counting happens only when PagoVigencia is exactly "NO". For any
                            ' other value, Total keeps whatever it held before.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Cut type "A" counts absences over the period's cut-off window.
                                ' Any other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFecha1 = .FechaCorteInicial
                                    mFecha2 = .FechaCorteFinal
                                Else
                                    mFecha1 = .FechaInicial
                                    mFecha2 = .FechaFinal
                                End If
                                ' A last movement date inside the window moves the start forward
                                ' to that date, so absences before it are not counted. Example: a
                                ' window from day 1 to day 15 with FechaUltimoMov on day 10 counts
                                ' only days 10 to 15.
                                If mTRABAJADOR.FechaUltimoMov >= mFecha1 And mTRABAJADOR.FechaUltimoMov <= mFecha2 Then mFecha1 = mTRABAJADOR.FechaUltimoMov
                                ' Single quotes in the worker key are doubled so the key stays a
                                ' valid DataTable filter literal. Both date bounds are inclusive,
                                ' and only rows whose tipo is F match.
                                mSelect = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row counts as one day, so two rows on the same
                                ' date count as 2.
                                mRows = gdtFALTAS.Select(mSelect).Length
                                ' Weekly periods are capped at 6 days. Example: 8 matching rows in
                                ' a SEMANAL period give 6. Other categories are not capped.
                                If mPERIODO.Categoria.Trim = "SEMANAL" And mRows > 6 Then mRows = 6
                                ' The count goes into Cap1 as well as Total, so later readers of
                                ' Cap1 see the derived figure, not an empty capture.
                                mCONCEPTOS.Item("DIASF").Cap1 = mRows
                                mCONCEPTOS.Item("DIASF").Total = mRows
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity leave days the same way as DIASF, with three differences. There is no
    ''' PagoVigencia check, so an uncaptured concept is always recounted. Rows come from
    ''' gdtAUSENTISMOSc with tipo PP. No weekly cap is applied.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Sólo Válido para la Clave de Faltas   tipo "Permiso Paternidad"
        Try
            With mTRABAJADOR
                Dim mFecha1 As Date
                Dim mFecha2 As Date
                Dim mSelect As String
                Dim mRows As Integer = 0
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The window choice uses the absence cut type, as in DIASF, not the
                            ' incapacity cut type used further below.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFecha1 = .FechaCorteInicial
                                mFecha2 = .FechaCorteFinal
                            Else
                                mFecha1 = .FechaInicial
                                mFecha2 = .FechaFinal
                            End If
                            ' Moving the start to a last movement date inside the window excludes
                            ' leave days recorded before that movement.
                            If mTRABAJADOR.FechaUltimoMov >= mFecha1 And mTRABAJADOR.FechaUltimoMov <= mFecha2 Then mFecha1 = mTRABAJADOR.FechaUltimoMov
                            mSelect = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' One row is one day; the count is written to both Cap1 and Total
                            ' below.
                            mRows = gdtAUSENTISMOSc.Select(mSelect).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = mRows
                            mCONCEPTOS.Item("DPXP").Total = mRows
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    '26. DEL TRABAJADOR (capturada, de Incapacidades): DIAS INCAPACIDAD ENFER/GRAVEDAD ; INCAPACIDAD ENFER/GRAV Clave: DINCAP,DINCAP
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts illness incapacity days for the worker when nothing was captured, and only when
        ' PagoVigencia is "NO"; otherwise Total keeps its earlier value.
        Try
            With mTRABAJADOR
                Dim mFecha1 As Date
                Dim mFecha2 As Date
                Dim mSelect As String
                Dim mRows As Integer = 0
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Incapacity concepts use their own cut type,
                                ' TipoCorteIncapacidades, so their window can differ from the
                                ' absence window used for DIASF and DPXP.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFecha1 = .FechaCorteInicial
                                    mFecha2 = .FechaCorteFinal
                                Else
                                    mFecha1 = .FechaInicial
                                    mFecha2 = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFecha1 And mTRABAJADOR.FechaUltimoMov <= mFecha2 Then mFecha1 = mTRABAJADOR.FechaUltimoMov
                                mSelect = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                ' Each matching incapacity row counts as one day. No weekly cap is
                                ' applied here, unlike DIASF.
                                mRows = gdtINCAPACIDADES.Select(mSelect).Length
                                mCONCEPTOS.Item("DINCAP").Cap1 = mRows
                                mCONCEPTOS.Item("DINCAP").Total = mRows
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function

    '26. DEL TRABAJADOR (capturada, de Incapacidades): DIAS INCAPACIDAD MATERNIDAD ; INCAPACIDAD MTRNE Clave:
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same window and counting rules as DINCAP, applied to key DIASM.
        Try
            With mTRABAJADOR
                Dim mFecha1 As Date
                Dim mFecha2 As Date
                Dim mSelect As String
                Dim mRows As Integer = 0
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFecha1 = .FechaCorteInicial
                                    mFecha2 = .FechaCorteFinal
                                Else
                                    mFecha1 = .FechaInicial
                                    mFecha2 = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFecha1 And mTRABAJADOR.FechaUltimoMov <= mFecha2 Then mFecha1 = mTRABAJADOR.FechaUltimoMov
                                ' Only rows with clasificacion M are counted, so maternity days
                                ' never overlap the E or T counts.
                                mSelect = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                mRows = gdtINCAPACIDADES.Select(mSelect).Length
                                mCONCEPTOS.Item("DIASM").CAP1 = mRows
                                mCONCEPTOS.Item("DIASM").TOTAL = mRows
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    '26. DEL TRABAJADOR (capturada, de Incapacidades): DIAS INCAPACIDAD RIESGO TRABAJO ; INCAPACIDAD RTRBJ Clave:
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same window and counting rules as DINCAP, applied to key DIAST.
        Try
            With mTRABAJADOR
                Dim mFecha1 As Date
                Dim mFecha2 As Date
                Dim mSelect As String
                Dim mRows As Integer = 0
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFecha1 = .FechaCorteInicial
                                    mFecha2 = .FechaCorteFinal
                                Else
                                    mFecha1 = .FechaInicial
                                    mFecha2 = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFecha1 And mTRABAJADOR.FechaUltimoMov <= mFecha2 Then mFecha1 = mTRABAJADOR.FechaUltimoMov
                                ' Only rows with clasificacion T are counted. If PagoVigencia is
                                ' not "NO" and nothing was captured, DIAST keeps its previous
                                ' Total.
                                mSelect = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                mRows = gdtINCAPACIDADES.Select(mSelect).Length
                                mCONCEPTOS.Item("DIAST").CAP1 = mRows
                                mCONCEPTOS.Item("DIAST").TOTAL = mRows
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
End Class
