' Computes per-worker values for a set of payroll concepts. Each public function takes the worker,
' the period and the concept collection, writes into concept items looked up by key, and returns
' no value. Most follow one pattern: when an item was captured by hand its Total becomes Cap1,
' otherwise it is left as found. A few derive Totals from worker fields, from other concepts
' (DNOM, TOTA, DEDU) or from global DataTables of absences and incapacities filtered by a date
' window, so those concepts and tables must be filled before these run. Every function catches its
' own exceptions and shows them in a message box, keeping any writes made before the failure.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_GRID
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

    ''-----   CONCEPTOS DE INPUT ----
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The outer With is on the concepts but the inner one is on the worker, so the dotted
        ' members below (TipoTrabajador, ClaveCompania, SueldoDiario) read the worker.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured amount wins outright; the derived amounts below apply only when
                    ' nothing was captured for 77.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    ElseIf Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        ' Only the first two characters of the trimmed worker type are tested, so
                        ' any type beginning with SM reaches here; company keys are compared after
                        ' trimming.
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' Five percent of the daily wage times the DNOM total, which must
                            ' already be computed; e.g. wage 400 and DNOM 15 give 400 × 0.05 = 20,
                            ' then 20 × 15 = 300.
                            mCONCEPTOS.Item("77").Total = (.SueldoDiario * 0.05) * mCONCEPTOS.Item("DNOM").Total
                        End If
                        ' A fixed 284 for company 004; for any other company the Total keeps
                        ' whatever value it already had.
                        If .ClaveCompania.Trim = "004" Then mCONCEPTOS.Item("77").Total = 284
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error is shown but not rethrown, so the payroll run continues with this
            ' concept's Total as it stood.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only pattern shared by the simple deductions that follow: without a capture the
    ''' Total is not reset, so a value set elsewhere survives, and a captured zero still sets Total
    ''' to zero.
    ''' </summary>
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

    ''' <summary>
    ''' Only Cap1 is copied; any other captured fields of 84 are ignored.
    ''' </summary>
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
    ''' Concept 69 follows the same captured-only rule even though it sits apart from the numbered
    ''' block above.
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
    ''' Writes the same key 77 as d_77_CUOTA_SINDICAL_MUSICOS_, so when both run the later call
    ''' decides the Total.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Total is cleared first, so with no capture, or with both captures zero, the
                    ' result is 0 rather than a leftover value.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is taken as hours priced at one eighth of the daily wage; e.g. wage
                        ' 400 and 3 hours give 50 × 3 = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        ' A nonzero Cap2 is a direct amount and, being tested second, replaces the
                        ' hours figure when both are filled.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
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

    ''' <summary>
    ''' Concept 90 keeps the captured-only rule; nothing here draws on an advance table.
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
    ''' Ignores Capturado: Cap1 is always overwritten from CLS_CONCEPTO.GetSobreGiro using the
    ''' worker's trimmed key, the period's current sequence and the period key, and Total follows
    ''' it, so a hand capture of 99 is replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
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
    ''' Must run after TOTA and DEDU hold their final values, since it rewrites both.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only this pay type is rounded; the comparison ignores case and surrounding
                ' spaces, and any other pay type leaves TOTA, DEDU and REDO untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round without a mode sends halves to the nearest even number, so
                    ' 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    Dim tota As Double = System.Math.Round((.Item("TOTA").Total), 0)
                    Dim redo As Double = .Item("TOTA").Total - tota
                    ' The removed fraction is rounded to two places to drop floating-point
                    ' residue; e.g. TOTA 1234.40 gives tota 1234 and redo 0.40, while TOTA 1234.60
                    ' gives 1235 and redo -0.40.
                    redo = System.Math.Round(redo, 2)
                    .Item("REDO").Total = redo
                    .Item("TOTA").Total = tota
                    ' The difference is added to deductions so DEDU accounts for what was taken
                    ' off TOTA, and a negative redo lowers DEDU; a second call finds TOTA whole,
                    ' sets REDO to 0 and adds nothing.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''-----   CONCEPTOS DE OUTPUT ----
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Aguinaldo days come only from a capture; without one the Total is left as it was.
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' PTU days likewise come only from a capture.
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived formula class can replace how unjustified absence days are
    ''' counted.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim contador As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' With no capture, days are counted only when PagoVigencia is NO; for
                            ' any other setting Cap1 and Total are left as they were.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim s_select As String
                                Dim fechai, fechaf As Date
                                ' Setting A selects the period's cut-off dates; any other value
                                ' selects the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fechai = mPERIODO.FechaCorteInicial : fechaf = mPERIODO.FechaCorteFinal
                                Else
                                    fechai = mPERIODO.FechaInicial : fechaf = mPERIODO.FechaFinal
                                End If
                                ' A last movement date inside the window moves the start forward
                                ' to it, so earlier rows are skipped; e.g. a window from the 1st
                                ' to the 15th with a movement on the 10th counts from the 10th.
                                If mTRABAJADOR.FechaUltimoMov >= fechai And mTRABAJADOR.FechaUltimoMov <= fechaf Then fechai = mTRABAJADOR.FechaUltimoMov

                                ' Single quotes in the worker key are doubled so the
                                ' DataTable.Select filter expression stays well formed; the window
                                ' bounds are written as dd/MM/yyyy text.
                                s_select = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") &
                                           "') and (fha194>='" & Format(fechai, "dd/MM/yyyy") &
                                           "' and fha194<='" & Format(fechaf, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Upper bound of the returned array plus one is the row count, 0
                                ' when nothing matches; every matching row counts, so two F rows
                                ' on one date count as two days.
                                contador = CType(gdtFALTAS.Select(s_select), DataRow()).GetUpperBound(0) + 1
                                'max 6 dias
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And contador > 6 Then contador = 6
                                ' Cap1 and Total both receive the count after the cap of 6 for
                                ' pay-type key 1; e.g. 8 matching rows give 6, while other pay
                                ' types keep 8.
                                mCONCEPTOS.Item("DIASF").Cap1 = contador
                                mCONCEPTOS.Item("DIASF").Total = contador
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
    ''' Like DIASF but with no PagoVigencia check and no cap: when nothing was captured it always
    ''' counts PP rows in the absences table.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim contador As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim s_select As String
                            Dim fechai, fechaf As Date
                            ' Chosen by the absence cut-off setting, the same one DIASF uses.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechai = mPERIODO.FechaCorteInicial : fechaf = mPERIODO.FechaCorteFinal
                            Else
                                fechai = mPERIODO.FechaInicial : fechaf = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fechai And mTRABAJADOR.FechaUltimoMov <= fechaf Then fechai = mTRABAJADOR.FechaUltimoMov

                            s_select = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") &
                                        "') and (fha194>='" & Format(fechai, "dd/MM/yyyy") &
                                        "' and fha194<='" & Format(fechaf, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' Reads gdtAUSENTISMOSc rather than the faults table; the count is
                            ' rows matched, 0 when none.
                            contador = CType(gdtAUSENTISMOSc.Select(s_select), DataRow()).GetUpperBound(0) + 1
                            mCONCEPTOS.Item("DPXP").Cap1 = contador
                            mCONCEPTOS.Item("DPXP").Total = contador
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts general-illness incapacity rows (classification E) in gdtINCAPACIDADES, whose columns
    ''' are named differently from the absence tables.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim contador As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim s_select As String
                                Dim fechai, fechaf As Date
                                ' Window chosen by the incapacity cut-off setting rather than the
                                ' absence one, so the two kinds of day can use different ranges.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fechai = mPERIODO.FechaCorteInicial : fechaf = mPERIODO.FechaCorteFinal
                                Else
                                    fechai = mPERIODO.FechaInicial : fechaf = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= fechai And mTRABAJADOR.FechaUltimoMov <= fechaf Then fechai = mTRABAJADOR.FechaUltimoMov

                                s_select = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") &
                                             "') and (FECHA>='" & Format(fechai, "dd/MM/yyyy") &
                                             "' and FECHA<='" & Format(fechaf, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                'clasificacion E = ENFERMEDAD GENERAL
                                contador = CType(gdtINCAPACIDADES.Select(s_select), DataRow()).GetUpperBound(0) + 1
                                'max 6 dias
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And contador > 6 Then contador = 6
                                ' A period category starting with S caps at 6; starting with Q
                                ' caps at 15 only for category factor C with PagoConfianza on;
                                ' e.g. 20 rows in such a Q period give 15, while other workers in
                                ' a Q period keep 20.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If contador > 15 Then contador = 15
                                End If

                                ' The capped count is stored in both Cap1 and Total, so later
                                ' steps read the same figure from either.
                                mCONCEPTOS.Item("DINCAP").Cap1 = contador
                                mCONCEPTOS.Item("DINCAP").Total = contador
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same window, count and caps as DINCAP, applied to classification M rows and stored in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim contador As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim s_select As String
                                Dim fechai, fechaf As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fechai = mPERIODO.FechaCorteInicial : fechaf = mPERIODO.FechaCorteFinal
                                Else
                                    fechai = mPERIODO.FechaInicial : fechaf = mPERIODO.FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= fechai And mTRABAJADOR.FechaUltimoMov <= fechaf Then fechai = mTRABAJADOR.FechaUltimoMov

                                s_select = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") &
                                              "') and (FECHA>='" & Format(fechai, "dd/MM/yyyy") &
                                              "' and FECHA<='" & Format(fechaf, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                'clasificacion M = MATERNIDAD
                                contador = CType(gdtINCAPACIDADES.Select(s_select), DataRow()).GetUpperBound(0) + 1
                                'max 6 dias
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And contador > 6 Then contador = 6
                                ' Same category and factor test as DINCAP; categories starting
                                ' with neither S nor Q are left uncapped.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If contador > 15 Then contador = 15
                                End If

                                ' Both fields get the capped count; when PagoVigencia is not NO
                                ' they are left unchanged.
                                mCONCEPTOS.Item("DIASM").Cap1 = contador
                                mCONCEPTOS.Item("DIASM").Total = contador
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
