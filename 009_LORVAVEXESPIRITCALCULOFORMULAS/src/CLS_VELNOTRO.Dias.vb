' Computes per-worker day counts for incapacity, leave and absence concepts by counting rows in
' shared global DataTables that fall inside the current period, and writes each count into the
' worker's concept collection. Each counting method first honours a manual capture: when a concept
' is flagged Capturado, its Total is copied from Cap1 and no table is read. Otherwise, and only
' when gPARAMS02.PagoVigencia is "NO", it picks a date window from the period's cut dates or its
' ordinary dates, moves the window start up to the worker's last movement date when that date
' falls inside it, and counts matching rows of gdtINCAPACIDADES, gdtFALTAS or gdtAUSENTISMOSc.
' c_DAUS_DiasDeAusentismos then adds up five of these concepts, so it has to run after them.
' Results travel only through the concept objects: the functions return nothing, and errors end in
' a message box instead of propagating.
Imports System.Data.SqlClient
Imports System.Math


Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's incapacity days of clasificacion 'E' inside the period window and stores
    ''' the count in concept DINCAP. The function has no return type and never assigns a return
    ''' value, so callers get Nothing and must read DINCAP.Cap1 and DINCAP.Total afterwards.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Because mPERIODO is the innermost With, the leading-dot members below
                    ' (.FechaCorteInicial, .FechaInicial and so on) come from the period, not from
                    ' the worker or the concept collection.
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' A captured concept keeps the typed value: Total becomes Cap1 and the
                        ' incapacity table is never consulted, so a manual entry of 3 yields Total
                        ' 3 even if the table holds 5 matching rows.
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Reached only when PagoVigencia is exactly "NO". With any other
                                ' value neither Cap1 nor Total is assigned, so both keep whatever
                                ' they held before this call.
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then 'aplica pago de incapacidades vigencia
                                    ' TipoCorteIncapacidades "A" selects the period's cut dates
                                    ' rather than its calendar dates as the counting window.
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    ' Any other value of TipoCorteIncapacidades, including an
                                    ' empty one, falls back to the period's own start and end
                                    ' dates.
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If
                                ' Both bounds are inclusive. Example: window day 1 to day 15 and
                                ' last movement on day 10 gives a window of day 10 to day 15. A
                                ' movement on day 20 lies outside, so the window stays day 1 to
                                ' day 15. A movement before day 1 also leaves the start unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter matches rows by trimmed worker key, by FECHA between
                                ' the two bounds written as day/month/year text, by tipo 'I' and
                                ' by clasificacion 'E'. Only the clasificacion letter differs
                                ' between the three incapacity methods.
                                strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                ' The result is the number of matching rows and not a sum of any
                                ' column, so each row counts as one day. No matching rows gives 0,
                                ' and that 0 is still written to the concept.
                                intCantidad = gdtINCAPACIDADES.Select(strFiltro).Length
                                ' Cap1 is overwritten with the computed count as well as Total, so
                                ' after this call Cap1 holds the calculated figure and no longer a
                                ' manual one.
                                mCONCEPTOS.Item("DINCAP").Cap1 = intCantidad
                                mCONCEPTOS.Item("DINCAP").Total = intCantidad


                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' The exception is shown in a message box prefixed with the method name and the
            ' function then returns normally. Any concept value not yet assigned keeps its
            ' previous content and the calculation carries on.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as c_DINCAP_DiasIncapacidadEG, but it counts incapacity rows of clasificacion
    ''' 'M' and stores them in concept DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' A manual capture short-circuits everything: Total mirrors Cap1 and the
                        ' window logic below is skipped.
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then 'aplica pago de incapacidades vigencia
                                    ' The window choice follows TipoCorteIncapacidades, the same
                                    ' switch used by the other incapacity counters, not the
                                    ' absence switch.
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If
                                ' Moves the window start to the last movement date only when that
                                ' date lies within the window, so rows before it in the same
                                ' period are not counted.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Identical filter to the DINCAP one apart from clasificacion 'M'.
                                ' A change to column names or date format has to be repeated in
                                ' all three incapacity methods.
                                strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                intCantidad = gdtINCAPACIDADES.Select(strFiltro).Length
                                ' Cap1 and Total both receive the row count. No cap is applied to
                                ' incapacity counts, so 10 matching rows give 10.
                                mCONCEPTOS.Item("DIASM").Cap1 = intCantidad
                                mCONCEPTOS.Item("DIASM").Total = intCantidad
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are reported and swallowed here; DIASM keeps its earlier values if the
            ' failure happened before the assignments.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Third incapacity counter: rows of clasificacion 'T' from gdtINCAPACIDADES, stored in concept
    ''' DIAST, with the same capture check and window rules as DINCAP.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' Captured DIAST values win over the table; only Total is synchronised to
                        ' Cap1.
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then 'aplica pago de incapacidades vigencia
                                    ' Cut dates are used when TipoCorteIncapacidades is "A";
                                    ' otherwise the ordinary period dates are used.
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If
                                ' The two comparisons are joined with And, so both are evaluated.
                                ' The start moves only when the last movement is on or between the
                                ' two bounds.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Filters gdtINCAPACIDADES rows for this worker, the window dates,
                                ' tipo 'I' and clasificacion 'T'.
                                strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                intCantidad = gdtINCAPACIDADES.Select(strFiltro).Length
                                ' The count replaces both Cap1 and Total. An empty match gives 0
                                ' in both.
                                mCONCEPTOS.Item("DIAST").Cap1 = intCantidad
                                mCONCEPTOS.Item("DIAST").Total = intCantidad
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Reports the failure with the method name and returns without rethrowing.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'O' for the worker in gdtFALTAS and stores them in DIASO, capped at six
    ''' for workers whose trimmed ClaveTipoNomina is "1". DIASO is one of the five concepts that
    ''' c_DAUS_DiasDeAusentismos adds up.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' A captured DIASO bypasses the count and the six-day cap: Total is copied
                        ' from Cap1 as typed, so a captured 8 stays 8.
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else

                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                    ' Absence counters switch on TipoCorteAusentismo rather than
                                    ' TipoCorteIncapacidades, so the two families of concepts can
                                    ' use different windows in the same period.
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If

                                ' Example: absence window day 1 to day 7 and last movement on day
                                ' 4 gives a window of day 4 to day 7, so rows dated days 1 to 3
                                ' are ignored.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' gdtFALTAS uses different column names from the incapacity table:
                                ' cve146 holds the worker key and fha194 the date, and tipo 'O'
                                ' selects this kind of row.
                                strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                                intCantidad = gdtFALTAS.Select(strFiltro).Length

                                ' Workers whose trimmed ClaveTipoNomina is "1" are limited to six
                                ' days. 8 matching rows become 6 and 5 stay 5. Any other payroll
                                ' type keeps the full count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And intCantidad > 6 Then
                                    intCantidad = 6
                                End If

                                ' Both Cap1 and Total receive the capped value, so the later DAUS
                                ' sum sees the capped figure in each.
                                mCONCEPTOS.Item("DIASO").Cap1 = intCantidad
                                mCONCEPTOS.Item("DIASO").Total = intCantidad

                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are displayed with the method name and swallowed.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'P' in gdtFALTAS into concept DIASP, applying the same window rules and
    ''' six-day cap as c_DIASO_DiasPermisoSolidario. DIASP is another input to the DAUS sum.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' Captured values are copied from Cap1 to Total without any cap.
                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                    ' Window dates come from the cut dates when
                                    ' TipoCorteAusentismo is "A".
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If

                                ' The start is clamped forward to the last movement date only when
                                ' that date is within the window.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Same gdtFALTAS filter as DIASO, differing only in tipo 'P'.
                                strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                                intCantidad = gdtFALTAS.Select(strFiltro).Length


                                ' Six-day cap for payroll type "1": a count of 7 becomes 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And intCantidad > 6 Then
                                    intCantidad = 6
                                End If

                                ' Cap1 and Total are both overwritten with the possibly capped
                                ' count.
                                mCONCEPTOS.Item("DIASP").Cap1 = intCantidad
                                mCONCEPTOS.Item("DIASP").Total = intCantidad
                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Failure message names this method; execution continues with DIASP unchanged if the
            ' error came first.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'R' in gdtFALTAS into concept DIASR, with the same capture check, window
    ''' and six-day cap as the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0
                        Dim dtCantidad As DataRow()

                        ' A manual capture keeps Total equal to the captured Cap1.
                        If mCONCEPTOS.Item("DIASR").Capturado = True Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else

                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                    ' Uses the absence cut dates when TipoCorteAusentismo is "A",
                                    ' otherwise the period dates.
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If

                                ' Inclusive check; a last movement exactly on the window end makes
                                ' the window a single day.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Selects this worker's tipo 'R' rows within the window.
                                strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='R')"

                                ' The matching rows are kept in an array, but only its Length is
                                ' used below.
                                dtCantidad = gdtFALTAS.Select(strFiltro)

                                intCantidad = dtCantidad.Length

                                ' Caps the count at six for payroll type "1": 9 rows become 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And intCantidad > 6 Then
                                    intCantidad = 6
                                End If

                                ' Cap1 and Total both carry the final count into the DAUS sum.
                                mCONCEPTOS.Item("DIASR").Cap1 = intCantidad
                                mCONCEPTOS.Item("DIASR").Total = intCantidad
                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Shows the error with the method name and continues.
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'S' in gdtFALTAS into concept DIASS, capped at six for payroll type "1".
    ''' DIASS is the last of the five concepts summed by DAUS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' Captured DIASS values are copied through unchanged.
                        If mCONCEPTOS.Item("DIASS").Capturado = True Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else

                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                    ' Cut dates are chosen by TipoCorteAusentismo "A".
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If

                                ' Moves the window start to the last movement date when it falls
                                ' inside the window.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Filters gdtFALTAS on worker key, window dates and tipo 'S'.
                                strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                                intCantidad = gdtFALTAS.Select(strFiltro).Length

                                ' Limits the count to six days for payroll type "1".
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And intCantidad > 6 Then
                                    intCantidad = 6
                                End If

                                ' Writes the final count into both Cap1 and Total.
                                mCONCEPTOS.Item("DIASS").Cap1 = intCantidad
                                mCONCEPTOS.Item("DIASS").Total = intCantidad
                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Reports the error under this method's name.
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'K' in gdtAUSENTISMOSc, not gdtFALTAS, and stores them in DMAT with the
    ''' six-day cap for payroll type "1". DMAT is not part of the DAUS sum.
    ''' </summary>
    Public Overridable Function c_DMAT_DiasMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' Captured DMAT values bypass both the count and the cap.
                        If mCONCEPTOS.Item("DMAT").Capturado = True Then
                            mCONCEPTOS.Item("DMAT").Total = mCONCEPTOS.Item("DMAT").Cap1
                        Else

                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                    ' The window follows TipoCorteAusentismo even though the rows
                                    ' come from gdtAUSENTISMOSc.
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If

                                ' Same inclusive clamp of the start to the last movement date.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' gdtAUSENTISMOSc is filtered with the same cve146, fha194 and
                                ' tipo columns as gdtFALTAS, here with tipo 'K'.
                                strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='K')"
                                intCantidad = gdtAUSENTISMOSc.Select(strFiltro).Length

                                ' A count of 10 becomes 6 for payroll type "1"; other payroll
                                ' types keep 10.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And intCantidad > 6 Then
                                    intCantidad = 6
                                End If

                                ' Cap1 and Total both receive the capped count.
                                mCONCEPTOS.Item("DMAT").Cap1 = intCantidad
                                mCONCEPTOS.Item("DMAT").Total = intCantidad
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are displayed and swallowed.
            MessageBox.Show("c_DMAT_DiasMatrimonio : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'Z' in gdtAUSENTISMOSc into concept DDEF, using the same capture check,
    ''' window and six-day cap as c_DMAT_DiasMatrimonio.
    ''' </summary>
    Public Overridable Function c_DDEF_DiasDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' A captured DDEF keeps its typed value in Total.
                        If mCONCEPTOS.Item("DDEF").Capturado = True Then
                            mCONCEPTOS.Item("DDEF").Total = mCONCEPTOS.Item("DDEF").Cap1
                        Else

                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                    ' Absence cut dates apply when TipoCorteAusentismo is "A".
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If

                                ' The start moves to the last movement date only when that date is
                                ' inside the window.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Selects this worker's tipo 'Z' rows in the window.
                                strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='Z')"
                                intCantidad = gdtAUSENTISMOSc.Select(strFiltro).Length

                                ' Six-day cap for payroll type "1".
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And intCantidad > 6 Then
                                    intCantidad = 6
                                End If

                                ' Both Cap1 and Total are set to the final count.
                                mCONCEPTOS.Item("DDEF").Cap1 = intCantidad
                                mCONCEPTOS.Item("DDEF").Total = intCantidad
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Reports failures under this method's name.
            MessageBox.Show("c_DDEF_DiasDefunsion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up the day counts already stored in DIASF, DIASO, DIASP, DIASR and DIASS into concept
    ''' DAUS. It reads whatever those concepts hold at call time, so it must run after their own
    ''' calculations or it sums stale values.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' DAUS has no Capturado check; whenever PagoVigencia is "NO" it is
                        ' recalculated and any manual Cap1 is overwritten. Any other PagoVigencia
                        ' leaves DAUS untouched.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim dCorteInicial As Date
                            Dim dCorteFinal As Date

                            'Obtener fechas de periodo actual                        
                            If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                dCorteInicial = .FechaCorteInicial
                                dCorteFinal = .FechaCorteFinal
                            Else
                                dCorteInicial = .FechaInicial
                                dCorteFinal = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                dCorteInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Cap1 is the sum of the five Cap1 values. Example: DIASF 3, DIASO 2,
                            ' DIASP 1, DIASR 6 and DIASS 0 give 12.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' Total is summed separately from the five Total values. For a
                            ' captured source concept Total equals its Cap1, so the two sums
                            ' usually agree but are not forced to.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are reported with the method name and DAUS keeps its previous values.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of tipo 'C' in gdtAUSENTISMOSc into DIASC. Unlike the gdtFALTAS counters it
    ''' applies no six-day cap and writes only Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' A manual capture sets Total from Cap1 and skips the table.
                        If mCONCEPTOS.Item("DIASC").Capturado = True Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        Else

                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                    ' Cut dates are used when TipoCorteAusentismo is "A".
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If

                                ' Clamps the window start to the last movement date when that date
                                ' falls inside it.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Filters on worker key, window dates and tipo 'C'.
                                strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                                intCantidad = gdtAUSENTISMOSc.Select(strFiltro).Length

                                ' Only Total receives the count; Cap1 keeps whatever it held
                                ' before, so the two can differ after an uncaptured run.
                                mCONCEPTOS.Item("DIASC").Total = intCantidad

                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Displays the error with the method name and continues.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'D' in gdtAUSENTISMOSc into DDESC. As with DIASC, only Total is written
    ''' and no cap is applied.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' Captured DDESC values are copied from Cap1 to Total.
                        If mCONCEPTOS.Item("DDESC").Capturado = True Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        Else

                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                    ' Cut dates apply when TipoCorteAusentismo is "A".
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If

                                ' Same inclusive clamp to the last movement date.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Selects this worker's tipo 'D' rows within the window.
                                strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                                intCantidad = gdtAUSENTISMOSc.Select(strFiltro).Length
                                ' Total gets the raw row count; 9 rows give 9 whatever the payroll
                                ' type, and Cap1 is left as it was.
                                mCONCEPTOS.Item("DDESC").Total = intCantidad

                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'X' in gdtAUSENTISMOSc into DIASX, writing only Total and applying no
    ''' cap, like DIASC and DDESC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim strFiltro As String
                        Dim intCantidad As Integer = 0

                        ' A captured DIASX keeps its manual value in Total.
                        If mCONCEPTOS.Item("DIASX").Capturado = True Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        Else

                            'revisar si se incluye la vigencia de incapacidades 
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim dCorteInicial As Date
                                Dim dCorteFinal As Date

                                'Obtener fechas de periodo actual                        
                                If gPARAMS02.TipoCorteAusentismo = "A" Then 'aplica pago de ausentismo de vigencia
                                    ' Cut dates are chosen by TipoCorteAusentismo "A".
                                    dCorteInicial = .FechaCorteInicial
                                    dCorteFinal = .FechaCorteFinal
                                Else
                                    dCorteInicial = .FechaInicial
                                    dCorteFinal = .FechaFinal
                                End If

                                ' The window start moves to the last movement date when it lies
                                ' inside the window.
                                If mTRABAJADOR.FechaUltimoMov >= dCorteInicial And mTRABAJADOR.FechaUltimoMov <= dCorteFinal Then
                                    dCorteInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Filters on worker key, window dates and tipo 'X'.
                                strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dCorteFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                                intCantidad = gdtAUSENTISMOSc.Select(strFiltro).Length
                                ' Only Total is updated; Cap1 keeps its previous content.
                                mCONCEPTOS.Item("DIASX").Total = intCantidad

                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Reports the failure under this method's name without rethrowing.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

End Class
