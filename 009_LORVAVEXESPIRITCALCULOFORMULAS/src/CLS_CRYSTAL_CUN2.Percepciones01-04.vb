' Computes the salary-type perceptions and day-based absence deductions of a payroll run, writing
' each result into items of the shared concept collection, which is keyed by concept code. Every
' function reads one concept's Capturado flag to choose between manually captured values (Cap1,
' Cap2, Cap3) and an amount derived from day counters or the worker's daily salary, and always
' finishes by forcing Exento to zero so Gravado equals Total. Several functions also write shared
' counters that others read: p_01 assigns DNOM and p_02 adds to it, so p_01 must run first or the
' seventh-day days are overwritten. Concepts 01, 01A, 03 and 04 accumulate into PGR1 with +=, so
' PGR1 has to be reset by the caller before each pass. Exceptions are shown in a message box and
' not rethrown, so a failed formula leaves its concept partly updated.
Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO

    '03/04/2015 PROPOSICION
    Private OPERACION As String

    ''' <summary>
    ''' Base salary (concept 01). Priority is: captured 01 values, then a captured DVIG day count,
    ''' then the vigencias calculation from the worker's kardex. The optional modo only matters in
    ''' that last branch, where "N" enables the movement-based daily salary; the default "" always
    ''' uses the simple days × daily salary product.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                 Optional modo As String = "") As Object
        Try
            'Cálculo de sueldo por vigencias
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' Captured 01 wins even when DVIG is also captured; DVIG is only looked at when 01 was
            ' not captured.
            If CONCEPTOS.Item("01").Capturado = True Then
                ' Cap1 holds days. Example: Cap1 = 7 and SueldoDiario = 300 gives DNOM.Total = 7
                ' and 01.Total = 2100. DNOM is assigned here, not added to, so this discards any
                ' DNOM days written before this call.
                If CONCEPTOS.Item("01").Cap1 <> 0 Then
                    'PREVISIÓN DE DÍAS
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1  'PREVISION DE DÍAS
                Else
                    ' With no days captured, Cap2 is taken as a ready-made amount. If both are
                    ' zero the salary becomes 0, and DNOM is left untouched.
                    If CONCEPTOS.Item("01").Cap2 <> 0 Then
                        CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                    Else
                        CONCEPTOS.Item("01").Total = 0
                    End If
                End If
            ElseIf CONCEPTOS.Item("DVIG").Capturado = True Then
                ' Cap1 is overwritten with the DVIG days so the stored day count matches the
                ' amount. Example: DVIG.Total = 15 and SueldoDiario = 300 gives 4500.
                CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total 'VIGENCIA
                CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1 'VIGENCIA
            Else
                'Cálculo de sueldo por vigencias
                CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total 'VIGENCIA
                ' Loads the worker's kardex data on every pass through this branch, before the
                ' movement check below runs.
                TRABAJADOR.LoadKardexBasico()
                ' VB's And does not short-circuit, so the validation call runs even when modo is
                ' not "N". Only both being true selects the movement-based salary.
                If TRABAJADOR.GetValidaSueldosVigenciaMovimiento(TRABAJADOR.ClaveCompania.Trim, PERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                    TRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(TRABAJADOR, PERIODO.TipoNomina.ToString.Trim)
                    ' In this case the total is taken directly from vig_sueldo_diario instead of
                    ' days × daily salary. Cap1 still holds the DVIG days set above, so Cap1 ×
                    ' SueldoDiario need not equal Total.
                    CONCEPTOS.Item("01").Total = TRABAJADOR.vig_sueldo_diario
                Else
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1 'VIGENCIA
                End If

            End If
            'FIN - Cálculo de sueldo por vigencias
            CONCEPTOS.Item("01").Exento = 0
            ' With Exento fixed at 0, the whole salary is taxable. Any exempt logic would have to
            ' change Exento before this subtraction.
            CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento
            ' Accumulates into PGR1. Calling this formula twice without resetting PGR1 adds the
            ' salary twice.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01").Total
        Catch ex As Exception
            ' The message carries the function name. Values already assigned before the failure,
            ' such as DNOM or Cap1, stay in the collection.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fee income (concept 01A). A captured Cap1 is used as the full amount. Otherwise the worker's
    ''' monthly salary is paid unchanged, with no day proration.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO


        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' Only Cap1 is considered here. Cap2 and Cap3 are ignored even when captured.
            If CONCEPTOS.Item("01A").Capturado = True Then

                CONCEPTOS.Item("01A").Total = CONCEPTOS.Item("01A").Cap1
            Else
                CONCEPTOS.Item("01A").Total = TRABAJADOR.SueldoMensual 'VIGENCIA
            End If

            ' Added to PGR1 before Exento and Gravado are set. The order has no effect because the
            ' sum uses only Total.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01A").Total
            CONCEPTOS.Item("01A").Exento = 0
            CONCEPTOS.Item("01A").Gravado = CONCEPTOS.Item("01A").Total - CONCEPTOS.Item("01A").Exento


        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Assimilable fees (concept 01B). The amount comes only from a captured Cap1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            ' When not captured, Total keeps whatever value it already held, since nothing resets
            ' it. Unlike 01, 01A, 03 and 04, this concept is not added to PGR1.
            If CONCEPTOS.Item("01B").Capturado = True Then
                CONCEPTOS.Item("01B").Total = CONCEPTOS.Item("01B").Cap1
            End If
            CONCEPTOS.Item("01B").Exento = 0
            CONCEPTOS.Item("01B").Gravado = CONCEPTOS.Item("01B").Total - CONCEPTOS.Item("01B").Exento


        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh day (concept 02). Captured values follow the chain Cap1 days, then Cap2 amount, then
    ''' Cap3 amount, then 0. Uncaptured, the days come from SEPD and are paid at the daily salary.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '----------------------------------------------------------------------------------------------------------
        '----------SEPTIMO DIA CON SU FORMULA-----------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------

        Try
            ' concept is a reference to the collection item, so assigning its fields updates the
            ' collection directly.
            Dim concepto = mCONCEPTOS.Item("02")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    ' Example: Cap1 = 1 day at SueldoDiario 300 gives Total 300, DNOM grows by 1
                    ' and SEPD.Total becomes 1.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario
                    ' Adds to DNOM rather than assigning it, because p_01 assigns DNOM. Running
                    ' p_01 afterwards with captured 01 days would replace this sum.
                    mCONCEPTOS.Item("DNOM").Total += concepto.Cap1
                    mCONCEPTOS.Item("SEPD").Total = concepto.Cap1
                Else
                    ' Cap2 and Cap3 are whole amounts, not days. They write no day counter, so
                    ' DNOM and SEPD stay as they were.
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If

            Else  '9 FEBRERO 2012

                'Nunca se captura el 7mo en los registros de vigencia por periodo (por ley 6).
                '8 agosto 2013. Pasara mientras exista siempre en la tabla de incidencias por periodo de pago.

                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    ' The PagoVigencia parameter picks which SEPD field holds the days: Cap1 when
                    ' it is "NO", Total for any other value, including an empty one.
                    concepto.Cap1 = mCONCEPTOS.Item("SEPD").Cap1 'DÍAS SS
                Else
                    concepto.Cap1 = mCONCEPTOS.Item("SEPD").Total 'DÍAS SS
                End If


                ' Days × daily salary. Example: 1 × 300 = 300. If SEPD has no days, the seventh
                ' day pays 0.
                concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Not exempt, so Gravado equals Total.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------------------------------------------------------------
    '----------FALTA INJUSTIFICADA -----------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Unjustified absence (concept 02A), a deduction. Captured Cap1 days are stored in
            ' DIASF and multiplied by -1. Uncaptured, the DIASF days already present are charged.
            Dim concepto = mCONCEPTOS.Item("02A")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASF").Total = concepto.Cap1
                    ' Example: 2 days × 300 × -1 = -600. The negative total lowers the payroll
                    ' when concepts are summed.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        ' Cap2 and Cap3 are copied without changing their sign, so a deduction
                        ' entered there must already be negative to reduce pay.
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' Cap1 mirrors the DIASF days so reports show the count behind the deducted
                ' amount.
                concepto.Cap1 = mCONCEPTOS.Item("DIASF").Total
                If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                    concepto.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    concepto.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
            End If
            ' Gravado becomes negative too, reducing the taxable base by the absence amount.
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------
    '----------INCAP EG -----------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Sickness incapacity (concept 02B). It follows the same deduction pattern as 02A, but
            ' its day counter is DINCAP: captured Cap1 days are written into it, and uncaptured
            ' runs read from it.
            Dim concepto = mCONCEPTOS.Item("02B")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DINCAP").Total = concepto.Cap1
                    ' Example: 3 days × 300 × -1 = -900, with DINCAP.Total = 3.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        ' The amount fallbacks keep their entered sign. Only the days path is
                        ' negated.
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If

            Else
                ' When DINCAP.Total is 0, the deduction is 0 and Cap1 becomes 0.
                concepto.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                concepto.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------
    '----------INCAP Maternidad -----------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Maternity incapacity (concept 02C). It uses the same days × daily salary × -1
            ' deduction, with DIASM as its shared day counter.
            Dim concepto = mCONCEPTOS.Item("02C")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    ' DIASM is assigned, not added to, so the captured days replace any value
                    ' another formula left there.
                    mCONCEPTOS.Item("DIASM").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' Uncaptured path: the days come from DIASM and are deducted at the current daily
                ' salary.
                concepto.Cap1 = mCONCEPTOS.Item("DIASM").Total
                concepto.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------
    '----------INCAP RT -----------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Work-risk incapacity (concept 02D). It uses the same deduction rules, with DIAST as
            ' its shared day counter.
            Dim concepto = mCONCEPTOS.Item("02D")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIAST").Total = concepto.Cap1
                    ' Example: 5 days × 300 × -1 = -1500.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' Cap1 is refreshed from DIAST so it always matches the days used in the amount.
                concepto.Cap1 = mCONCEPTOS.Item("DIAST").Total
                concepto.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '----------------------------------------------------------------------------------------------------------
        '----------PERMISO SOLIDARIO S/SUELDO-----------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------
        Try
            ' Solidarity leave without pay (concept 02E). It is a negative days × daily salary
            ' deduction, tracked in DIASO.
            Dim concepto = mCONCEPTOS.Item("02E")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASO").Total = concepto.Cap1
                    ' DIASO receives the captured days, so other readers of DIASO see the same
                    ' count that was charged here.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' With no capture, DIASO supplies the days. A zero count leaves the deduction at
                ' 0.
                concepto.Cap1 = mCONCEPTOS.Item("DIASO").Total
                concepto.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Unpaid leave (concept 02F). It is a negative days × daily salary deduction, tracked
            ' in DIASP.
            Dim concepto = mCONCEPTOS.Item("02F")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASP").Total = concepto.Cap1
                    ' Example: 2 days × 300 × -1 = -600, with DIASP.Total = 2.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' The uncaptured path reads the days from DIASP, the counter this formula writes
                ' when captured.
                concepto.Cap1 = mCONCEPTOS.Item("DIASP").Total
                concepto.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------
    '----------RETARDOS -----------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Late arrivals (concept 02G). Each captured Cap1 unit is charged as a full day's
            ' salary and recorded in DIASR.
            Dim concepto = mCONCEPTOS.Item("02G")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASR").Total = concepto.Cap1
                    ' Example: Cap1 = 1 gives -300 at SueldoDiario 300. There is no
                    ' fraction-of-day factor.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' Uncaptured: DIASR.Total is treated as whole days deducted at the daily salary.
                concepto.Cap1 = mCONCEPTOS.Item("DIASR").Total
                concepto.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------
    '----------SUSPENDIDO DEL TRABAJO -----------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Suspension (concept 02H). It is a negative days × daily salary deduction, tracked in
            ' DIASS.
            Dim concepto = mCONCEPTOS.Item("02H")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASS").Total = concepto.Cap1
                    ' Example: 4 days × 300 × -1 = -1200.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' Cap1 is overwritten from DIASS, so a previously captured Cap1 is not kept on the
                ' uncaptured path.
                concepto.Cap1 = mCONCEPTOS.Item("DIASS").Total
                concepto.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function


    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Paid leave (concept 02I). It follows the same capture chain as the deductions but
            ' keeps a positive sign, tracked in DIASC.
            Dim concepto = mCONCEPTOS.Item("02I")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASC").Total = concepto.Cap1
                    ' There is no -1 factor here. Example: 2 days × 300 = +600.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' Uncaptured: the DIASC days are paid at the daily salary, as a positive amount.
                concepto.Cap1 = mCONCEPTOS.Item("DIASC").Total
                concepto.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Paternity leave (concept 02P). Captured Cap1 is taken directly as the amount, not as
            ' days, and there is no Cap2 or Cap3 fallback. Uncaptured, the DPXP days are paid at
            ' the daily salary.
            Dim concepto = mCONCEPTOS.Item("02P")

            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then

                    ' No day counter is written on the captured path, so DPXP is left as it was.
                    concepto.Total = concepto.Cap1
                Else

                    concepto.Total = 0

                End If
            Else
                ' Example: DPXP.Total = 5 at SueldoDiario 300 gives Cap1 = 5 and Total = 1500.
                concepto.Cap1 = mCONCEPTOS("DPXP").Total
                concepto.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------------------------------
    '----------DESCANSO POR VACACIONES-----------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Vacation rest (concept 02J). It is a negative days × daily salary deduction, with
            ' DIASX as its day counter.
            Dim concepto = mCONCEPTOS.Item("02J")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASX").Total = concepto.Cap1
                    ' Example: 6 days × 300 × -1 = -1800, with DIASX.Total = 6.
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' Uncaptured: the DIASX days are deducted, and Cap1 records them.
                concepto.Cap1 = mCONCEPTOS.Item("DIASX").Total
                concepto.Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions (concept 03). The Capturado flag is not checked. The first non-zero of Cap1,
    ''' Cap2 and Cap3 becomes the amount, and the result is added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            ' Example: Cap1 = 0, Cap2 = 1200, Cap3 = 500 gives Total = 1200. Cap3 is only used
            ' when both earlier fields are zero.
            If CONCEPTOS.Item("03").Cap1 <> 0 Then
                CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap1
            Else
                If CONCEPTOS.Item("03").Cap2 <> 0 Then
                    CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap2
                Else
                    If CONCEPTOS.Item("03").Cap3 <> 0 Then
                        ' If all three fields are zero, Total is not reset and keeps its previous
                        ' value, which is then added to PGR1.
                        CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap3
                    End If
                End If
            End If
            ' Accumulates into PGR1 together with 01, 01A and 04.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("03").Total

            CONCEPTOS.Item("03").Exento = 0
            CONCEPTOS.Item("03").Gravado = CONCEPTOS.Item("03").Total - CONCEPTOS.Item("03").Exento

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extra rooms (concept 04). Total is reset to 0 first. Captured values give Cap1 × the
    ''' per-unit parameter gPARAMS02.CuartosExtras plus a Cap2 adjustment; otherwise the count and
    ''' cost come from CLS_CALCULO.CalculoCuartosExtras for the period.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        '----------------------------------------------------------------------------------------------------------
        '----------CUARTO EXTRA-----------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        ' Starts as an empty table, but the uncaptured path replaces it with the calculation
        ' result, which may be Nothing.
        Dim CUARTOS_EXTRAS As DataTable = New DataTable

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            Dim dtCuartosExtras As DataRow

            Dim COSTO_TOTAL As Double = 0

            Dim TOTAL_CUARTOS As Integer = 0

            ' The reset ensures a missing or empty calculation result yields 0 rather than a stale
            ' amount carried over from an earlier pass.
            CONCEPTOS.Item("04").Total = 0

            If CONCEPTOS.Item("04").Capturado = True Then
                ' Example: Cap1 = 3 and CuartosExtras = 150 gives 450. Adding Cap2 = 50 makes
                ' Total 500.
                CONCEPTOS.Item("04").Total = CONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                CONCEPTOS.Item("04").Total += CONCEPTOS.Item("04").Cap2
            Else
                ' The query is bounded by the worker's company and key, the period's FechaInicial
                ' to FechaFinal, the per-unit parameter and the upper-cased form key.
                CUARTOS_EXTRAS = CLS_CALCULO.CalculoCuartosExtras(TRABAJADOR.ClaveCompania.Trim, TRABAJADOR.Clave.Trim, PERIODO.FechaInicial, PERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                ' A Nothing result skips everything below, leaving Cap1 unchanged and Total at the
                ' 0 set above.
                If CUARTOS_EXTRAS IsNot Nothing Then
                    If CUARTOS_EXTRAS.Rows.Count > 0 Then
                        ' Only the first row is read. Any further rows are ignored.
                        dtCuartosExtras = CUARTOS_EXTRAS.Rows(0)

                        ' IIf evaluates both arguments. The DBNull test only chooses which one is
                        ' kept, and a DBNull column gives 0.
                        COSTO_TOTAL = IIf(IsDBNull(dtCuartosExtras("COSTO_TOTAL")) = False, dtCuartosExtras("COSTO_TOTAL"), 0)
                        TOTAL_CUARTOS = IIf(IsDBNull(dtCuartosExtras("TOTAL_CUARTOS")) = False, dtCuartosExtras("TOTAL_CUARTOS"), 0)
                    End If
                    ' An empty table still reaches here, with TOTAL_CUARTOS and COSTO_TOTAL at 0,
                    ' so Cap1 and Total are both zeroed.
                    CONCEPTOS.Item("04").Cap1 = TOTAL_CUARTOS
                    CONCEPTOS.Item("04").Total = COSTO_TOTAL
                End If
            End If

            ' Added to PGR1 after the cost is settled, so a captured or computed amount of 0 adds
            ' nothing.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("04").Total

            CONCEPTOS.Item("04").Exento = 0
            ' Not exempt: the whole extra-room amount is taxable.
            CONCEPTOS.Item("04").Gravado = CONCEPTOS.Item("04").Total - CONCEPTOS.Item("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
