' Computes per-worker day counts and the social-welfare exemption for one payroll period, storing
' each result in the shared concept collection (Cap1 and Total) rather than returning it. The
' day-count methods pick a date window from the period, count matching rows in global tables, and
' write the count under their own concept key. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina
' read the Totals those methods leave behind, so the counting methods must run first.
' c_49_PREVISION_SOCIAL_ reads DNOM and DPEND, and c_DIAS_DiasVacaciones can preset DVAC, which
' c_DNOM_DiasDeNomina later subtracts. Every method catches its own exceptions and reports them in
' a message box, so a failure can leave concepts partly updated.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO


    '                                        DIASt = Dias de Incapacidad por Riesgo de Trabajo

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts the worker's incapacity rows of type 'T' in gdtINCAPACIDADES within the period
        ' window and stores the count under DIAST. No Return statement exists, so the caller
        ' receives Nothing and must read concepto("DIAST").
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO

            Dim valor As Integer = 0
            ' A captured (manually entered) value wins: Total simply takes Cap1 and no rows are
            ' counted.
            If concepto("DIAST").Capturado Then
                concepto("DIAST").Total = concepto("DIAST").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                ' Reached only when DIAST is not captured and PagoVigencia is exactly "NO"; for
                ' any other PagoVigencia value DIAST keeps whatever Cap1 and Total it already had.
                Dim Filtro As String
                Dim Fecha_Inicial As Date
                Dim Fecha_Final As Date
                ' TipoCorteIncapacidades "A" selects the period's cut-off dates; any other value
                ' uses the period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    Fecha_Inicial = periodo.FechaCorteInicial
                    Fecha_Final = periodo.FechaCorteFinal
                Else
                    Fecha_Inicial = periodo.FechaInicial
                    Fecha_Final = periodo.FechaFinal
                End If
                ' If the worker's last movement date falls inside the window (both ends
                ' inclusive), counting starts from that date. Example: window 01/03–15/03 with
                ' FechaUltimoMov 05/03 gives 05/03–15/03; a movement date of 20/03 leaves the
                ' window unchanged.
                If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                    Fecha_Inicial = trabajador.FechaUltimoMov
                End If
                ' Both date bounds are inclusive and written as dd/MM/yyyy text; the worker key is
                ' trimmed before it is embedded, and the column names here differ from the ones
                ' used on gdtFALTAS below.
                Filtro = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim() & "') and (FECHA>='" & Format(Fecha_Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='T')"
                ' Each matching DataRow counts as one day, so the result is a row count, not a sum
                ' of any column.
                valor = gdtINCAPACIDADES.Select(Filtro).Length
                ' Workers whose ClaveTipoNomina trims to "1" are capped at 6. Example: 8 matching
                ' rows become 6, while 5 stay 5.
                If trabajador.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                    valor = 6
                End If
                ' Both Cap1 and Total receive the computed count, so later readers of either field
                ' see the same value.
                concepto("DIAST").Cap1 = valor
                concepto("DIAST").Total = valor
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as c_DIASO's neighbours, but counts type 'O' rows in gdtFALTAS, takes its window
    ''' type from TipoCorteAusentismo, and writes to DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO

            Dim valor As Integer = 0
            If concepto("DIASO").Capturado Then
                concepto("DIASO").Total = concepto("DIASO").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim Filtro As String
                Dim Fecha_Inicial, Fecha_Final As Date
                ' Uses TipoCorteAusentismo, not TipoCorteIncapacidades, so changing the incapacity
                ' cut-off setting does not affect this count.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha_Inicial = periodo.FechaCorteInicial
                    Fecha_Final = periodo.FechaCorteFinal
                Else
                    Fecha_Inicial = periodo.FechaInicial
                    Fecha_Final = periodo.FechaFinal
                End If
                If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                    Fecha_Inicial = trabajador.FechaUltimoMov
                End If
                ' gdtFALTAS is filtered on columns cve146 and fha194; the only difference between
                ' the absence-type counters reading this table is the tipo letter.
                Filtro = "(cve146='" & trabajador.Clave.Trim() & "') and (fha194>='" & Format(Fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='O')"
                valor = gdtFALTAS.Select(Filtro).Length
                ' Same cap of 6 for ClaveTipoNomina "1" as the incapacity count.
                If trabajador.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                    valor = 6
                End If
                concepto("DIASO").Cap1 = valor
                concepto("DIASO").Total = valor
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'P' rows in gdtFALTAS into DIASP, with the same captured-value shortcut,
    ''' PagoVigencia "NO" condition, date window and cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO

            Dim valor As Integer = 0
            If concepto("DIASP").Capturado Then
                concepto("DIASP").Total = concepto("DIASP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim Filtro As String
                Dim Fecha_Inicial, Fecha_Final As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha_Inicial = periodo.FechaCorteInicial
                    Fecha_Final = periodo.FechaCorteFinal
                Else
                    Fecha_Inicial = periodo.FechaInicial
                    Fecha_Final = periodo.FechaFinal
                End If
                If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                    Fecha_Inicial = trabajador.FechaUltimoMov
                End If
                ' Only the tipo letter 'P' separates this filter from the DIASO, DIASR and DIASS
                ' filters.
                Filtro = "(cve146='" & trabajador.Clave.Trim() & "') and (fha194>='" & Format(Fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='P')"
                valor = gdtFALTAS.Select(Filtro).Length
                If trabajador.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                    valor = 6
                End If
                ' Cap1 and Total are kept equal, which c_DNOM_DiasDeNomina relies on when it later
                ' sums these concepts.
                concepto("DIASP").Cap1 = valor
                concepto("DIASP").Total = valor
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    '                                        DIASr : Dias de Retardo
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts type 'R' rows in gdtFALTAS into DIASR; a captured DIASR bypasses the count.
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            '                                   DIASr
            Dim valor As Integer = 0
            If concepto("DIASR").Capturado Then
                concepto("DIASR").Total = concepto("DIASR").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim Filtro As String
                Dim Fecha_Inicial, Fecha_Final As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha_Inicial = periodo.FechaCorteInicial
                    Fecha_Final = periodo.FechaCorteFinal
                Else
                    Fecha_Inicial = periodo.FechaInicial
                    Fecha_Final = periodo.FechaFinal
                End If
                ' The last-movement date only ever moves the start of the window forward; the end
                ' date is never changed.
                If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                    Fecha_Inicial = trabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & trabajador.Clave.Trim() & "') and (fha194>='" & Format(Fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='R')"
                ' Example: three matching 'R' rows between the window dates give valor 3, stored
                ' unchanged since it is below the cap.
                valor = gdtFALTAS.Select(Filtro).Length
                If trabajador.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                    valor = 6
                End If
                concepto("DIASR").Cap1 = valor
                concepto("DIASR").Total = valor
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    '                                        DIASs  Dias de Suspension
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts type 'S' rows in gdtFALTAS into DIASS, following the same rules as the other
        ' gdtFALTAS counters.
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO

            '                                   DIASs
            Dim valor As Integer = 0
            If concepto("DIASS").Capturado Then
                concepto("DIASS").Total = concepto("DIASS").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim Filtro As String
                Dim Fecha_Inicial, Fecha_Final As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha_Inicial = periodo.FechaCorteInicial
                    Fecha_Final = periodo.FechaCorteFinal
                Else
                    Fecha_Inicial = periodo.FechaInicial
                    Fecha_Final = periodo.FechaFinal
                End If
                If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                    Fecha_Inicial = trabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & trabajador.Clave.Trim() & "') and (fha194>='" & Format(Fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='S')"
                valor = gdtFALTAS.Select(Filtro).Length
                ' With the cap, a weekly-type worker (ClaveTipoNomina "1") never gets more than 6
                ' suspension days from this count.
                If trabajador.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                    valor = 6
                End If
                concepto("DIASS").Cap1 = valor
                concepto("DIASS").Total = valor
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    '                                             DAUS : Dias de Ausntismos
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Sums the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, field by
        ' field, only when PagoVigencia is "NO"; it must run after those concepts are filled.
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim Fecha_Inicial, Fecha_Final As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha_Inicial = periodo.FechaCorteInicial
                    Fecha_Final = periodo.FechaCorteFinal
                Else
                    Fecha_Inicial = periodo.FechaInicial
                    Fecha_Final = periodo.FechaFinal
                End If
                If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                    Fecha_Inicial = trabajador.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately. Example: DIASF 1, DIASO 0, DIASP 2, DIASR
                ' 1, DIASS 0 gives DAUS 4 in both fields when each concept's Cap1 equals its
                ' Total.
                concepto("DAUS").Cap1 = concepto("DIASF").Cap1 + concepto("DIASO").Cap1 + concepto("DIASP").Cap1 + concepto("DIASR").Cap1 + concepto("DIASS").Cap1
                concepto("DAUS").Total = concepto("DIASF").Total + concepto("DIASO").Total + concepto("DIASP").Total + concepto("DIASR").Total + concepto("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    '                                        DIASc : Dias de Permiso Con goce de salario
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts type 'C' rows in gdtAUSENTISMOSc into DIASC; unlike the gdtFALTAS counters it
        ' writes only Total and applies no cap of 6.
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            '                                   DIASc
            Dim valor As Integer = 0
            If concepto("DIASC").Capturado Then
                concepto("DIASC").Total = concepto("DIASC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim Filtro As String
                Dim Fecha_Inicial, Fecha_Final As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha_Inicial = periodo.FechaCorteInicial
                    Fecha_Final = periodo.FechaCorteFinal
                Else
                    Fecha_Inicial = periodo.FechaInicial
                    Fecha_Final = periodo.FechaFinal
                End If
                If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                    Fecha_Inicial = trabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & trabajador.Clave.Trim() & "') and (fha194>='" & Format(Fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='C')"
                ' gdtAUSENTISMOSc uses the same cve146 and fha194 columns as gdtFALTAS, so the
                ' filter text has the same shape.
                valor = gdtAUSENTISMOSc.Select(Filtro).Length
                ' Cap1 is left untouched here, so after this call Cap1 and Total of DIASC can
                ' differ.
                concepto("DIASC").Total = valor
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'D' rows in gdtAUSENTISMOSc into DDESC's Total, with the captured-value shortcut
    ''' and the PagoVigencia "NO" condition but no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            '                                   DDESC
            Dim valor As Integer = 0
            If concepto("DDESC").Capturado Then
                concepto("DDESC").Total = concepto("DDESC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim Filtro As String
                Dim Fecha_Inicial, Fecha_Final As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha_Inicial = periodo.FechaCorteInicial
                    Fecha_Final = periodo.FechaCorteFinal
                Else
                    Fecha_Inicial = periodo.FechaInicial
                    Fecha_Final = periodo.FechaFinal
                End If
                If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                    Fecha_Inicial = trabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & trabajador.Clave.Trim() & "') and (fha194>='" & Format(Fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='D')"
                ' Example: four 'D' rows in the window set DDESC.Total to 4 even for
                ' ClaveTipoNomina "1", since no cap is applied here.
                valor = gdtAUSENTISMOSc.Select(Filtro).Length
                concepto("DDESC").Total = valor
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    '                                        DIASX : Dias de Descanso por Vacaciones
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        ' Counts type 'X' rows in gdtAUSENTISMOSc into DIASX's Total, following the same pattern
        ' as DIASC and DDESC.
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            '                                   DIASX
            Dim valor As Integer = 0
            If concepto("DIASX").Capturado Then
                concepto("DIASX").Total = concepto("DIASX").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim Filtro As String
                Dim Fecha_Inicial, Fecha_Final As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha_Inicial = periodo.FechaCorteInicial
                    Fecha_Final = periodo.FechaCorteFinal
                Else
                    Fecha_Inicial = periodo.FechaInicial
                    Fecha_Final = periodo.FechaFinal
                End If
                If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                    Fecha_Inicial = trabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & trabajador.Clave.Trim() & "') and (fha194>='" & Format(Fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='X')"
                valor = gdtAUSENTISMOSc.Select(Filtro).Length
                concepto("DIASX").Total = valor
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    '                                        DVAC : Dias de Vacaciones
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts type 'V' rows in gdtAUSENTISMOSc into DVAC's Total. It checks neither Capturado
        ' nor PagoVigencia, so each call recomputes and overwrites DVAC.Total, including any value
        ' set by c_DIAS_DiasVacaciones.
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            '                                   DVAC
            Dim valor As Integer = 0
            Dim Filtro As String
            Dim Fecha_Inicial, Fecha_Final As Date

            ' The window comes from TipoCorteVacaciones, a setting separate from the absence and
            ' incapacity cut-off types.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                Fecha_Inicial = periodo.FechaCorteInicial
                Fecha_Final = periodo.FechaCorteFinal
            Else
                Fecha_Inicial = periodo.FechaInicial
                Fecha_Final = periodo.FechaFinal
            End If
            If trabajador.FechaUltimoMov >= Fecha_Inicial And trabajador.FechaUltimoMov <= Fecha_Final Then
                Fecha_Inicial = trabajador.FechaUltimoMov
            End If
            Filtro = "(cve146='" & trabajador.Clave.Trim() & "') and (fha194>='" & Format(Fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha_Final, "dd/MM/yyyy") & "') and (tipo ='V')"
            valor = gdtAUSENTISMOSc.Select(Filtro).Length
            ' Only Total is written; DVAC.Cap1 keeps its prior value.
            concepto("DVAC").Total = valor
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives payable days (DNOM) and vigency days (DVIG) from days worked, SEPD, vacation-type
    ''' days and the absence concepts; it must run after the counters, DVAC and SEPD have set their
    ''' Totals.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '                                        DNOM : Dias de Nomina 
        '-----------------------------------------------------------------------------------
        Dim trabajador As CLS_TRABAJADORc
        Dim concepto As CLS_COLLECTION_CONCEPTOS
        Dim dvac As Double = 0
        Dim daus As Double = 0
        Dim dvig As Double = 0
        Try


            With trabajador
                trabajador = mTRABAJADOR
                concepto = mCONCEPTOS
                ' A captured DNOM overrides everything: both DNOM and DVIG take Cap1 and no other
                ' concept is touched.
                If concepto("DNOM").Capturado Then
                    concepto("DNOM").Total = concepto("DNOM").Cap1
                    concepto("DVIG").Total = concepto("DNOM").Cap1
                Else
                    '                                   DNOM
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' With PagoVigencia "SI", days worked minus DVAC.Total gives the starting
                        ' figure.
                        concepto("DNOM").Total = trabajador.DiasTrabajados - concepto("DVAC").Total
                        '                                      DVIG
                        '                                      -----------------
                        dvig = concepto("DNOM").Total
                        ' In this branch dvac and daus still hold their initial 0, so the result
                        ' is the earlier figure plus SEPD. Example: 15 worked, DVAC 2, SEPD 1
                        ' gives DNOM 14.
                        concepto("DNOM").Total = dvig - (dvac + daus) + concepto("SEPD").Total
                    Else
                        '                                    DVIG
                        '                                    ------------------
                        If trabajador.ClaveTipoNomina.Trim() = "1" And concepto("DVIG").Total > 6 Then
                            ' The cap tests DVIG.Total as it stands before this call sets it, not
                            ' DiasTrabajados. Example: for ClaveTipoNomina "1" with a prior DVIG
                            ' above 6 and SEPD 1, dvig becomes 7.
                            dvig = 6 + concepto("SEPD").Total
                        Else
                            dvig = trabajador.DiasTrabajados + concepto("SEPD").Total
                        End If
                        ' Vacation days and paid-leave days together form the amount subtracted
                        ' from dvig.
                        dvac = concepto("DVAC").Total + concepto("DIASC").Total
                        ' daus is summed from eight absence and incapacity concepts but is not
                        ' used in the DNOM result of this branch.
                        daus = concepto("DIASF").Total + concepto("DINCAP").Total + concepto("DIASM").Total + _
                                concepto("DIAST").Total + concepto("DIASO").Total + concepto("DIASP").Total + _
                               concepto("DIASR").Total + concepto("DIASS").Total
                        ' Example: DiasTrabajados 15, SEPD 0, DVAC 2, DIASC 1 gives dvig 15, dvac
                        ' 3 and DNOM 12.
                        concepto("DNOM").Total = dvig - dvac
                        ' The cap is applied again on the result, so a weekly-type worker ends
                        ' with at most 6 payable days.
                        If trabajador.ClaveTipoNomina.Trim() = "1" And concepto("DNOM").Total > 6 Then concepto("DNOM").Total = 6
                        '                                    ---------------------------------------
                        If concepto("DNOM").Total < 0 Then concepto("DNOM").Total = 0
                        ' Copies each absence and incapacity Total back into its Cap1 so both
                        ' fields agree before DAUS is summed.
                        concepto("DIASF").Cap1 = concepto("DIASF").Total
                        concepto("DINCAP").Cap1 = concepto("DINCAP").Total
                        concepto("DIASM").Cap1 = concepto("DIASM").Total
                        concepto("DIAST").Cap1 = concepto("DIAST").Total
                        concepto("DIASO").Cap1 = concepto("DIASO").Total
                        concepto("DIASP").Cap1 = concepto("DIASP").Total
                        concepto("DIASR").Cap1 = concepto("DIASR").Total
                        concepto("DIASS").Cap1 = concepto("DIASS").Total

                        ' This recomputes DAUS the same way c_DAUS_DiasDeAusentismos does, from
                        ' the five absence concepts.
                        concepto("DAUS").Cap1 = concepto("DIASF").Cap1 + concepto("DIASO").Cap1 + concepto("DIASP").Cap1 + concepto("DIASR").Cap1 + concepto("DIASS").Cap1
                        concepto("DAUS").Total = concepto("DIASF").Total + concepto("DIASO").Total + concepto("DIASP").Total + concepto("DIASR").Total + concepto("DIASS").Total
                        ' DVIG ends equal to the capped, non-negative DNOM in this branch.
                        If gPARAMS02.PagoVigencia = "NO" Then concepto("DVIG").Total = concepto("DNOM").Total
                        ' DAUS.Total is then replaced by a sum over eight concepts, adding DINCAP,
                        ' DIASM and DIAST, so DAUS.Cap1 (five concepts) and DAUS.Total (eight) can
                        ' differ.
                        concepto("DAUS").Total = concepto("DIASF").Total + concepto("DINCAP").Total + concepto("DIASM").Total + concepto("DIAST").Total + concepto("DIASO").Total + concepto("DIASP").Total + concepto("DIASR").Total + concepto("DIASS").Total
                    End If
                    '                                       si DNOM es menor que cero en que dias le pagamos¿ ?
                    '                                       DNOM ha sido utilizado para pagar Vacaciones, Incapacidad, Faltas
                    If concepto("DNOM").Total < 0 Then concepto("DNOM").Total = 0
                End If
            End With
        Catch ex As Exception
            ' The worker key is included in the message so the failing employee can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & trabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the configured welfare concepts into concept 49, caps the exempt part at the daily
    ''' minimum wage times payable days, and posts the exempt and taxable parts to EX49, EXEN and
    ''' PGR1.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim total_gravado As Double
            Dim Item As Object
            Dim tope_previsionsocial As Double
            Dim numero_dias As Integer

            Dim MiTrabajador As CLS_TRABAJADORc
            Dim Mc_periodo As CLS_PERIODO
            Dim m_conceptos As CLS_COLLECTION_CONCEPTOS
            Dim cMiConcepto As CLS_CONCEPTO
            With Me
                MiTrabajador = mTRABAJADOR
                Mc_periodo = mPERIODO
                m_conceptos = mCONCEPTOS
                ' Payable days are DNOM plus DPEND, rounded by CInt. Example: 12 + 3 gives 15.
                numero_dias = CInt(m_conceptos("DNOM").Total + m_conceptos("DPEND").Total)
                ' Example: a minimum wage of 100 over 15 days gives a cap of 1500;
                ' Decimal.Truncate then drops any fraction, so 1523.75 becomes 1523.
                tope_previsionsocial = GetSalarioMinimo_(MiTrabajador, Mc_periodo) * numero_dias
                tope_previsionsocial = Decimal.Truncate(tope_previsionsocial)

                ' Each key listed in ConceptosPrevisionSocial adds its Total onto concept 49; the
                ' sum builds on whatever 49.Total already holds rather than starting from zero.
                For Each Item In gPARAMS02.ConceptosPrevisionSocial
                    cMiConcepto = m_conceptos("49")
                    cMiConcepto.Total = cMiConcepto.Total + m_conceptos(Item).Total
                Next

                ' total_gravado holds the smaller of 49.Total and the cap. Example: 49.Total 1800
                ' with cap 1500 gives 1500; 49.Total 1200 gives 1200.
                total_gravado = IIf(m_conceptos("49").Total <= tope_previsionsocial, m_conceptos("49").Total, tope_previsionsocial)

                m_conceptos("EX49").Total = total_gravado
                ' EXEN and PGR1 are increased, not set, so they accumulate contributions from
                ' other calculations. Example: 1800 with cap 1500 adds 1500 to EXEN and 300 to
                ' PGR1.
                m_conceptos("EXEN").Total += m_conceptos("EX49").Total
                m_conceptos("PGR1").Total += m_conceptos("49").Total - m_conceptos("EX49").Total

                ' Concept 49 keeps its own split: Exento 1500 and Gravado 300 in the same example,
                ' so Exento plus Gravado always equals Total.
                m_conceptos("49").Exento = total_gravado
                m_conceptos("49").Gravado = m_conceptos("49").Total - m_conceptos("49").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Presets DVAC.Total from a captured value or from the worker's vacation days; the annual,
    ''' balance and overtime collections are accepted but not read here.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With Me
                Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim concepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim valor As Integer
                If concepto("DVAC").Capturado = True Then
                    ' A captured DVAC with Cap1 of zero leaves Total unchanged instead of setting
                    ' it to zero.
                    If concepto("DVAC").Cap1 <> 0 Then concepto("DVAC").Total = concepto("DVAC").Cap1
                Else
                    '                                    DIAS (VACACIONES)
                    '                                    -------------------
                    valor = trabajador.DiasVacaciones
                    ' A non-positive DiasVacaciones leaves DVAC.Total as it was, so a prior value
                    ' survives.
                    If valor > 0 Then concepto("DVAC").Total = valor
                    '                                    -------------------
                End If

            End With
        Catch ex As Exception

            ' The message label differs from the method name, which matters when searching logs or
            ' screenshots for this error.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)

        End Try
    End Function


End Class
