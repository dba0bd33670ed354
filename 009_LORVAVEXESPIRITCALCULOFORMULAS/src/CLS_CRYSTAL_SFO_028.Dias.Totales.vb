' Works out payroll day counts for one worker and one period. Incapacity days, several kinds of
' absence, paid leave, rest and vacation days each come from counting matching rows of a global
' DataTable within a date window. Those counts are then combined into the absence total (DAUS) and
' the payroll days (DNOM). From DNOM, the social-welfare exempt amount (EX49) is capped. Every
' method reads and writes entries of the shared concepts collection by key, so the counting
' methods must run before c_DAUS and c_DNOM, and c_DNOM must run before c_49. Results travel only
' through that collection, and any exception is shown in a message box rather than raised.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CONCEPTO
Imports LORVAVEX.ESPIRIT.PERIODO
Imports LORVAVEX.ESPIRIT.TRABAJADOR
Imports LORVAVEX.ESPIRIT.TIEMPOEXTRA


Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts incapacity rows in gdtINCAPACIDADES of tipo 'I' and clasificacion 'T' for this worker
    ''' inside the period window and stores the count in DIAST. Each matching row counts as one day.
    ''' The count is capped at 6 for periods whose category starts with "S", and at 15 for "Q"
    ''' periods of workers whose CategoriaFactor is "C" when PagoConfianza is on.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                Dim vINCAP As Integer = 0
                With mCONCEPTOS
                    ' A captured concept keeps the hand-entered Cap1 as its Total, and no table
                    ' lookup is done.
                    If .Item("DIAST").Capturado = True Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                    Else
                        ' When PagoVigencia is not "NO", DIAST is left exactly as it was; neither
                        ' Cap1 nor Total is touched.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim VCLAVE As String
                            Dim F1 As Date
                            Dim F2 As Date
                            ' TipoCorteIncapacidades "A" selects the period's cut-off dates; any
                            ' other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                F1 = mPERIODO.FechaCorteInicial
                                F2 = mPERIODO.FechaCorteFinal
                            Else
                                F1 = mPERIODO.FechaInicial
                                F2 = mPERIODO.FechaFinal
                            End If
                            ' When the worker's last movement date falls inside the window (both
                            ' ends inclusive), the window starts there instead. For example, with
                            ' a window of 01/03 to 15/03 and a last movement on 10/03, only rows
                            ' from 10/03 to 15/03 are counted.
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            'FALTAS - transicion
                            VCLAVE = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(F1, "dd/MM/yyyy") & "' and FECHA<='" & Format(F2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            ' The filter doubles single quotes in the worker key so the Select
                            ' expression still parses. The result is the number of matching rows,
                            ' so two rows on the same date count as two days.
                            vINCAP = MOD_TABLAS.gdtINCAPACIDADES.Select(VCLAVE).Length
                            ' Only the first character of Categoria is tested. For example, 8
                            ' matching rows in a weekly period become 6.
                            If (Mid(mPERIODO.Categoria, 1, 1) = "S") And (vINCAP > 6) Then 'semanal - incapacidad 6 dias
                                vINCAP = 6
                            End If

                            ' All three conditions plus the count test must hold for the cap. For
                            ' example, 17 rows in a "Q" period for a "C" worker with PagoConfianza
                            ' on become 15; with PagoConfianza off they stay 17.
                            If (Mid(mPERIODO.Categoria, 1, 1) = "Q") And (mTRABAJADOR.CategoriaFactor = "C") And gPARAMS02.PagoConfianza And vINCAP > 15 Then
                                vINCAP = 15
                            End If

                            ' Both Cap1 and Total receive the count, because c_DNOM later copies
                            ' Totals into Cap1 and sums them for DAUS.
                            .Item("DIAST").Cap1 = vINCAP
                            .Item("DIAST").Total = vINCAP
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error is only displayed. DIAST keeps whatever values were set before the
            ' failure, and the caller carries on.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    'Permiso solidario
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts permiso solidario rows (tipo 'O') in gdtFALTAS, matched on cve146 and fha194,
        ' within the absence window and stores the count in DIASO. It follows the same path as
        ' c_DIAST, but the window setting is TipoCorteAusentismo and the weekly cap depends on the
        ' worker's payroll type rather than the period category.
        Try
            With mTRABAJADOR
                Dim vDIASO As Integer = 0
                With mCONCEPTOS
                    If .Item("DIASO").Capturado = True Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim VCLAVE As String
                            Dim F1 As Date
                            Dim F2 As Date
                            ' TipoCorteAusentismo drives the window for DIASO, DIASP, DIASR,
                            ' DIASS, DIASC, DDESC, DIASX and DAUS alike, so changing it moves all
                            ' of them together.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = mPERIODO.FechaCorteInicial
                                F2 = mPERIODO.FechaCorteFinal
                            Else
                                F1 = mPERIODO.FechaInicial
                                F2 = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            'FALTAS - transicion
                            VCLAVE = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and (tipo ='O')"
                            ' Each matching gdtFALTAS row adds one to the count; there is no
                            ' deduplication by date.
                            vDIASO = MOD_TABLAS.gdtFALTAS.Select(VCLAVE).Length
                            ' The cap applies only when the trimmed ClaveTipoNomina is exactly
                            ' "1". For example, 7 rows become 6, while any other payroll type
                            ' keeps the raw count.
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (vDIASO > 6) Then 'semanal - permiso solidario 1 dia aplica al ciclo
                                vDIASO = 6
                            End If

                            ' Cap1 and Total are kept equal so that c_DAUS and c_DNOM, which sum
                            ' both fields, see the same number.
                            .Item("DIASO").Cap1 = vDIASO
                            .Item("DIASO").Total = vDIASO
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    'Permiso sin sueldo
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts permiso sin sueldo rows (tipo 'P') in gdtFALTAS within the absence window into
        ' DIASP. It uses the same capture check, date clamp and payroll-type "1" cap of 6 as
        ' c_DIASO.
        Try
            With mTRABAJADOR
                Dim vDIASP As Integer = 0
                With mCONCEPTOS
                    If .Item("DIASP").Capturado = True Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim VCLAVE As String
                            Dim F1 As Date
                            Dim F2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = mPERIODO.FechaCorteInicial
                                F2 = mPERIODO.FechaCorteFinal
                            Else
                                F1 = mPERIODO.FechaInicial
                                F2 = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            'FALTAS - transicion
                            VCLAVE = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and (tipo ='P')"
                            ' The count feeds c_DAUS and c_DNOM through DIASP's Cap1 and Total.
                            vDIASP = MOD_TABLAS.gdtFALTAS.Select(VCLAVE).Length
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (vDIASP > 6) Then 'semanal - permiso sin sueldo 1 dia aplica al ciclo
                                vDIASP = 6
                            End If

                            .Item("DIASP").Cap1 = vDIASP
                            .Item("DIASP").Total = vDIASP
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    'Retardos
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts late-arrival rows (tipo 'R') in gdtFALTAS within the absence window into DIASR.
        ' Each row counts as one unit, capped at 6 for payroll type "1", exactly like the other
        ' gdtFALTAS counters.
        Try
            With mTRABAJADOR
                Dim vDIASR As Integer = 0
                With mCONCEPTOS
                    If .Item("DIASR").Capturado = True Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim VCLAVE As String
                            Dim F1 As Date
                            Dim F2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = mPERIODO.FechaCorteInicial
                                F2 = mPERIODO.FechaCorteFinal
                            Else
                                F1 = mPERIODO.FechaInicial
                                F2 = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            'FALTAS - transicion
                            VCLAVE = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and (tipo ='R')"
                            ' The result is the row count for this worker, dates inclusive at both
                            ' ends of the clamped window.
                            vDIASR = MOD_TABLAS.gdtFALTAS.Select(VCLAVE).Length
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (vDIASR > 6) Then 'semanal - retardo 1 dia aplica al ciclo
                                vDIASR = 6
                            End If

                            .Item("DIASR").Cap1 = vDIASR
                            .Item("DIASR").Total = vDIASR
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    'Dias suspendidos
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts suspension rows (tipo 'S') in gdtFALTAS within the absence window into DIASS. It
        ' uses the same capture check, date clamp and weekly cap as the other gdtFALTAS counters.
        Try
            With mTRABAJADOR
                Dim vDIASS As Integer = 0
                With mCONCEPTOS
                    If .Item("DIASS").Capturado = True Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim VCLAVE As String
                            Dim F1 As Date
                            Dim F2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = mPERIODO.FechaCorteInicial
                                F2 = mPERIODO.FechaCorteFinal
                            Else
                                F1 = mPERIODO.FechaInicial
                                F2 = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            'FALTAS - transicion
                            VCLAVE = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and (tipo ='S')"
                            ' Zero matching rows leaves DIASS at 0 in both fields, which still
                            ' overwrites any earlier value.
                            vDIASS = MOD_TABLAS.gdtFALTAS.Select(VCLAVE).Length
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (vDIASS > 6) Then 'semanal - suspendido 1 dia aplica al ciclo
                                vDIASS = 6
                            End If

                            .Item("DIASS").Cap1 = vDIASS
                            .Item("DIASS").Total = vDIASS
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    'Totaliza los registros de ausentismos de faltas
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, field by field, when PagoVigencia
        ' is "NO". Those five concepts must already hold their values. DAUS has no capture check
        ' here, so any earlier DAUS value is replaced. c_DNOM's "NO" branch later rebuilds DAUS
        ' over eight concepts, so that result wins if c_DNOM runs after this.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim F1 As Date
                        Dim F2 As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            F1 = mPERIODO.FechaCorteInicial
                            F2 = mPERIODO.FechaCorteFinal
                        Else
                            F1 = mPERIODO.FechaInicial
                            F2 = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                            F1 = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Cap1 and Total are summed separately. For example, DIASF 1, DIASO 0,
                        ' DIASP 2, DIASR 0 and DIASS 1 give a DAUS Cap1 of 4.
                        .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + _
                                             .Item("DIASO").Cap1 + _
                                             .Item("DIASP").Cap1 + _
                                             .Item("DIASR").Cap1 + _
                                             .Item("DIASS").Cap1

                        .Item("DAUS").Total = .Item("DIASF").Total + _
                                              .Item("DIASO").Total + _
                                              .Item("DIASP").Total + _
                                              .Item("DIASR").Total + _
                                              .Item("DIASS").Total

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    'Dias de permiso con sueldo
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Counts paid-leave rows (tipo 'C') in gdtAUSENTISMOSc within the absence window into
        ' DIASC. Unlike the gdtFALTAS counters, it sets only Total and applies no weekly cap.
        ' c_DNOM deducts this Total together with the vacation days.
        Try
            With mTRABAJADOR
                Dim vDIASC As Integer = 0
                With mCONCEPTOS
                    If .Item("DIASC").Capturado = True Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim VCLAVE As String
                            Dim F1 As Date
                            Dim F2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = mPERIODO.FechaCorteInicial
                                F2 = mPERIODO.FechaCorteFinal
                            Else
                                F1 = mPERIODO.FechaInicial
                                F2 = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            VCLAVE = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and (tipo ='C')"
                            ' The row count becomes DIASC's Total directly; Cap1 keeps its
                            ' previous value.
                            vDIASC = MOD_TABLAS.gdtAUSENTISMOSc.Select(VCLAVE).Length

                            .Item("DIASC").Total = vDIASC
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    '4.1.5.5  Días de descanso
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Counts rest-day rows (tipo 'D') in gdtAUSENTISMOSc within the absence window into
        ' DDESC's Total, unless DDESC was captured. No cap is applied, and Cap1 is left as it was.
        Try
            With mTRABAJADOR
                Dim vDDESC As Integer = 0
                With mCONCEPTOS
                    If .Item("DDESC").Capturado = True Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim VCLAVE As String
                            Dim F1 As Date
                            Dim F2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = mPERIODO.FechaCorteInicial
                                F2 = mPERIODO.FechaCorteFinal
                            Else
                                F1 = mPERIODO.FechaInicial
                                F2 = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            VCLAVE = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and (tipo ='D')"
                            vDDESC = MOD_TABLAS.gdtAUSENTISMOSc.Select(VCLAVE).Length

                            .Item("DDESC").Total = vDDESC
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    '4.1.5.6  Días de descanso x vacaciones
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Counts rest-day-for-vacation rows (tipo 'X') in gdtAUSENTISMOSc within the absence
        ' window into DIASX's Total, unless DIASX was captured. There is no cap and Cap1 is not
        ' updated.
        Try
            With mTRABAJADOR
                Dim vDIASX As Integer = 0
                With mCONCEPTOS
                    If .Item("DIASX").Capturado = True Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim VCLAVE As String
                            Dim F1 As Date
                            Dim F2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = mPERIODO.FechaCorteInicial
                                F2 = mPERIODO.FechaCorteFinal
                            Else
                                F1 = mPERIODO.FechaInicial
                                F2 = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            VCLAVE = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(F1, "dd/MM/yyyy") & "' and fha194<='" & Format(F2, "dd/MM/yyyy") & "') and (tipo ='X')"
                            vDIASX = MOD_TABLAS.gdtAUSENTISMOSc.Select(VCLAVE).Length
                            .Item("DIASX").Total = vDIASX
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    '4.1.5.7.1  Días de vacaciones por el periodo
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Counts vacation rows (CLAVE_AUSENTISMO 'V') in gdtVACACIONES for the worker into DVAC's
        ' Total. This is the only counter here that ignores PagoVigencia, so it runs in both
        ' payment modes. Its window comes from TipoCorteVacaciones, with the same last-movement
        ' clamp as the others.
        Try
            With mTRABAJADOR
                Dim vDVAC As Integer = 0
                With mCONCEPTOS
                    If .Item("DVAC").Capturado = True Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else 'Calculadas
                        Dim VCLAVE As String
                        Dim F1 As Date
                        Dim F2 As Date
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            F1 = mPERIODO.FechaCorteInicial
                            F2 = mPERIODO.FechaCorteFinal
                        Else
                            F1 = mPERIODO.FechaInicial
                            F2 = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F2 Then
                            F1 = mTRABAJADOR.FechaUltimoMov
                        End If

                        VCLAVE = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(F1, "dd/MM/yyyy") & "' and FECHA<='" & Format(F2, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        ' A count of 0 still overwrites DVAC's Total, so running this after
                        ' c_DIAS_DiasVacaciones replaces the value that method set.
                        vDVAC = MOD_TABLAS.gdtVACACIONES.Select(VCLAVE).Length
                        'Siempre calcula
                        .Item("DVAC").Total = vDVAC
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    '4.1.5.4  Días de empleo
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Derives payroll days (DNOM) in one of three ways. A captured DNOM is copied to both DNOM
        ' and DVIG. Otherwise a captured DVIG is copied to DNOM. Otherwise DNOM is computed from
        ' the worker's DiasTrabajados according to PagoVigencia. Whichever path is taken, DNOM is
        ' finally clamped at zero. DVAC, SEPD and the absence concepts must already be filled.
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vDVAC As Double = 0R
        Dim vDAUS As Double = 0R
        Dim vDNOM As Double = 0R
        Try

            vTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS.Item("DNOM").Capturado = True Then
                vCONCEPTOS.Item("DNOM").Total = vCONCEPTOS.Item("DNOM").Cap1
                ' DVIG receives the captured DNOM value before the final clamp, so a captured -2
                ' leaves DVIG at -2 while DNOM ends at 0.
                vCONCEPTOS.Item("DVIG").Total = vCONCEPTOS.Item("DNOM").Cap1
            ElseIf vCONCEPTOS.Item("DVIG").Capturado = True Then
                vCONCEPTOS.Item("DNOM").Total = vCONCEPTOS.Item("DVIG").Total
            Else
                ' In the "SI" mode, vDVAC and vDAUS are still 0, so only DVAC is deducted and SEPD
                ' is added. For example, 15 worked days, DVAC 3 and SEPD 1 give 15 - 3 = 12, then
                ' 12 - 0 + 1 = 13.
                If gPARAMS02.PagoVigencia = "SI" Then
                    vCONCEPTOS.Item("DNOM").Total = vTRABAJADOR.DiasTrabajados - vCONCEPTOS.Item("DVAC").Total
                    vDNOM = vCONCEPTOS.Item("DNOM").Total
                    vCONCEPTOS.Item("DNOM").Total = vDNOM - (vDVAC + vDAUS) + vCONCEPTOS.Item("SEPD").Total
                Else
                    ' In the other mode, DNOM starts as worked days plus SEPD, minus DVAC and
                    ' DIASC, and then minus the rebuilt DAUS. For example, 15 days, SEPD 0, DVAC 2
                    ' and DIASC 1 give 12; with absences DIASF 1 and DIAST 2, DAUS is 3 and DNOM
                    ' ends at 9.
                    vDNOM = vTRABAJADOR.DiasTrabajados + _
                          vCONCEPTOS.Item("SEPD").Total
                    vDVAC = vCONCEPTOS.Item("DVAC").Total + vCONCEPTOS.Item("DIASC").Total
                    vDAUS = vCONCEPTOS.Item("DIASF").Total + _
                            vCONCEPTOS.Item("DINCAP").Total + _
                            vCONCEPTOS.Item("DIASM").Total + _
                            vCONCEPTOS.Item("DIAST").Total + _
                            vCONCEPTOS.Item("DIASO").Total + _
                            vCONCEPTOS.Item("DIASP").Total + _
                            vCONCEPTOS.Item("DIASR").Total + _
                            vCONCEPTOS.Item("DIASS").Total

                    vCONCEPTOS.Item("DNOM").Total = vDNOM - vDVAC
                    ' This intermediate clamp comes before absences are subtracted. For example, 2
                    ' worked days with 3 vacation days become 0, and subtracting absences can then
                    ' go negative until the final clamp.
                    If vCONCEPTOS.Item("DNOM").Total < 0R Then
                        vCONCEPTOS.Item("DNOM").Total = 0R
                    End If


                    ' Each absence Total is copied into its Cap1. For captured concepts this is
                    ' the same value, since their Total was set from Cap1. For computed ones, such
                    ' as DINCAP or DIASM filled elsewhere, it makes Cap1 match.
                    vCONCEPTOS.Item("DIASF").Cap1 = vCONCEPTOS.Item("DIASF").Total
                    vCONCEPTOS.Item("DINCAP").Cap1 = vCONCEPTOS.Item("DINCAP").Total
                    vCONCEPTOS.Item("DIASM").Cap1 = vCONCEPTOS.Item("DIASM").Total
                    vCONCEPTOS.Item("DIAST").Cap1 = vCONCEPTOS.Item("DIAST").Total
                    vCONCEPTOS.Item("DIASO").Cap1 = vCONCEPTOS.Item("DIASO").Total
                    vCONCEPTOS.Item("DIASP").Cap1 = vCONCEPTOS.Item("DIASP").Total
                    vCONCEPTOS.Item("DIASR").Cap1 = vCONCEPTOS.Item("DIASR").Total
                    vCONCEPTOS.Item("DIASS").Cap1 = vCONCEPTOS.Item("DIASS").Total

                    ' DAUS is rebuilt over eight concepts, adding DINCAP, DIASM and DIAST to the
                    ' five that c_DAUS uses. This replaces any DAUS value set earlier.
                    vCONCEPTOS.Item("DAUS").Cap1 = _
                    vCONCEPTOS.Item("DINCAP").Cap1 + _
                    vCONCEPTOS.Item("DIASM").Cap1 + _
                    vCONCEPTOS.Item("DIAST").Cap1 + _
                    vCONCEPTOS.Item("DIASF").Cap1 + _
                    vCONCEPTOS.Item("DIASO").Cap1 + _
                    vCONCEPTOS.Item("DIASP").Cap1 + _
                    vCONCEPTOS.Item("DIASR").Cap1 + _
                    vCONCEPTOS.Item("DIASS").Cap1

                    ' DAUS's Total ends as the sum of the same eight Totals; the order of addition
                    ' does not change the result.
                    vCONCEPTOS.Item("DAUS").Total = _
                    vCONCEPTOS.Item("DINCAP").Total + _
                    vCONCEPTOS.Item("DIASM").Total + _
                    vCONCEPTOS.Item("DIAST").Total + _
                    vCONCEPTOS.Item("DIASF").Total + _
                    vCONCEPTOS.Item("DIASO").Total + _
                    vCONCEPTOS.Item("DIASP").Total + _
                    vCONCEPTOS.Item("DIASR").Total + _
                    vCONCEPTOS.Item("DIASS").Total

                    vCONCEPTOS.Item("DAUS").Total = _
                    vCONCEPTOS.Item("DIASF").Total + _
                    vCONCEPTOS.Item("DINCAP").Total + _
                    vCONCEPTOS.Item("DIASM").Total + _
                    vCONCEPTOS.Item("DIAST").Total + _
                    vCONCEPTOS.Item("DIASO").Total + _
                    vCONCEPTOS.Item("DIASP").Total + _
                    vCONCEPTOS.Item("DIASR").Total + _
                    vCONCEPTOS.Item("DIASS").Total

                    ' Absences are subtracted only after the vacation and paid-leave deduction and
                    ' its clamp.
                    vCONCEPTOS.Item("DNOM").Total = vCONCEPTOS.Item("DNOM").Total - _
                                               vCONCEPTOS.Item("DAUS").Total
                End If
            End If

            ' This clamp covers every branch, including a captured DNOM, so DNOM never leaves this
            ' method below zero.
            If vCONCEPTOS.Item("DNOM").Total < 0 Then
                vCONCEPTOS.Item("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' The worker key is added to the message so the failing worker can be identified;
            ' concept values set before the failure remain.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the social-welfare total (concept 49) and its exempt part (EX49). First it builds a
    ''' limit of daily rate times (DNOM + DPEND) days, truncated. Then it adds the Total of every
    ''' perception concept listed in ConceptosPrevisionSocial onto 49's Total. EX49 becomes the
    ''' smaller of that total and the limit. DNOM must already be final, so c_DNOM has to run first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vDIAS As Integer

        Try
            vCONCEPTOS = mCONCEPTOS
            ' The Double sum is assigned to an Integer, so Visual Basic rounds it to the nearest
            ' integer, with halves going to the even number. For example, 12.5 becomes 12 and 13.5
            ' becomes 14.
            vDIAS = vCONCEPTOS.Item("DNOM").Total + _
                  vCONCEPTOS.Item("DPEND").Total
            Dim ValorDiasPS As Double

            ' The rate is UMA_Diario when concept 49's AplicaUma is "SI", and SalarioMinimoDf
            ' otherwise. For example, a rate of 100.5 over 7 days gives 703.5, which truncates to
            ' 703.
            ValorDiasPS = Decimal.Truncate(CDbl(CDbl(IIf(vCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * vDIAS))

            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vCAMPO As String
            ' The loop adds onto whatever 49's Total already holds; the Total is not reset in this
            ' method first.
            For Each vCONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas matches whole entries only. The list is given a
                ' leading comma and has its spaces removed. For example, "A1, 49,B2" becomes
                ' ",A1,49,B2", where ",49," is found. A final entry matches only if the list
                ' itself ends with a comma.
                vCAMPO = "," & vCONCEPTO.Clave.Trim & ","
                ' InStr returns a position, and CInt(True) is -1. A bitwise And with -1 therefore
                ' keeps the position (nonzero, so true), while a non-"P" concept gives 0 (false).
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), vCAMPO) And (CInt(vCONCEPTO.TipoConcepto.Trim = "P")) Then
                    vCONCEPTOS.Item("49").Total += vCONCEPTO.Total     'total de percepciones 
                End If
            Next

            ' The exempt amount EX49 is the 49 total, up to ValorDiasPS.
            vCONCEPTOS.Item("EX49").Total = Math.Min(CDbl(vCONCEPTOS.Item("49").Total), ValorDiasPS)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC from the worker's DiasVacaciones. A captured DVAC takes its Cap1 only when Cap1 is
    ''' nonzero and then stops. A captured Cap1 of 0, or a DiasVacaciones of zero or less, leaves
    ''' DVAC's Total as it was. This method and c_DVAC_DiasDeVacaciones both write DVAC, so
    ''' whichever runs last decides the value.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'Determina los días de vacaciones que genero el trabajador en el periodo si es el caso.


        Dim vDiasVacaciones As Integer
        Dim vConcDIAS As CLS_COLLECTION_CONCEPTOS
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Try
            vTRABAJADOR = mTRABAJADOR
            vConcDIAS = mCONCEPTOS
            If vConcDIAS.Item("DVAC").Capturado = True Then
                If vConcDIAS.Item("DVAC").Cap1 <> 0 Then
                    vConcDIAS.Item("DVAC").Total = vConcDIAS.Item("DVAC").Cap1
                End If
                ' Leaving here keeps a captured DVAC from being replaced by the worker's
                ' DiasVacaciones.
                Exit Function
            End If


            vDiasVacaciones = vTRABAJADOR.DiasVacaciones
            ' Only positive counts are written. For example, DiasVacaciones of 0 keeps any earlier
            ' DVAC Total, including one set by c_DVAC_DiasDeVacaciones.
            If vDiasVacaciones > 0 Then

                vConcDIAS.Item("DVAC").Total = vDiasVacaciones
            End If

        Catch ex As Exception
            ' The message label differs from the method name, so search for this text when tracing
            ' the error.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
