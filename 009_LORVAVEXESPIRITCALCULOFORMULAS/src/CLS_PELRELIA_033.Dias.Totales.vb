' Computes the day counts of a payroll run (absence, leave, tardiness, suspension, rest and
' vacation days) and from them the payable days and a social-welfare total, writing every result
' into the concept collection it is given rather than returning it. Each counting method follows
' the same path: a captured value wins; otherwise, when gPARAMS02.PagoVigencia is "NO", it picks a
' date window, counts the worker's rows in a shared global DataTable and stores the count. c_DAUS
' and c_DNOM then read the Total and Cap1 values that the counters left in the collection, so they
' give correct sums only after those counters have run. Each method catches its own exceptions and
' shows them in a message box, so one failure does not stop the run.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the days in gdtINCAPACIDADES rows of type 'I' and classification 'T' for the worker,
    ''' caps the count by period category and stores it in DIAST. Declared without a return type and
    ''' never assigning one, so callers receive Nothing; the result lives only in
    ''' CONCEPTOS("DIAST").
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim NumFaltas As Integer = 0

            ' A captured concept keeps its typed value: Cap1 is copied to Total and nothing is
            ' counted, so no cap applies to what was captured.
            If CONCEPTOS("DIAST").Capturado Then

                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1

            Else

                ' With any value other than "NO", DIAST is left exactly as it was, with no count
                ' and no reset to zero.
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Filtro As String
                    Dim Fecha As Date
                    Dim FechaFin As Date

                    ' "A" selects the period's cut-off window; any other value falls back to the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fecha = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        Fecha = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    ' A last movement date inside the window moves the start forward. Example:
                    ' window 1 to 15 with FechaUltimoMov on the 10th gives 10 to 15, so incapacity
                    ' rows from the 1st to the 9th are not counted. A movement date outside the
                    ' window leaves it unchanged.
                    If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        Fecha = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Both ends are inclusive, and the worker key is trimmed so padding in Clave
                    ' does not stop rows from matching. Each matching row adds one to the count.
                    Filtro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Fecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    NumFaltas = gdtINCAPACIDADES.Select(Filtro).Length

                    ' Categories starting with "S" are capped at 6 days. Example: 8 matching rows
                    ' become 6.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And NumFaltas > 6 Then
                        NumFaltas = 6
                    End If

                    ' For categories starting with "Q", the 15-day cap applies only when
                    ' gPARAMS02.PagoConfianza is true; otherwise the raw count is kept.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza And NumFaltas > 15 Then
                        NumFaltas = 15
                    End If

                    ' Cap1 is written as well as Total so that sums built from Cap1 in c_DAUS and
                    ' c_DNOM see the counted value.
                    CONCEPTOS("DIAST").Cap1 = NumFaltas
                    CONCEPTOS("DIAST").Total = NumFaltas

                End If
            End If

        Catch ex As Exception
            ' The exception is swallowed after the message, and any value already written to DIAST
            ' stays in place.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts rows of type 'O' in gdtFALTAS for the worker and stores them in DIASO. It uses the
    ''' absence cut-off setting TipoCorteAusentismo rather than the incapacity one, and it caps by
    ''' payroll type instead of period category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim NumFaltas As Integer = 0

            If CONCEPTOS("DIASO").Capturado Then

                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Filtro As String
                    Dim Fecha As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        Fecha = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        Fecha = TRABAJADOR.FechaUltimoMov
                    End If

                    ' The worker key column is cve146 and the date column is fha194. Both date
                    ' bounds are inclusive.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='O')"
                    NumFaltas = gdtFALTAS.Select(Filtro).Length

                    ' Only payroll type "1" (after trimming) is capped at 6. Every other type
                    ' keeps its full count.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And NumFaltas > 6 Then
                        NumFaltas = 6
                    End If

                    ' Cap1 and Total receive the same count, as in c_DIAST.
                    CONCEPTOS("DIASO").Cap1 = NumFaltas
                    CONCEPTOS("DIASO").Total = NumFaltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like c_DIASO but counts gdtFALTAS rows of type 'P' into DIASP, with the same window
    ''' choice and the same 6-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim NumFaltas As Integer = 0

            If CONCEPTOS("DIASP").Capturado Then

                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Filtro As String
                    Dim Fecha As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        Fecha = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        Fecha = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Only the type letter differs from the DIASO filter, so a row is counted by
                    ' at most one of these counters.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='P')"
                    NumFaltas = gdtFALTAS.Select(Filtro).Length

                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And NumFaltas > 6 Then
                        NumFaltas = 6
                    End If

                    CONCEPTOS("DIASP").Cap1 = NumFaltas
                    CONCEPTOS("DIASP").Total = NumFaltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'R' into DIASR, following the same rules as c_DIASO. Each row
    ''' counts as one day whatever it records.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim NumFaltas As Integer = 0

            If CONCEPTOS("DIASR").Capturado Then

                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Filtro As String
                    Dim Fecha As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        Fecha = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        Fecha = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Example: 9 type 'R' rows in the window for a payroll type "1" worker give 6;
                    ' for type "2" they give 9.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='R')"
                    NumFaltas = gdtFALTAS.Select(Filtro).Length

                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And NumFaltas > 6 Then
                        NumFaltas = 6
                    End If

                    CONCEPTOS("DIASR").Cap1 = NumFaltas
                    CONCEPTOS("DIASR").Total = NumFaltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'S' into DIASS, using the same window, cap and Cap1/Total
    ''' handling as the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim NumFaltas As Integer = 0

            If CONCEPTOS("DIASS").Capturado Then

                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Filtro As String
                    Dim Fecha As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        Fecha = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        Fecha = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Same filter shape as the other gdtFALTAS counters, with type 'S'.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='S')"
                    NumFaltas = gdtFALTAS.Select(Filtro).Length

                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And NumFaltas > 6 Then
                        NumFaltas = 6
                    End If

                    CONCEPTOS("DIASS").Cap1 = NumFaltas
                    CONCEPTOS("DIASS").Total = NumFaltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums five absence concepts into DAUS, both as Cap1 and as Total. It only reads the values
    ''' the counters have already stored, so it must run after them to include their results.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' With a PagoVigencia other than "NO", DAUS is left untouched.
            If gPARAMS02.PagoVigencia = "NO" Then

                Dim Fecha As Date
                Dim FechaFin As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha = PERIODO.FechaCorteInicial
                    FechaFin = PERIODO.FechaCorteFinal
                Else
                    Fecha = PERIODO.FechaInicial
                    FechaFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                    Fecha = TRABAJADOR.FechaUltimoMov
                End If

                ' The Cap1 sum takes the captured value of any captured concept and the count of
                ' any computed one, because the counters write both fields. Example: DIASF 2,
                ' DIASO 0, DIASP 1, DIASR 3, DIASS 0 gives 6.
                CONCEPTOS("DAUS").Cap1 = _
                    CONCEPTOS("DIASF").Cap1 + _
                    CONCEPTOS("DIASO").Cap1 + _
                    CONCEPTOS("DIASP").Cap1 + _
                    CONCEPTOS("DIASR").Cap1 + _
                    CONCEPTOS("DIASS").Cap1

                ' DIASF is read here but not computed in this file, so its value comes from
                ' whatever set it earlier in the run.
                CONCEPTOS("DAUS").Total = _
                    CONCEPTOS("DIASF").Total + _
                    CONCEPTOS("DIASO").Total + _
                    CONCEPTOS("DIASP").Total + _
                    CONCEPTOS("DIASR").Total + _
                    CONCEPTOS("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'C' in gdtAUSENTISMOSc for the worker into DIASC. Unlike the gdtFALTAS
    ''' counters, it applies no cap and writes only Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim NumFaltas As Integer = 0

            If CONCEPTOS("DIASC").Capturado Then

                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Filtro As String
                    Dim Fecha As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        Fecha = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        Fecha = TRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' This table uses the same cve146/fha194 column names as gdtFALTAS.
                    NumFaltas = gdtAUSENTISMOSc.Select(Filtro).Length

                    ' Cap1 is not updated, so for an uncaptured DIASC it keeps its earlier value.
                    ' Only Total reflects the count.
                    CONCEPTOS("DIASC").Total = NumFaltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'D' in gdtAUSENTISMOSc into DDESC.Total, with the same window rules and
    ''' no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim NumFaltas As Integer = 0

            If CONCEPTOS("DDESC").Capturado Then

                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Filtro As String
                    Dim Fecha As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        Fecha = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        Fecha = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Both date ends are inclusive, and the worker key is trimmed.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='D')"
                    NumFaltas = gdtAUSENTISMOSc.Select(Filtro).Length

                    CONCEPTOS("DDESC").Total = NumFaltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'X' in gdtAUSENTISMOSc into DIASX.Total, with no cap and without
    ''' touching Cap1.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim NumFaltas As Integer = 0

            If CONCEPTOS("DIASX").Capturado Then

                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Filtro As String
                    Dim Fecha As Date
                    Dim FechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha = PERIODO.FechaCorteInicial
                        FechaFin = PERIODO.FechaCorteFinal
                    Else
                        Fecha = PERIODO.FechaInicial
                        FechaFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        Fecha = TRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Fecha, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='X')"
                    ' Each matching row counts as one day.
                    NumFaltas = gdtAUSENTISMOSc.Select(Filtro).Length

                    CONCEPTOS("DIASX").Total = NumFaltas

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts vacation rows for the worker into DVAC.Total. Unlike the other counters, it runs
    ''' whatever the value of gPARAMS02.PagoVigencia.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim NumFaltas As Integer = 0

            ' c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever of the two runs last
            ' decides the value.
            If CONCEPTOS("DVAC").Capturado Then

                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1

            Else

                Dim Filtro As String
                Dim Fecha As Date
                Dim FechaFin As Date

                ' The window follows TipoCorteVacaciones, a setting separate from the incapacity
                ' and absence cut-offs.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    Fecha = PERIODO.FechaCorteInicial
                    FechaFin = PERIODO.FechaCorteFinal
                Else
                    Fecha = PERIODO.FechaInicial
                    FechaFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= Fecha And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                    Fecha = TRABAJADOR.FechaUltimoMov
                End If

                ' Uses the CLAVE_TRABAJADOR/FECHA column names, as the incapacity table does, and
                ' matches rows whose CLAVE_AUSENTISMO is 'V'.
                Filtro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Fecha, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                NumFaltas = gdtVACACIONES.Select(Filtro).Length

                CONCEPTOS("DVAC").Total = NumFaltas


            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the payable days in DNOM from the worked days, vacation, paid leave and every
    ''' absence concept, then clamps the result at zero. It reads Totals set by the counters in this
    ''' file and by others (DIASF, DINCAP, DIASM, SEPD), so it must run after them.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim DIAS_DESCANSO As Double = 0
        Dim DIAS_AUSENTISMOS As Double = 0
        Dim DIAS_TRABAJADOS As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM sets both DNOM and DVIG to the captured value and skips every
            ' calculation.
            If CONCEPTOS("DNOM").Capturado Then

                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1

            ElseIf CONCEPTOS("DVIG").Capturado Then

                ' When only DVIG is captured, DNOM copies DVIG.Total, not its Cap1, so it depends
                ' on DVIG's Total having been set before this call.
                CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total

            Else

                ' In the "SI" branch, DIAS_AUSENTISMOS and DIAS_DESCANSO are still 0, so the
                ' result is DiasTrabajados - DVAC + SEPD. Example: 15 - 2 + 1 = 14.
                If gPARAMS02.PagoVigencia = "SI" Then

                    CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total

                    DIAS_TRABAJADOS = CONCEPTOS("DNOM").Total

                    CONCEPTOS("DNOM").Total = DIAS_TRABAJADOS - (DIAS_AUSENTISMOS + DIAS_DESCANSO) + CONCEPTOS("SEPD").Total

                Else

                    ' In the other branch, SEPD is added to the worked days first. Example: 15 + 0
                    ' = 15.
                    DIAS_TRABAJADOS = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total

                    ' Only vacation and paid-leave days are subtracted at this step. Example: DVAC
                    ' 1 and DIASC 0 give 15 - 1 = 14.
                    DIAS_DESCANSO = CONCEPTOS("DVAC").Total + _
                                    CONCEPTOS("DIASC").Total


                    DIAS_AUSENTISMOS = CONCEPTOS("DIASF").Total + _
                                       CONCEPTOS("DINCAP").Total + _
                                       CONCEPTOS("DIASM").Total + _
                                        CONCEPTOS("DIAST").Total + _
                                        CONCEPTOS("DIASO").Total + _
                                        CONCEPTOS("DIASP").Total + _
                                        CONCEPTOS("DIASR").Total + _
                                        CONCEPTOS("DIASS").Total

                    CONCEPTOS("DNOM").Total = DIAS_TRABAJADOS - DIAS_DESCANSO

                    ' This clamp happens before the absences are subtracted, so the total can
                    ' still go negative later. That is why the final check after the branches is
                    ' needed.
                    If CONCEPTOS("DNOM").Total < 0 Then
                        CONCEPTOS("DNOM").Total = 0
                    End If

                    ' The computed Totals are copied into Cap1, so after this call Cap1 and Total
                    ' agree for all eight absence concepts, including any that were captured with
                    ' a different Cap1.
                    CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                    CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                    CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                    CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                    CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                    CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                    CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                    CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                    ' DAUS here covers eight concepts, adding DINCAP and DIASM to the five summed
                    ' by c_DAUS, and it overwrites whatever c_DAUS stored.
                    CONCEPTOS("DAUS").Cap1 = _
                                            CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + _
                                            CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + _
                                            CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + _
                                            CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1

                    CONCEPTOS("DAUS").Total = _
                                            CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + _
                                            CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + _
                                            CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + _
                                            CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                    CONCEPTOS("DAUS").Total = _
                                             CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + _
                                             CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + _
                                             CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                    ' Example: 14 payable days minus DIASF 2 and DIAST 1 leaves 11.
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                End If

            End If

            ' This clamp covers every branch, including a negative captured value. Example: 1 day
            ' minus 3 absence days gives -2, which becomes 0.
            If CONCEPTOS("DNOM").Total < 0 Then
                CONCEPTOS("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' The worker key is included so the failing worker can be identified from the message.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Adds the Totals of the perception concepts listed in gPARAMS02.ConceptosPrevisionSocial onto
    ''' concept 49's existing Total, then mirrors the result into EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasCalculoPrevision As Integer = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            Dim Salario As Double
            Dim TotalPrevision As Double

            Salario = IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            TotalPrevision = Salario * DiasCalculoPrevision
            TotalPrevision = System.Decimal.Truncate(TotalPrevision)

            ' ConceptosPrevisionSocial is searched for the whole key between commas, so every key
            ' in that list, the last included, needs a trailing comma. Only concepts of type "P"
            ' are added.
            For Each XCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas makes the match whole-key only, so a key "4" does not
                ' match inside "49".
                Dim Clave As String = "," & XCONCEPTO.Clave.Trim & ","
                ' A leading comma is prepended so the first key in the list can match, and spaces
                ' are removed so "1, 2," still matches. InStr gives a nonzero position on a match,
                ' which combined with the type check decides inclusion.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), Clave) And (XCONCEPTO.TipoConcepto.Trim = "P")) Then
                    ' The sum is added to 49's existing Total rather than replacing it, so a
                    ' second call in the same run adds the same amounts again.
                    CONCEPTOS("49").Total += XCONCEPTO.Total
                End If
            Next

            ' EX49 receives the full accumulated amount of 49.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC.Total from either the captured value or the worker's vacation-day count. It only
    ''' ever overwrites the value with a nonzero or positive number; otherwise it leaves it
    ''' untouched.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasPagar As Integer

            ' A captured DVAC with Cap1 equal to 0 leaves Total unchanged instead of zeroing it.
            If CONCEPTOS("DVAC").Capturado Then

                If CONCEPTOS("DVAC").Cap1 <> 0 Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If

            Else
                ' A worker value of zero or less leaves DVAC.Total as it was. Example:
                ' DiasVacaciones 3 gives 3, and 0 keeps the earlier value.
                DiasPagar = TRABAJADOR.DiasVacaciones
                If DiasPagar > 0 Then
                    CONCEPTOS("DVAC").Total = DiasPagar
                End If
            End If


        Catch ex As Exception
            ' The message text differs from the method name, which matters when searching for it
            ' in logs or screenshots.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

End Class
