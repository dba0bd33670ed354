' Calculates payroll concept values for one worker and one period, writing every result into the
' shared concept collection passed in rather than returning it. Most deductions and day concepts
' only copy the captured amount Cap1 into Total when the concept is flagged as captured. Hours not
' worked are priced from the daily wage, and the overdraft recovery is fetched from stored data.
' The cash rounding step rewrites TOTA, REDO and DEDU, so it depends on those totals already being
' computed. The day-count concepts count matching rows in global absence and incapacity tables
' inside a date window chosen by gPARAMS02, then cap the count for some payroll types; any
' exception is shown in a message box and swallowed, leaving the concept as far as it got.
Option Strict Off
Option Explicit On

Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_SERVICIOS

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

#Region "No Gravable"            

    'CONCEPTO_82
#Region "GASTOS_MEDICOS_MENORES_"
    ''' <summary>
    ''' Pattern shared by the simple concepts below: when Capturado is True, Total becomes Cap1;
    ''' when it is False, nothing is written, so Total keeps whatever value it held before the call.
    ''' The worker and period arguments are not read here, and the function's declared result is
    ''' never set, so callers get their output only through mCONCEPTOS.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            '.. OPERACION ..
            If _CONCEPTOS("82").Capturado = True Then

                _CONCEPTOS("82").Total = _CONCEPTOS("82").Cap1

            End If

        Catch ex As Exception
            ' A missing key "82" or any other error is reported and then swallowed, so a caller
            ' running many formulas in sequence goes on to the next one.
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
#End Region

    'CONCEPTO_83
#Region "GASTOS_MEDICOS_MAYORES_"
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            '.. OPERACION ..
            If _CONCEPTOS("83").Capturado = True Then

                _CONCEPTOS("83").Total = _CONCEPTOS("83").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
#End Region

    'CONCEPTO_84
#Region "DUPLICADO_GAFETE_"
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            '.. OPERACION ..
            If _CONCEPTOS("84").Capturado = True Then

                _CONCEPTOS("84").Total = _CONCEPTOS("84").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
#End Region

    'CONCEPTO_84A
#Region "LITE_SUPPORT_"
    ''' <summary>
    ''' The key "84A" is alphanumeric, so the collection is indexed by string keys, not by numeric
    ''' position.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            '.. OPERACION ..
            If _CONCEPTOS("84A").Capturado = True Then
                _CONCEPTOS("84A").Total = _CONCEPTOS("84A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
#End Region

    'CONCEPTO_69
#Region "NotasConsumo_"
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If _CONCEPTOS("69").Capturado = True Then
                _CONCEPTOS("69").Total = _CONCEPTOS("69").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Same captured-copy rule as the concepts above, applied to key "73".
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'OPERACION
            If _CONCEPTOS("73").Capturado = True Then
                _CONCEPTOS("73").Total = _CONCEPTOS("73").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the copy-only concepts, this one resets Total to 0 first, so an uncaptured concept
    ''' ends at 0 instead of keeping a stale amount.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            _CONCEPTOS("77").Total = 0
            If _CONCEPTOS("77").Capturado = True Then
                If _CONCEPTOS("77").Cap1 <> 0 Then
                    ' Cap1 is read as hours and priced at one eighth of the daily wage; e.g.
                    ' SueldoDiario 400 and Cap1 3 gives (400 / 8) * 3 = 150.
                    _CONCEPTOS("77").Total = ((_TRABAJADOR.SueldoDiario / 8) * _CONCEPTOS("77").Cap1)
                End If
                If _CONCEPTOS("77").Cap2 <> 0 Then
                    ' A nonzero Cap2 is taken as a direct amount and replaces the hours-based
                    ' result, so if both are filled, Cap2 wins (e.g. Cap1 3 and Cap2 90 gives
                    ' Total 90).
                    _CONCEPTOS("77").Total = _CONCEPTOS("77").Cap2
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'OPERACION
            If _CONCEPTOS("85").Capturado = True Then
                _CONCEPTOS("85").Total = _CONCEPTOS("85").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'OPERACION
            If _CONCEPTOS("86").Capturado = True Then
                _CONCEPTOS("86").Total = _CONCEPTOS("86").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'OPERACION
            If _CONCEPTOS("87").Capturado = True Then
                _CONCEPTOS("87").Total = _CONCEPTOS("87").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'OPERACION
            If _CONCEPTOS("90").Capturado = True Then
                _CONCEPTOS("90").Total = _CONCEPTOS("90").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares its name suffix with d_90 but reads and writes concept "91", so both amounts are kept
    ''' separate.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'OPERACION
            If _CONCEPTOS("91").Capturado = True Then
                _CONCEPTOS("91").Total = _CONCEPTOS("91").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

#Region "RECUPERA SOBREGIRO"
    ''' <summary>
    ''' Runs whether or not the concept is captured; Cap1 is overwritten on every call with the
    ''' value from CLS_CONCEPTO.GetSobreGiro for this worker, the period's current sequence and the
    ''' period key, so a hand-captured value does not survive.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _PERIODO As CLS_PERIODO = mPERIODO

            _CONCEPTOS("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(_TRABAJADOR.Clave.Trim(), _PERIODO.SecuenciaActual, _PERIODO.Clave)
            ' Total mirrors the looked-up amount, which keeps Cap1 and Total consistent.
            _CONCEPTOS("99").Total = _CONCEPTOS("99").Cap1
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
#End Region

    'CONCEPTO_REDO_REDONDEO
#Region "REDO_REDONDEO_"
    ''' <summary>
    ''' Must run after TOTA and DEDU hold their final values for the period, because it reads TOTA
    ''' and adds its result onto DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _redondeo As Double = 0

            ' Only cash-paid workers are rounded; the comparison ignores case and surrounding
            ' spaces, and every other payment type leaves TOTA, REDO and DEDU untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                ' Math.Round with 0 digits uses the .NET default banker's rounding, so exact
                ' halves go to the even whole number: 1234.5 becomes 1234, while 1235.5 becomes
                ' 1236.
                Dim mREDO As Double = Math.Round(_CONCEPTOS("TOTA").Total, 0)
                ' The remainder is the original total minus its rounded value; e.g. TOTA 1234.56
                ' rounds to 1235, giving -0.44, and TOTA 1234.40 rounds to 1234, giving 0.40.
                _redondeo = _CONCEPTOS("TOTA").Total - mREDO
                ' Rounding to cents removes floating-point residue left by the subtraction
                ' (1234.56 - 1235 is not exactly -0.44 in Double).
                _redondeo = Math.Round(_redondeo, 2)

                'ASIGNACION DEL REDONDEO
                _CONCEPTOS("REDO").Total = _redondeo
                ' TOTA is replaced by the whole-number amount only after the remainder is taken
                ' from the original value; swapping these two steps would make the remainder
                ' always 0.
                _CONCEPTOS("TOTA").Total = mREDO

                'FORMULA CONCEPTO_TOTAP_DESCUENTO
                _CONCEPTOS("DEDU").Total += _CONCEPTOS("REDO").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "Percepciones"

    'CONCEPTO_DAGU_DIAS_AGUINALDO_
#Region "DAGU_DIAS_AGUINALDO_"
    ''' <summary>
    ''' Day concepts for the year-end bonus and profit sharing follow the captured-copy rule;
    ''' uncaptured, they keep their previous Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '.. OPERACION ..
            If _CONCEPTOS("DAGU").Capturado = True Then
                _CONCEPTOS("DAGU").Total = _CONCEPTOS("DAGU").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

    'CONCEPTO_DPTU_DIAS_PTU_
#Region "DPTU_DIAS_PTU_"
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '.. OPERACION ..
            If _CONCEPTOS("DPTU").Capturado = True Then
                _CONCEPTOS("DPTU").Total = _CONCEPTOS("DPTU").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIASF DiasFaltaInjustificada"
    ''' <summary>
    ''' Captured values win; otherwise the unjustified absence days are counted from gdtFALTAS, but
    ''' only when gPARAMS02.PagoVigencia is "NO". With any other setting nothing is written and the
    ''' concept keeps its earlier Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim mTotalDiasProcesados As Integer = 0


            If _CONCEPTOS("DIASF").Capturado = True Then

                '.. OPERACION ..
                _CONCEPTOS("DIASF").Total = _CONCEPTOS("DIASF").Cap1

            Else


                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFilter As String
                    Dim mFecha1, mFecha2 As Date
                    ' A setting of "A" counts absences between the period's cutoff dates; any
                    ' other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFecha1 = _PERIODO.FechaCorteInicial
                        mFecha2 = _PERIODO.FechaCorteFinal
                    Else
                        mFecha1 = _PERIODO.FechaInicial
                        mFecha2 = _PERIODO.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the window, counting starts from
                    ' that date, so rows dated before it in the same window are not counted. A
                    ' movement outside the window leaves the start unchanged.
                    If (_TRABAJADOR.FechaUltimoMov >= mFecha1 And _TRABAJADOR.FechaUltimoMov <= mFecha2) Then mFecha1 = _TRABAJADOR.FechaUltimoMov

                    ' Single quotes in the worker key are doubled so the key stays a valid literal
                    ' in the DataTable.Select expression; both window ends are inclusive, and only
                    ' rows with tipo 'F' match.
                    mFilter = "(cve146='" & _TRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='F')"
                    ' Each matching row counts as one day, so duplicate rows for the same date are
                    ' counted twice.
                    mTotalDiasProcesados = (gdtFALTAS.Select(mFilter)).Length


                    ' For payroll type "1" the count is capped at 6; e.g. 8 matching rows give 6,
                    ' while any other payroll type keeps 8.
                    If _TRABAJADOR.ClaveTipoNomina.Trim() = "1" And mTotalDiasProcesados > 6 Then
                        mTotalDiasProcesados = 6
                    End If

                    ' Cap1 is overwritten together with Total, so the stored captured field
                    ' reflects the computed count rather than a manual entry.
                    _CONCEPTOS("DIASF").Cap1 = mTotalDiasProcesados
                    _CONCEPTOS("DIASF").Total = mTotalDiasProcesados

                End If


            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
            ' On error the concept may already hold partial values, for example the worker check
            ' done but the count not written.
            Return Nothing
        End Try
    End Function
#End Region

#Region "DPXP DiasPermisoPaternidad"
    ''' <summary>
    ''' Differs from the absence counter above: it has no PagoVigencia check, so when uncaptured it
    ''' always recounts. It reads gdtAUSENTISMOSc rows with tipo 'PP' and applies no day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim mTotalDiasProcesados As Integer = 0

            If _CONCEPTOS("DPXP").Capturado = True Then

                '.. OPERACION ..
                _CONCEPTOS("DPXP").Total = _CONCEPTOS("DPXP").Cap1

            Else
                Dim mFilter As String
                Dim mFecha1, mFecha2 As Date
                ' Uses the same absence cutoff setting as the unjustified absence count, so both
                ' concepts share one window rule.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFecha1 = _PERIODO.FechaCorteInicial
                    mFecha2 = _PERIODO.FechaCorteFinal
                Else
                    mFecha1 = _PERIODO.FechaInicial
                    mFecha2 = _PERIODO.FechaFinal
                End If

                If (_TRABAJADOR.FechaUltimoMov >= mFecha1 And _TRABAJADOR.FechaUltimoMov <= mFecha2) Then mFecha1 = _TRABAJADOR.FechaUltimoMov

                mFilter = "(cve146='" & _TRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                mTotalDiasProcesados = (gdtAUSENTISMOSc.Select(mFilter)).Length

                ' Zero matching rows still writes 0 to both Cap1 and Total, which clears any
                ' earlier value.
                _CONCEPTOS("DPXP").Cap1 = mTotalDiasProcesados
                _CONCEPTOS("DPXP").Total = mTotalDiasProcesados
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
            Return Nothing
        End Try
    End Function
#End Region

#Region "DINCAP DiasIncapacidadEG"
    ''' <summary>
    ''' Counts incapacity rows of classification 'E' in gdtINCAPACIDADES when uncaptured and
    ''' PagoVigencia is "NO". The window comes from the incapacity cutoff setting, not the absence
    ''' one.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim mTotalDiasProcesados As Integer = 0


            If _CONCEPTOS("DINCAP").Capturado = True Then

                '.. OPERACION ..
                _CONCEPTOS("DINCAP").Total = _CONCEPTOS("DINCAP").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFilter As String
                    Dim mFecha1, mFecha2 As Date
                    ' TipoCorteIncapacidades "A" selects the cutoff dates; any other value selects
                    ' the period dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFecha1 = _PERIODO.FechaCorteInicial
                        mFecha2 = _PERIODO.FechaCorteFinal
                    Else
                        mFecha1 = _PERIODO.FechaInicial
                        mFecha2 = _PERIODO.FechaFinal
                    End If

                    If (_TRABAJADOR.FechaUltimoMov >= mFecha1 And _TRABAJADOR.FechaUltimoMov <= mFecha2) Then mFecha1 = _TRABAJADOR.FechaUltimoMov

                    ' This table uses CLAVE_TRABAJADOR and FECHA columns instead of cve146 and
                    ' fha194; only rows with tipo 'I' and classification 'E' are counted, with
                    ' inclusive date bounds.
                    mFilter = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mFecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    mTotalDiasProcesados = (gdtINCAPACIDADES.Select(mFilter)).Length


                    'Periodo semanal: maximo de 6 dias
                    If Mid(_PERIODO.Categoria, 1, 1) = "S" And mTotalDiasProcesados > 6 Then
                        mTotalDiasProcesados = 6
                    End If

                    'Aqui se cumple el control de personal de confianza
                    If Mid(_PERIODO.Categoria, 1, 1) = "Q" And _TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                        If mTotalDiasProcesados > 15 Then
                            mTotalDiasProcesados = 15
                        End If
                    End If


                    ' Cap1 and Total both take the capped count.
                    _CONCEPTOS("DINCAP").Cap1 = mTotalDiasProcesados
                    _CONCEPTOS("DINCAP").Total = mTotalDiasProcesados
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
            Return Nothing
        End Try
    End Function
#End Region

#Region "DIASM DiasIncapacidadMaternidad"
    ''' <summary>
    ''' Same counting and capping rules as the previous incapacity concept, but it keeps only rows
    ''' classified 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim mTotalDiasProcesados As Integer = 0


            If _CONCEPTOS("DIASM").Capturado = True Then

                '.. OPERACION ..
                _CONCEPTOS("DIASM").Total = _CONCEPTOS("DIASM").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim mFilter As String
                    Dim mFecha1, mFecha2 As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFecha1 = _PERIODO.FechaCorteInicial
                        mFecha2 = _PERIODO.FechaCorteFinal
                    Else
                        mFecha1 = _PERIODO.FechaInicial
                        mFecha2 = _PERIODO.FechaFinal
                    End If

                    If (_TRABAJADOR.FechaUltimoMov >= mFecha1 And _TRABAJADOR.FechaUltimoMov <= mFecha2) Then mFecha1 = _TRABAJADOR.FechaUltimoMov

                    ' Only the classification literal differs from the incapacity filter above; a
                    ' row matches one classification, so these counts do not overlap.
                    mFilter = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mFecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    mTotalDiasProcesados = (gdtINCAPACIDADES.Select(mFilter)).Length


                    'Periodo semanal: maximo de 6 dias
                    If Mid(_PERIODO.Categoria, 1, 1) = "S" And mTotalDiasProcesados > 6 Then
                        mTotalDiasProcesados = 6
                    End If

                    'Aqui se cumple el control de personal de confianza
                    If Mid(_PERIODO.Categoria, 1, 1) = "Q" And _TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                        If mTotalDiasProcesados > 15 Then
                            mTotalDiasProcesados = 15
                        End If
                    End If

                    _CONCEPTOS("DIASM").Cap1 = mTotalDiasProcesados
                    _CONCEPTOS("DIASM").Total = mTotalDiasProcesados
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
            Return Nothing
        End Try
    End Function
#End Region

#Region "DIAST DiasIncapacidadRT"
    ''' <summary>
    ''' Same flow again for classification 'T', with the same 6-day and 15-day caps and the same
    ''' PagoVigencia gate.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim mTotalDiasProcesados As Integer = 0


            If _CONCEPTOS("DIAST").Capturado = True Then

                '.. OPERACION ..
                _CONCEPTOS("DIAST").Total = _CONCEPTOS("DIAST").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFilter As String
                    Dim mFecha1, mFecha2 As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFecha1 = _PERIODO.FechaCorteInicial
                        mFecha2 = _PERIODO.FechaCorteFinal
                    Else
                        mFecha1 = _PERIODO.FechaInicial
                        mFecha2 = _PERIODO.FechaFinal
                    End If

                    If (_TRABAJADOR.FechaUltimoMov >= mFecha1 And _TRABAJADOR.FechaUltimoMov <= mFecha2) Then mFecha1 = _TRABAJADOR.FechaUltimoMov

                    ' If gdtINCAPACIDADES has no matching rows, the count is 0 and that 0 is
                    ' written to both fields.
                    mFilter = "(CLAVE_TRABAJADOR='" & _TRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(mFecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    mTotalDiasProcesados = (gdtINCAPACIDADES.Select(mFilter)).Length


                    'Periodo semanal: maximo de 6 dias
                    If Mid(_PERIODO.Categoria, 1, 1) = "S" And mTotalDiasProcesados > 6 Then
                        mTotalDiasProcesados = 6
                    End If

                    'Aqui se cumple el control de personal de confianza
                    If Mid(_PERIODO.Categoria, 1, 1) = "Q" And _TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                        If mTotalDiasProcesados > 15 Then
                            mTotalDiasProcesados = 15
                        End If
                    End If

                    _CONCEPTOS("DIAST").Cap1 = mTotalDiasProcesados
                    _CONCEPTOS("DIAST").Total = mTotalDiasProcesados
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
            Return Nothing
        End Try
    End Function
#End Region

#Region "DIASO DiasPermisoSolidario"
    ''' <summary>
    ''' Counts rows with tipo 'O' in gdtFALTAS under the absence cutoff setting. The cap follows the
    ''' unjustified absence rule by payroll type, not the period-category rule used for
    ''' incapacities.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim _CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _PERIODO As CLS_PERIODO = mPERIODO
            Dim mTotalDiasProcesados As Integer = 0


            If _CONCEPTOS("DIASO").Capturado = True Then

                '.. OPERACION ..
                _CONCEPTOS("DIASO").Total = _CONCEPTOS("DIASO").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then


                    Dim mFilter As String
                    Dim mFecha1, mFecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFecha1 = _PERIODO.FechaCorteInicial
                        mFecha2 = _PERIODO.FechaCorteFinal
                    Else
                        mFecha1 = _PERIODO.FechaInicial
                        mFecha2 = _PERIODO.FechaFinal
                    End If

                    If (_TRABAJADOR.FechaUltimoMov >= mFecha1 And _TRABAJADOR.FechaUltimoMov <= mFecha2) Then mFecha1 = _TRABAJADOR.FechaUltimoMov

                    ' Same table and columns as the unjustified absence filter; only the tipo
                    ' literal changes, so one row cannot feed both counts.
                    mFilter = "(cve146='" & _TRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(mFecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFecha2, "dd/MM/yyyy") & "') and (tipo ='O')"
                    mTotalDiasProcesados = (gdtFALTAS.Select(mFilter)).Length


                    ' Payroll type "1" caps at 6 days; other payroll types have no cap here.
                    If _TRABAJADOR.ClaveTipoNomina.Trim() = "1" And mTotalDiasProcesados > 6 Then
                        mTotalDiasProcesados = 6
                    End If

                    _CONCEPTOS("DIASO").Cap1 = mTotalDiasProcesados
                    _CONCEPTOS("DIASO").Total = mTotalDiasProcesados

                End If


            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
            Return Nothing
        End Try
    End Function
#End Region

#End Region

End Class
