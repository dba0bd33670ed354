' Computes one worker's payroll day counts and exempt totals. Each method writes its result into
' the Total, and sometimes the Cap1, of a named concept in the collection it is given, and none of
' them returns a value. A day count is taken from a hand-captured value (Capturado with Cap1) when
' there is one. Otherwise it is counted from rows of an absence or vacation DataTable within a
' date window built from the period and the worker's last movement date. Later methods read totals
' set by earlier ones, gPARAMS02.PagoVigencia switches most branches, and each method catches its
' own exceptions and shows them in a message box instead of rethrowing them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_TIEMPO_EXTRA

Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Only when PagoVigencia is "NO", DAUS gets the sum of DIASF, DIASO, DIASP, DIASR and DIASS in
    ''' both Cap1 and Total, so those five must already be filled for this worker. With any other
    ''' setting DAUS keeps whatever it held. c_DNOM_DiasDeNomina and c_SEPD_SeptimoDia later rebuild
    ''' DAUS from eight concepts instead of five.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFECHA_INICIAL As Date
                            Dim mFECHA_FINAL As Date
                            ' "A" selects the period's cut-off dates. Any other value selects the
                            ' period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_INICIAL = .FechaCorteInicial
                                mFECHA_FINAL = .FechaCorteFinal
                            Else
                                mFECHA_INICIAL = .FechaInicial
                                mFECHA_FINAL = .FechaFinal
                            End If

                            Dim gFECHA_DEL_MOVIMIENTO As Date = mTRABAJADOR.FechaUltimoMov
                            ' Both ends are inclusive. If the window runs from day 1 to day 15 and
                            ' the last movement falls on day 10, the window becomes day 10 to day
                            ' 15. A movement before day 1 or after day 15 leaves the window
                            ' unchanged.
                            If (gFECHA_DEL_MOVIMIENTO >= mFECHA_INICIAL) And _
                            (gFECHA_DEL_MOVIMIENTO <= mFECHA_FINAL) Then
                                mFECHA_INICIAL = gFECHA_DEL_MOVIMIENTO
                            End If

                            'accidente riesgo trabajo
                            'por trabajo sin goce de sueldo
                            'por incapacidad enfermedad enfermedad general
                            'por permiso con sueldo ¿?
                            'por vacaciones (Falta, Permiso, Vacaciones)

                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total

                        End If
                    End With
                End With
            End With
        Catch ex As Exception

            ' The error is only shown, not rethrown, so the payroll run goes on and DAUS keeps
            ' whatever was written before the failure.
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts special-permission days. It reads the worker's own absence table rather than the
    ''' shared global one, and it runs whatever the PagoVigencia setting is.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        Dim mDIAS As Integer = 0
                        Dim mTABLA As DataTable
                        Dim mFILTRO As String
                        ' A captured value always wins: its Cap1 becomes the Total and nothing is
                        ' counted.
                        If mCONCEPTOS.Item("DPE").Capturado = True Then
                            mCONCEPTOS.Item("DPE").Total = mCONCEPTOS.Item("DPE").Cap1
                        Else
                            mTABLA = mTRABAJADOR.GetAusentismos
                            ' If the worker has no absence table, the count stays 0 and DPE.Total
                            ' is set to 0.
                            If mTABLA IsNot Nothing Then
                                ' The filter uses DataTable.Select expression syntax, with
                                ' #-delimited dates in MM/dd/yyyy order. It uses the period's
                                ' plain start and end dates, with no cut-off or last-movement
                                ' adjustment. Each matching row with type 'PE' counts as one day.
                                mFILTRO = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('PE'))"
                                mDIAS = mTABLA.Select(mFILTRO).Length
                            End If

                            mCONCEPTOS.Item("DPE").Total = mDIAS
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paid-permission days (type 'C') for DIASC from the shared table gdtAUSENTISMOSc.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    With mPERIODO

                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASC").Capturado = True Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFILTRO As String
                            Dim mFECHA_INICIAL As Date
                            Dim mFECHA_FINAL As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_INICIAL = .FechaCorteInicial
                                mFECHA_FINAL = .FechaCorteFinal
                            Else
                                mFECHA_INICIAL = .FechaInicial
                                mFECHA_FINAL = .FechaFinal
                            End If

                            Dim gFECHA_DEL_MOVIMIENTO As Date = mTRABAJADOR.FechaUltimoMov
                            If (gFECHA_DEL_MOVIMIENTO >= mFECHA_INICIAL) And _
                            (gFECHA_DEL_MOVIMIENTO <= mFECHA_FINAL) Then
                                mFECHA_INICIAL = gFECHA_DEL_MOVIMIENTO
                            End If
                            ' Rows are matched on the trimmed worker key, on fha194 between the
                            ' window bounds (passed as quoted dd/MM/yyyy text), and on type 'C'.
                            ' The window follows the same cut-off and last-movement rules as in
                            ' c_DAUS_DiasDeAusentismos.
                            mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
                            ' Each matching row counts as one day, so a worker with three 'C' rows
                            ' in the window gets DIASC.Total = 3.
                            mDIAS = gdtAUSENTISMOSc.Select(mFILTRO).Length
                            mCONCEPTOS.Item("DIASC").Total = mDIAS
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rest days (type 'D') for DDESC from gdtAUSENTISMOSc. It follows the same capture,
    ''' PagoVigencia and window rules as c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    With mPERIODO

                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DDESC").Capturado = True Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFILTRO As String
                            Dim mFECHA_INICIAL As Date
                            Dim mFECHA_FINAL As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_INICIAL = .FechaCorteInicial
                                mFECHA_FINAL = .FechaCorteFinal
                            Else
                                mFECHA_INICIAL = .FechaInicial
                                mFECHA_FINAL = .FechaFinal
                            End If

                            Dim gFECHA_DEL_MOVIMIENTO As Date = mTRABAJADOR.FechaUltimoMov
                            If (gFECHA_DEL_MOVIMIENTO >= mFECHA_INICIAL) And _
                            (gFECHA_DEL_MOVIMIENTO <= mFECHA_FINAL) Then
                                mFECHA_INICIAL = gFECHA_DEL_MOVIMIENTO
                            End If
                            mFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='D')"
                            mDIAS = gdtAUSENTISMOSc.Select(mFILTRO).Length

                            mCONCEPTOS.Item("DDESC").Total = mDIAS
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rest days with absence type 'X' for DIASX from gdtAUSENTISMOSc. The capture,
    ''' PagoVigencia and window rules are the same as for DIASC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASX").Capturado = True Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFECHA_INICIAL As Date
                            Dim mFECHA_FINAL As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_INICIAL = .FechaCorteInicial
                                mFECHA_FINAL = .FechaCorteFinal
                            Else
                                mFECHA_INICIAL = .FechaInicial
                                mFECHA_FINAL = .FechaFinal
                            End If

                            Dim gFECHA_DEL_MOVIMIENTO As Date = mTRABAJADOR.FechaUltimoMov
                            If (gFECHA_DEL_MOVIMIENTO >= mFECHA_INICIAL) And _
                            (gFECHA_DEL_MOVIMIENTO <= mFECHA_FINAL) Then
                                mFECHA_INICIAL = gFECHA_DEL_MOVIMIENTO
                            End If
                            Dim mFILTRO As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                            mDIAS = gdtAUSENTISMOSc.Select(mFILTRO).Length

                            mCONCEPTOS.Item("DIASX").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation days for DVAC from gdtVACACIONES, taking rows whose CLAVE_AUSENTISMO is 'V'.
    ''' Unlike the absence counts it runs whatever PagoVigencia is, and its window choice follows
    ''' TipoCorteVacaciones instead of TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DVAC").Capturado = True Then
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                        Else

                            Dim mFILTRO As String
                            Dim mFECHA_INICIAL As Date
                            Dim mFECHA_FINAL As Date
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                mFECHA_INICIAL = .FechaCorteInicial
                                mFECHA_FINAL = .FechaCorteFinal
                            Else
                                mFECHA_INICIAL = .FechaInicial
                                mFECHA_FINAL = .FechaFinal
                            End If

                            Dim gFECHA_DEL_MOVIMIENTO As Date = mTRABAJADOR.FechaUltimoMov
                            If (gFECHA_DEL_MOVIMIENTO >= mFECHA_INICIAL) And _
                            (gFECHA_DEL_MOVIMIENTO <= mFECHA_FINAL) Then
                                mFECHA_INICIAL = gFECHA_DEL_MOVIMIENTO
                            End If

                            mFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & _
                                    Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & _
                                    Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            ' The vacation table has its own column names (CLAVE_TRABAJADOR,
                            ' FECHA), and each matching row is one day.
                            mDIAS = gdtVACACIONES.Select(mFILTRO).Length
                            mCONCEPTOS.Item("DVAC").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVIG to the worker's days minus the days paid through other concepts. It reads the
    ''' Totals of DVAC, DIASC and DPXP and the five absence concepts, so those must already be
    ''' computed for this worker.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTOTAL_DVIG As Double = 0.0
        Dim mTOTAL_AUSENTISMO As Double = 0.0
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DVIG").Capturado = True Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            ' Days paid elsewhere: vacation, paid permission and DPXP. For
                            ' example, DiasTrabajados 15 with DVAC 2, DIASC 1 and DPXP 0 gives
                            ' DVIG = 15 - 3 = 12.
                            mTOTAL_DVIG = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                            mTOTAL_AUSENTISMO = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mTOTAL_DVIG
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' For a period whose category starts with "Q", 15 or more absence
                                ' days force DVIG to 15. This replaces the subtraction above.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTOTAL_AUSENTISMO >= 15 Then
                                    .Item("DVIG").Total = 15
                                End If
                            End If
                            ' A negative result, such as 10 worked days against 12 paid elsewhere,
                            ' is clamped to 0.
                            If .Item("DVIG").Total < 0 Then
                                .Item("DVIG").Total = 0
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' The message includes the worker key so that the failing worker can be identified in
            ' a batch run.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' An alternative DVIG rule: unless DVIG is captured, DVIG.Total is the worker's DiasTrabajados
    ''' with nothing subtracted.
    ''' </summary>
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DVIG")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    Dim mDIAS_DEL_TRABAJADOR As Double = mTRABAJADOR.DiasTrabajados
                    .Total = mDIAS_DEL_TRABAJADOR
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes payroll days (DNOM). It reads DVIG, DVAC, DIASC, SEPD and the absence concepts, so
    ''' those Totals must already hold this worker's values.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDENT As Double = 0.0
        Dim mDSAL As Double = 0.0
        Dim mTRAB As Double = 0.0
        Try
            '21/08/2013
            With mTRABAJADOR
                With mCONCEPTOS

                    ' A captured DNOM overrides DVIG as well, so the two stay equal.
                    If .Item("DNOM").Capturado = True Then
                        .Item("DNOM").Total = .Item("DNOM").Cap1
                        .Item("DVIG").Total = .Item("DNOM").Cap1
                    ' A captured DVIG is passed through unchanged into DNOM.
                    ElseIf .Item("DVIG").Capturado = True Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else
                        If (gPARAMS02.PagoVigencia = "SI") Then
                            ' In this branch mDENT and mDSAL are still 0.0, so the result is
                            ' DiasTrabajados - DVAC + SEPD. For example, 15 - 3 + 2 = 14.
                            .Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            mTRAB = .Item("DNOM").Total

                            .Item("DNOM").Total = mTRAB - (mDENT + mDSAL) + .Item("SEPD").Total
                        Else
                            ' For example, DiasTrabajados 12 plus SEPD 2 gives mTRAB = 14. DVAC 1
                            ' plus DIASC 1 gives mDENT = 2, so DNOM = 12 before absences are taken
                            ' off.
                            mTRAB = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                            mDENT = .Item("DVAC").Total + .Item("DIASC").Total

                            mDSAL = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            .Item("DNOM").Total = mTRAB - mDENT
                            If .Item("DNOM").Total < 0 Then
                                .Item("DNOM").Total = 0
                            End If
                            ' The absence Totals are copied into Cap1. If c_SEPD_SeptimoDia later
                            ' multiplies the Totals by FACTOR_SD, Cap1 still holds the plain day
                            ' counts.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total

                            ' DAUS now covers eight concepts, adding DINCAP, DIASM and DIAST to
                            ' the five used by c_DAUS_DiasDeAusentismos. Continuing the example,
                            ' DIASF 1 and DINCAP 2 give DAUS = 3, and DNOM becomes 12 - 3 = 9.
                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                            .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                        End If
                    End If

                    ' This final clamp applies to every branch, including captured values, so
                    ' DNOM.Total is never below 0.
                    If .Item("DNOM").Total < 0 Then
                        .Item("DNOM").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the seventh-day concept SEPD. When PagoVigencia is "NO", it then scales the absence and
    ''' leave totals by the worker's FACTOR_SD. The scaling step is outside the capture check, so it
    ''' runs even when SEPD is captured.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("SEPD").Capturado = True Then
                        .Item("SEPD").Total = .Item("SEPD").Cap1
                    Else
                        Dim mDIAS_HABILES As Double
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mDIAS_HABILES = .Item("DNOM").Total / 6
                        Else
                            mDIAS_HABILES = .Item("DVIG").Total / 6
                        End If
                        ' In both PagoVigencia modes SEPD is DVIG / 6, with no rounding. For
                        ' example, DVIG 12 gives 2 and DVIG 15 gives 2.5.
                        .Item("SEPD").Cap1 = .Item("DVIG").Total / 6
                        .Item("SEPD").Total = .Item("DVIG").Total / 6
                    End If
                    ' Each of these Totals is multiplied by FACTOR_SD when it is at least 1, and
                    ' set to 0 otherwise. With FACTOR_SD 1.2, a DIASF of 2 becomes 2.4 and a DIASF
                    ' of 0.5 becomes 0. A second call for the same worker would multiply the
                    ' Totals again.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Item("DIASF").Total = IIf(.Item("DIASF").Total >= 1, .Item("DIASF").Total * mTRABAJADOR.FACTOR_SD, 0)
                        .Item("DIASO").Total = IIf(.Item("DIASO").Total >= 1, .Item("DIASO").Total * mTRABAJADOR.FACTOR_SD, 0)
                        .Item("DIASP").Total = IIf(.Item("DIASP").Total >= 1, .Item("DIASP").Total * mTRABAJADOR.FACTOR_SD, 0)
                        .Item("DIASR").Total = IIf(.Item("DIASR").Total >= 1, .Item("DIASR").Total * mTRABAJADOR.FACTOR_SD, 0)
                        .Item("DIASS").Total = IIf(.Item("DIASS").Total >= 1, .Item("DIASS").Total * mTRABAJADOR.FACTOR_SD, 0)
                        .Item("DIASC").Total = IIf(.Item("DIASC").Total >= 1, .Item("DIASC").Total * mTRABAJADOR.FACTOR_SD, 0)
                        .Item("DDESC").Total = IIf(.Item("DDESC").Total >= 1, .Item("DDESC").Total * mTRABAJADOR.FACTOR_SD, 0)
                        .Item("DIASX").Total = IIf(.Item("DIASX").Total >= 1, .Item("DIASX").Total * mTRABAJADOR.FACTOR_SD, 0)
                        .Item("DVAC").Total = IIf(.Item("DVAC").Total >= 1, .Item("DVAC").Total * mTRABAJADOR.FACTOR_SD, 0)

                        ' DAUS is rebuilt from the scaled totals. DINCAP, DIASM and DIAST are not
                        ' multiplied above, so they enter the sum as they are.
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the perceptions listed in gPARAMS02.ConceptosPrevisionSocial into concept 49 and copies
    ''' the result to EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCLAVE As String
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            With mCONCEPTOS
                For Each mCONCEPTO In mCONCEPTOS
                    mCLAVE = mCONCEPTO.Clave.Trim & ","
                    ' The key is tested with a comma on each side, so the list needs a comma after
                    ' every key, the last one too. The test is a substring search over the whole
                    ' list, and only perceptions ("P") count.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mCLAVE) > 0 And mCONCEPTO.TipoConcepto.Trim = "P" Then
                        ' The sum is added with += onto whatever 49.Total already holds, so that
                        ' Total has to start at 0 for the sum to cover this run only.
                        .Item("49").Total += mCONCEPTO.Total
                    End If
                Next
                .Item("EX49").Total = .Item("49").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' EXEN.Total gets the sum of Exento over every perception with a non-zero Total, plus concept
    ''' 49 whatever its type or total. For example, perceptions exempt by 100 and 50 plus an exempt
    ''' 49 of 30 give EXEN = 180.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mTOTAL_EXENTO As Double
        Try

            mTOTAL_EXENTO = 0
            For Each mCONCEPTO In mCONCEPTOS
                If ((mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0)) Or (mCONCEPTO.Clave.Trim = "49") Then
                    mTOTAL_EXENTO += mCONCEPTO.Exento
                End If
            Next

            ' EXEN is overwritten rather than accumulated, so repeating the call gives the same
            ' result.
            mCONCEPTOS.Item("EXEN").Total = mTOTAL_EXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    'Inserto esta linea 01/10/2012
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is read as a percentage. With 40 and EXEN 1000, EXDED = 400 and
                ' EXNDE = 600. With a factor of 0, EXDED and EXNDE keep their earlier values, and
                ' EXEN must be computed first.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFACTOR As Double = gPARAMS02.FactorSubcidio / 100
                    Dim lEXDED As Double = .Item("EXEN").Total * mFACTOR
                    Dim lEXNDE As Double = .Item("EXEN").Total - lEXDED
                    .Item("EXDED").Total = lEXDED
                    .Item("EXNDE").Total = lEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' All of the work is delegated to MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_, and this
            ' wrapper only adds the error message.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function


End Class
