' Each method computes one payroll concept in the shared CLS_COLLECTION_CONCEPTOS collection,
' which is keyed by code strings, and does so by reading and writing the concept's Cap1 and Total.
' Most deduction methods copy a captured amount from Cap1 into Total. d_77 derives its amount from
' the worker's daily salary, d_99 fetches its value through CLS_CONCEPTO.GetSobreGiro, and d_REDO
' rounds TOTA to whole units for cash-paid workers and moves the fraction into DEDU, so it needs
' TOTA and DEDU filled before it runs. The c_ day methods count a worker's rows in the global
' tables gdtFALTAS, gdtAUSENTISMOSc or gdtINCAPACIDADES within a date window chosen through
' gPARAMS02, cap some counts, and store the count in Cap1 and Total. No method returns a value, so
' results travel only through the collection, and each method catches its own exceptions and shows
' them in a MessageBox headed by its name.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_COMUN
Imports LORVAVEX.ESPIRIT.MOD_ORACLE
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CLS_FECHA
Imports System.Data.OleDb
Imports System.Decimal
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is marked Capturado, Total takes the captured Cap1 amount; otherwise Total
    ''' is not touched, so whatever it held before this call stays. Example: Cap1 = 250 and
    ''' Capturado True gives Total = 250.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("80").Capturado = True) Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            ' The error is shown to the user and swallowed, so the caller goes on to the next
            ' concept with this one's Total unchanged.
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured pass-through as d_80, applied to concept "81"; an uncaptured concept keeps its
    ''' earlier Total.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("81").Capturado = True) Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "82": Total becomes Cap1 only when Capturado is True.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("82").Capturado = True) Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "83", with the same rule that nothing is reset when the
    ''' concept is not captured.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("83").Capturado = True) Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "84"; the key "84" is distinct from "84A" handled next.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("84").Capturado = True) Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "84A"; the collection key includes the letter, so it must
    ''' match exactly.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("84A").Capturado = True) Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "69".
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("69").Capturado = True) Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "73".
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("73").Capturado = True) Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the pass-through methods, this one first resets Total to 0, so an uncaptured concept
    ''' always ends at zero instead of keeping an earlier value.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("77").Total = 0

                If (.Item("77").Capturado = True) Then
                    ' Cap1 is turned into money by dividing the daily salary by 8 and multiplying
                    ' by Cap1. Example: SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                    If (.Item("77").Cap1 <> 0) Then .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    ' A nonzero Cap2 replaces whatever the Cap1 line produced, because it runs
                    ' second. Example: Cap1 3 and Cap2 120 give Total 120, and Cap1 0 with Cap2 0
                    ' leaves Total at 0.
                    If (.Item("77").Cap2 <> 0) Then .Item("77").Total = .Item("77").Cap2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "85".
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("85").Capturado = True) Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "86".
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("86").Capturado = True) Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "87".
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("87").Capturado = True) Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "90".
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("90").Capturado = True) Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "91"; it shares its descriptive name with d_90 but reads
    ''' and writes its own key.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("91").Capturado = True) Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is ignored here: Cap1 is always overwritten with the value from
    ''' CLS_CONCEPTO.GetSobreGiro, looked up by the trimmed worker Clave, the period's
    ''' SecuenciaActual and the period Clave, and Total mirrors it. If the lookup throws, both keep
    ''' their previous values.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only workers whose TipoPago, trimmed and upper-cased, equals "EFECTIVO" are rounded; for
    ''' everyone else REDO, TOTA and DEDU are left exactly as they were.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                    ' Math.Round with no mode uses banker's rounding, so an exact .5 goes to the
                    ' even whole number. Example: 1234.5 becomes 1234, while 1235.5 becomes 1236.
                    Dim tota As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the original total minus the rounded one, so it is
                    ' negative when rounding went up. Example: TOTA 1234.56 gives tota 1235 and
                    ' redo -0.44, while TOTA 1234.40 gives tota 1234 and redo 0.40.
                    Dim redo As Double = (.Item("TOTA").Total - tota)
                    ' Rounding to two decimals removes binary floating-point residue left by the
                    ' Double subtraction, such as -0.4399999, before the value is stored.
                    redo = Math.Round(redo, 2)
                    .Item("REDO").Total = redo
                    .Item("TOTA").Total = tota

                    ' DEDU moves by the same signed amount that was taken off TOTA. Example: with
                    ' redo -0.44, DEDU drops by 0.44 while TOTA rises from 1234.56 to 1235.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "DAGU"; the c_ prefix is used here for day-type concepts,
    ''' but the rule is the same as for the d_ methods.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("DAGU").Capturado = True) Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured pass-through for concept "DPTU".
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("DPTU").Capturado = True) Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived formula class can replace this count. A captured value always
    ''' wins; otherwise a count is computed only when PagoVigencia is "NO", and with any other
    ''' setting Cap1 and Total are left untouched.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Inside this With block, the dotted Fecha members refer to the period, while the
            ' worker and the concepts are named in full.
            With mPERIODO
                Dim FA As Integer = 0

                If (mCONCEPTOS.Item("DIASF").Capturado = True) Then
                    mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                Else
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        Dim wFiltro As String
                        Dim fIni As DateTime
                        Dim fFin As DateTime
                        ' TipoCorteAusentismo "A" selects the period's cut-off window
                        ' (FechaCorteInicial to FechaCorteFinal); any other value selects the
                        ' period's own FechaInicial to FechaFinal.
                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                            fIni = .FechaCorteInicial
                            fFin = .FechaCorteFinal
                        Else
                            fIni = .FechaInicial
                            fFin = .FechaFinal
                        End If

                        ' When the worker's last movement falls inside the window, counting starts
                        ' at that movement date, so rows dated before it in the same period are
                        ' excluded. A movement date outside the window leaves the window
                        ' unchanged.
                        If mTRABAJADOR.FechaUltimoMov >= fIni And mTRABAJADOR.FechaUltimoMov <= fFin Then
                            fIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter is a DataTable.Select expression on the cve146, fha194 and
                        ' tipo columns, with both bounds inclusive and the dates written as
                        ' dd/MM/yyyy text; only rows whose tipo is 'F' are matched.
                        wFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and (tipo ='F')"

                        ' The result is the number of matching rows, so two rows for the same
                        ' worker on the same date count twice.
                        FA = gdtFALTAS.Select(wFiltro).Length

                        ' Workers whose trimmed ClaveTipoNomina is "1" are capped at 6. Example: 8
                        ' matching rows give 6, and 4 rows stay 4.
                        If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And FA > 6 Then FA = 6

                        ' Cap1 is set together with Total so that later formulas reading either
                        ' property see the computed count.
                        mCONCEPTOS.Item("DIASF").Cap1 = FA
                        mCONCEPTOS.Item("DIASF").Total = FA
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other counts, this one has no PagoVigencia check, so whenever it is not captured
    ''' it recounts from gdtAUSENTISMOSc. It also has no cap.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                Dim FA As Integer = 0

                If (mCONCEPTOS.Item("DPXP").Capturado = True) Then
                    mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                Else

                    Dim wFiltro As String
                    Dim fIni As DateTime
                    Dim fFin As DateTime
                    ' The window is chosen by TipoCorteAusentismo, the same setting used for the
                    ' absence counts, and it is then narrowed by the last-movement date exactly as
                    ' in c_DIASF.
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                        fIni = .FechaCorteInicial
                        fFin = .FechaCorteFinal
                    Else
                        fIni = .FechaInicial
                        fFin = .FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= fIni And mTRABAJADOR.FechaUltimoMov <= fFin Then
                        fIni = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Same column names and inclusive date bounds as the absence filter, but the
                    ' rows come from gdtAUSENTISMOSc and only tipo 'PP' is matched.
                    wFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and (tipo ='PP')"

                    FA = gdtAUSENTISMOSc.Select(wFiltro).Length

                    mCONCEPTOS.Item("DPXP").Cap1 = FA
                    mCONCEPTOS.Item("DPXP").Total = FA
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts rows from gdtINCAPACIDADES whose tipo is 'I' and whose clasificacion is 'E'. The
    ''' window follows TipoCorteIncapacidades rather than TipoCorteAusentismo, and the cap depends
    ''' on the period category instead of the payroll type.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim FA As Integer = 0

                If (mCONCEPTOS.Item("DINCAP").Capturado = True) Then
                    mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                Else

                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        Dim wFiltro As String
                        Dim fIni As DateTime
                        Dim fFin As DateTime
                        ' An "A" here selects the cut-off dates for incapacity concepts,
                        ' independently of the absence setting used by c_DIASF.
                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fIni = .FechaCorteInicial
                            fFin = .FechaCorteFinal
                        Else
                            fIni = .FechaInicial
                            fFin = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fIni And mTRABAJADOR.FechaUltimoMov <= fFin Then
                            fIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' This table uses the column names CLAVE_TRABAJADOR and FECHA instead of
                        ' cve146 and fha194; the dates are still formatted dd/MM/yyyy and both
                        ' bounds are inclusive.
                        wFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(fFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                        FA = gdtINCAPACIDADES.Select(wFiltro).Length

                        ' Only the first character of the period Categoria is tested. An "S"
                        ' category caps the count at 6, and an empty Categoria gives "", so
                        ' neither cap applies.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And FA > 6 Then FA = 6
                        ' A "Q" period caps the count at 15 only when the worker's CategoriaFactor
                        ' is "C" and PagoConfianza is true. Example: 18 rows give 15 for such a
                        ' worker but stay 18 when CategoriaFactor is anything else.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza And FA > 15 Then FA = 15
                        mCONCEPTOS.Item("DINCAP").Cap1 = FA
                        mCONCEPTOS.Item("DINCAP").Total = FA
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as c_DINCAP, with the same window, narrowing and caps, but it counts
    ''' incapacity rows whose clasificacion is 'M' and writes concept DIASM.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim FA As Integer = 0

                If (mCONCEPTOS.Item("DIASM").Capturado = True) Then
                    mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                Else

                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        Dim wFiltro As String
                        Dim fIni As DateTime
                        Dim fFin As DateTime
                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fIni = .FechaCorteInicial
                            fFin = .FechaCorteFinal
                        Else
                            fIni = .FechaInicial
                            fFin = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fIni And mTRABAJADOR.FechaUltimoMov <= fFin Then
                            fIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The only difference from the DINCAP filter is clasificacion 'M', so a
                        ' row is counted by exactly one of DINCAP, DIASM and DIAST according to
                        ' its clasificacion.
                        wFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(fFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                        FA = gdtINCAPACIDADES.Select(wFiltro).Length

                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And FA > 6 Then FA = 6
                        ' The same 6-day cap for "S" periods and 15-day cap for "Q" periods apply
                        ' here, with the same worker and parameter conditions.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza And FA > 15 Then FA = 15
                        mCONCEPTOS.Item("DIASM").Cap1 = FA
                        mCONCEPTOS.Item("DIASM").Total = FA
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as c_DINCAP for incapacity rows whose clasificacion is 'T', written to
    ''' concept DIAST.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim FA As Integer = 0

                If (mCONCEPTOS.Item("DIAST").Capturado = True) Then
                    mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                Else

                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        Dim wFiltro As String
                        Dim fIni As DateTime
                        Dim fFin As DateTime
                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fIni = .FechaCorteInicial
                            fFin = .FechaCorteFinal
                        Else
                            fIni = .FechaInicial
                            fFin = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fIni And mTRABAJADOR.FechaUltimoMov <= fFin Then
                            fIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        wFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(fFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

                        FA = gdtINCAPACIDADES.Select(wFiltro).Length

                        ' The caps mirror the other incapacity counts: 6 for an "S" period, and 15
                        ' for a "Q" period when the worker's CategoriaFactor is "C" and
                        ' PagoConfianza is set.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And FA > 6 Then FA = 6
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza And FA > 15 Then FA = 15
                        mCONCEPTOS.Item("DIAST").Cap1 = FA
                        mCONCEPTOS.Item("DIAST").Total = FA
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as c_DIASF, using gdtFALTAS, TipoCorteAusentismo and the PagoVigencia "NO" gate,
    ''' but it counts only rows whose tipo is 'O' and writes concept DIASO.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim FA As Integer = 0

                If (mCONCEPTOS.Item("DIASO").Capturado = True) Then
                    mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                Else
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        Dim wFiltro As String
                        Dim fIni As DateTime
                        Dim fFin As DateTime
                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                            fIni = .FechaCorteInicial
                            fFin = .FechaCorteFinal
                        Else
                            fIni = .FechaInicial
                            fFin = .FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fIni And mTRABAJADOR.FechaUltimoMov <= fFin Then
                            fIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        wFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fFin, "dd/MM/yyyy") & "') and (tipo ='O')"

                        FA = gdtFALTAS.Select(wFiltro).Length
                        ' The 6-day cap is keyed on ClaveTipoNomina "1", as in c_DIASF, not on the
                        ' period category used by the incapacity counts.
                        If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And FA > 6 Then FA = 6

                        mCONCEPTOS.Item("DIASO").Cap1 = FA
                        mCONCEPTOS.Item("DIASO").Total = FA
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
End Class
