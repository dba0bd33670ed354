' Computes day-count payroll concepts for one worker in one period by counting rows in global
' DataTables: gdtFALTAS for absences, lateness and suspensions, gdtAUSENTISMOSc for paternity
' leave, paid leave and rest days, and gdtINCAPACIDADES for incapacities. Each counting method
' first honours a manually captured value. Otherwise, in most cases only when
' gPARAMS02.PagoVigencia is "NO", it builds a date window from the period and the worker's last
' movement, filters the table by worker key, date and type, counts the matching rows, applies
' caps, and writes the result into the shared mCONCEPTOS collection. Results travel only through
' that collection, never through the return value. c_DAUS_DiasDeAusentismos adds up five of these
' concepts, so it must run after them.
Option Strict Off
Option Explicit On

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

#Region "Conceptos de Calculo para Torvenia"

    ''' <summary>
    ''' Counts rows of tipo 'F' in gdtFALTAS for this worker inside the period window and stores the
    ''' count in concept DIASF; the function itself returns nothing useful, so callers read the
    ''' result from mCONCEPTOS.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured value takes precedence: Total is copied from Cap1 and the
                        ' table is never read, so a manual entry is neither recounted nor capped.
                        If mCONCEPTOS("DIASF").Capturado = True Then
                            mCONCEPTOS("DIASF").Total = mCONCEPTOS("DIASF").Cap1
                            Exit Function
                        Else
                            ' For any PagoVigencia other than "NO", neither Cap1 nor Total is
                            ' written, so DIASF keeps whatever value it held before the call.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial, FechaFinal As Date
                                ' "A" selects the period's cut dates for absences; any other value
                                ' uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' A last movement inside the window moves the start forward so
                                ' days before it are not counted. For example, a window from day 1
                                ' to day 15 with a movement on day 8 becomes day 8 to day 15. A
                                ' movement outside the window leaves the window unchanged, and
                                ' both bounds stay inclusive.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter matches the trimmed worker key in cve146, fha194
                                ' between the two dates in dd/MM/yyyy form, and tipo 'F'. The
                                ' other gdtFALTAS methods in this file differ only in the tipo
                                ' letter.
                                sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='F')"

                                ' Each matching row adds one, so the result is a row count rather
                                ' than a sum of any column; when no rows match, the result is 0.
                                iTotal = gdtFALTAS.Select(sFiltro).Length
                                ' Workers whose trimmed ClaveTipoNomina is "1" are capped at 6;
                                ' for example, 8 rows become 6, while any other payroll type keeps
                                ' the raw count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And iTotal > 6 Then
                                    iTotal = 6
                                End If
                                ' Both fields are set so that c_DAUS_DiasDeAusentismos, which adds
                                ' Cap1 and Total separately, sees the same figure in each.
                                mCONCEPTOS("DIASF").Cap1 = iTotal
                                mCONCEPTOS("DIASF").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any exception, such as a concept key missing from the collection or a filter the
            ' table rejects, is shown in a message box and swallowed; values written before the
            ' failure remain in place.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave rows of tipo 'PP' in gdtAUSENTISMOSc for the worker inside the period
    ''' window and stores the count in DPXP, without any cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured DPXP is copied into Total unchanged, and the table is never
                        ' queried.
                        If mCONCEPTOS("DPXP").Capturado = True Then
                            mCONCEPTOS("DPXP").Total = mCONCEPTOS("DPXP").Cap1
                            Exit Function
                        Else

                            ' This method has no PagoVigencia check, unlike the other counting
                            ' methods here, so the window is built and DPXP is written whatever
                            ' that setting holds; the window still follows TipoCorteAusentismo.
                            Dim FechaInicial, FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            ' Same movement rule as in c_DIASF_DiasFaltaInjustificada: a movement
                            ' inside the window moves its start forward, and one outside the
                            ' window changes nothing.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Columns cve146 and fha194 match the absence-table layout; only the
                            ' tipo letter 'PP' separates these rows from other leave kinds in
                            ' gdtAUSENTISMOSc.
                            sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                            & "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                            & "and (tipo ='PP')"

                            ' The count is stored as is, with no payroll-type or category cap; for
                            ' example, 10 matching rows give 10.
                            iTotal = gdtAUSENTISMOSc.Select(sFiltro).Length
                            mCONCEPTOS("DPXP").Cap1 = iTotal
                            mCONCEPTOS("DPXP").Total = iTotal
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts incapacity rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'E' for the
    ''' worker inside the window, caps the count by period category, and stores it in DINCAP.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured DINCAP bypasses the count and both caps, so Total equals the
                        ' captured Cap1 exactly.
                        If mCONCEPTOS("DINCAP").Capturado = True Then
                            mCONCEPTOS("DINCAP").Total = mCONCEPTOS("DINCAP").Cap1
                            Exit Function
                        Else
                            ' With any PagoVigencia value other than "NO", DINCAP is left as it
                            ' was.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial, FechaFinal As Date
                                ' The incapacity methods read TipoCorteIncapacidades rather than
                                ' TipoCorteAusentismo, so incapacities and absences can use
                                ' different windows in the same period.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' A last movement inside the window moves the start forward, so
                                ' incapacity days before it are excluded.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The incapacity table uses CLAVE_TRABAJADOR and FECHA instead of
                                ' cve146 and fha194, and both tipo and clasificacion must match.
                                sFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and " _
                                & "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='I') and (clasificacion = 'E')"

                                iTotal = gdtINCAPACIDADES.Select(sFiltro).Length
                                ' The cap depends on the first character of the period's
                                ' Categoria: "S" limits the count to 6, so 9 rows become 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And iTotal > 6 Then
                                    iTotal = 6
                                End If
                                ' A "Q" period caps at 15 only when the worker's CategoriaFactor
                                ' is "C" and PagoConfianza is True; for example, 18 becomes 15 and
                                ' 12 stays 12. If any of the three conditions fails, the count is
                                ' not capped. Only one of the two caps can apply, because the
                                ' first character cannot be both "S" and "Q".
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                                    If iTotal > 15 Then iTotal = 15
                                End If
                                ' The capped count goes into both Cap1 and Total.
                                mCONCEPTOS("DINCAP").Cap1 = iTotal
                                mCONCEPTOS("DINCAP").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' An error is reported and swallowed, and DINCAP keeps whatever values it had when the
            ' exception occurred.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as c_DINCAP_DiasIncapacidadEG, but it counts incapacity rows with
    ''' clasificacion 'M' and stores them in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured DIASM skips the count and the caps, and Total takes Cap1.
                        If mCONCEPTOS("DIASM").Capturado = True Then
                            mCONCEPTOS("DIASM").Total = mCONCEPTOS("DIASM").Cap1
                            Exit Function
                        Else
                            ' DIASM is computed only when PagoVigencia is "NO"; otherwise its
                            ' prior values stay.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim FechaInicial, FechaFinal As Date
                                ' The window comes from TipoCorteIncapacidades: "A" selects the
                                ' cut dates, and anything else selects the period dates.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' The window start moves to a last movement that falls inside the
                                ' window.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Only clasificacion 'M' separates these rows from the other two
                                ' incapacity concepts; all three read the same table with the same
                                ' key and date columns.
                                sFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and " _
                                & "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='I') and (clasificacion = 'M')"
                                iTotal = gdtINCAPACIDADES.Select(sFiltro).Length
                                ' Periods whose Categoria starts with "S" cap the count at 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And iTotal > 6 Then
                                    iTotal = 6
                                End If
                                ' A "Q" period with factor "C" and PagoConfianza True caps the
                                ' count at 15; otherwise the count stays uncapped.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                                    If iTotal > 15 Then iTotal = 15
                                End If
                                ' Cap1 and Total receive the same capped count.
                                mCONCEPTOS("DIASM").Cap1 = iTotal
                                mCONCEPTOS("DIASM").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as the other incapacity methods, but it counts rows with clasificacion 'T'
    ''' and stores them in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured DIAST bypasses the table and the caps.
                        If mCONCEPTOS("DIAST").Capturado = True Then
                            mCONCEPTOS("DIAST").Total = mCONCEPTOS("DIAST").Cap1
                            Exit Function
                        Else
                            ' Any PagoVigencia value other than "NO" leaves DIAST untouched.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial, FechaFinal As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' A movement inside the window moves its start forward; for
                                ' example, a movement on day 5 of a window from day 1 to day 15
                                ' counts only days 5 to 15.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Rows must match the trimmed worker key, a FECHA inside the
                                ' inclusive window, tipo 'I' and clasificacion 'T'.
                                sFiltro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and " _
                                & "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='I') and (clasificacion = 'T')"
                                iTotal = gdtINCAPACIDADES.Select(sFiltro).Length
                                ' An "S" category caps the count at 6, and the "Q" confidence rule
                                ' below caps it at 15, the same limits as the other incapacity
                                ' concepts.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And iTotal > 6 Then
                                    iTotal = 6
                                End If
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                                    If iTotal > 15 Then iTotal = 15
                                End If
                                ' The result is stored in both fields of DIAST.
                                mCONCEPTOS("DIAST").Cap1 = iTotal
                                mCONCEPTOS("DIAST").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of tipo 'O' in gdtFALTAS for the worker inside the window and stores the count
    ''' in DIASO, which c_DAUS_DiasDeAusentismos later adds into its total.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured DIASO goes to Total unchanged, with no count and no cap.
                        If mCONCEPTOS("DIASO").Capturado = True Then
                            mCONCEPTOS("DIASO").Total = mCONCEPTOS("DIASO").Cap1
                            Exit Function
                        Else
                            ' When PagoVigencia is not "NO", DIASO is not written.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial, FechaFinal As Date
                                ' Absence concepts take their window from TipoCorteAusentismo.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' A last movement inside the window becomes the new start date.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Same filter shape as DIASF, with tipo 'O'.
                                sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='O')"

                                ' The count comes from gdtFALTAS, the same table DIASF, DIASP,
                                ' DIASR and DIASS read.
                                iTotal = gdtFALTAS.Select(sFiltro).Length
                                ' Payroll type "1" caps the count at 6, so 7 rows become 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And iTotal > 6 Then
                                    iTotal = 6
                                End If
                                ' Both fields are written, which keeps the Cap1 and Total sums in
                                ' DAUS consistent.
                                mCONCEPTOS("DIASO").Cap1 = iTotal
                                mCONCEPTOS("DIASO").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'P' in gdtFALTAS and stores the count in DIASP, which is one of the five
    ''' concepts DAUS adds up.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured value takes precedence over the computed count.
                        If mCONCEPTOS("DIASP").Capturado = True Then
                            mCONCEPTOS("DIASP").Total = mCONCEPTOS("DIASP").Cap1
                            Exit Function
                        Else
                            ' DIASP is computed only when PagoVigencia is "NO".
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial, FechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' The start moves to the last movement date only when that date
                                ' lies within the window.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Rows must match the worker key, the inclusive fha194 window and
                                ' tipo 'P'.
                                sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='P')"

                                iTotal = gdtFALTAS.Select(sFiltro).Length
                                ' Payroll type "1" limits the count to 6; other types keep the
                                ' full count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And iTotal > 6 Then
                                    iTotal = 6
                                End If
                                ' The capped count is stored in both fields.
                                mCONCEPTOS("DIASP").Cap1 = iTotal
                                mCONCEPTOS("DIASP").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts lateness rows of tipo 'R' in gdtFALTAS and stores the count in DIASR, which is one of
    ''' the five concepts DAUS adds up.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured DIASR is copied to Total, and the method returns early.
                        If mCONCEPTOS("DIASR").Capturado = True Then
                            mCONCEPTOS("DIASR").Total = mCONCEPTOS("DIASR").Cap1
                            Exit Function
                        Else
                            ' With PagoVigencia other than "NO", DIASR keeps its earlier values.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial, FechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' A last movement inside the window shifts the start forward.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Each lateness row with tipo 'R' in the window counts as one,
                                ' whatever else the row holds.
                                sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='R')"

                                iTotal = gdtFALTAS.Select(sFiltro).Length
                                ' The same cap of 6 applies to payroll type "1"; for example, 10
                                ' lateness rows become 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And iTotal > 6 Then
                                    iTotal = 6
                                End If
                                ' The count is written to both fields for DAUS.
                                mCONCEPTOS("DIASR").Cap1 = iTotal
                                mCONCEPTOS("DIASR").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts suspension rows of tipo 'S' in gdtFALTAS and stores the count in DIASS, the last of
    ''' the five concepts DAUS adds up.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured DIASS wins over the table count.
                        If mCONCEPTOS("DIASS").Capturado = True Then
                            mCONCEPTOS("DIASS").Total = mCONCEPTOS("DIASS").Cap1
                            Exit Function
                        Else
                            ' DIASS is computed only when PagoVigencia is "NO".
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial, FechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' A movement inside the window moves its start forward to the
                                ' movement date.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter requires tipo 'S' together with the worker key and
                                ' the inclusive date range.
                                sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='S')"

                                iTotal = gdtFALTAS.Select(sFiltro).Length
                                ' Payroll type "1" caps the count at 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And iTotal > 6 Then
                                    iTotal = 6
                                End If
                                ' Both fields receive the capped count.
                                mCONCEPTOS("DIASS").Cap1 = iTotal
                                mCONCEPTOS("DIASS").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the five gdtFALTAS concepts into DAUS, so it must run after DIASF, DIASO, DIASP,
    ''' DIASR and DIASS have been computed or captured; otherwise it adds up stale values. It has no
    ''' Capturado check of its own, so a captured DAUS is overwritten.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' When PagoVigencia is not "NO", DAUS is not written, matching the five
                        ' concepts it adds up.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim FechaInicial, FechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Each part is capped on its own before this sum, so the total can
                            ' exceed 6. For example, DIASF 6 plus DIASR 6 plus DIASP 1 gives 13.
                            mCONCEPTOS("DAUS").Cap1 = mCONCEPTOS("DIASF").Cap1 + mCONCEPTOS("DIASO").Cap1 + mCONCEPTOS("DIASP").Cap1 + mCONCEPTOS("DIASR").Cap1 + mCONCEPTOS("DIASS").Cap1
                            ' Totals are summed separately from Cap1. For captured concepts both
                            ' fields hold the captured value, and for computed ones both hold the
                            ' count, so the two sums normally agree.
                            mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASO").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASR").Total + mCONCEPTOS("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' An error leaves DAUS as it was and shows the message.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paid-leave rows of tipo 'C' in gdtAUSENTISMOSc and stores the count in DIASC's Total
    ''' only.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured DIASC copies Cap1 to Total and skips the table.
                        If mCONCEPTOS("DIASC").Capturado = True Then
                            mCONCEPTOS("DIASC").Total = mCONCEPTOS("DIASC").Cap1
                            Exit Function
                        Else
                            ' DIASC is computed only when PagoVigencia is "NO".
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial, FechaFinal As Date
                                ' The window follows TipoCorteAusentismo, like the other absence
                                ' concepts.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' A last movement inside the window moves the window's start
                                ' forward.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter requires the worker key, the inclusive date range and
                                ' tipo 'C'.
                                sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='C')"

                                ' The count is not capped by payroll type or category.
                                iTotal = gdtAUSENTISMOSc.Select(sFiltro).Length

                                ' Only Total is set, and Cap1 keeps its previous value; this
                                ' differs from the other counting methods, which write both
                                ' fields.
                                mCONCEPTOS("DIASC").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rest-day rows of tipo 'D' in gdtAUSENTISMOSc and stores the count in DDESC's Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iTotal As Integer = 0
                        Dim sFiltro As String
                        ' A captured DDESC keeps its Cap1, which is copied into Total.
                        If mCONCEPTOS("DDESC").Capturado = True Then
                            mCONCEPTOS("DDESC").Total = mCONCEPTOS("DDESC").Cap1
                            Exit Function
                        Else
                            ' With any other PagoVigencia value, DDESC is left unchanged.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial, FechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = mPERIODO.FechaCorteInicial
                                    FechaFinal = mPERIODO.FechaCorteFinal
                                Else
                                    FechaInicial = mPERIODO.FechaInicial
                                    FechaFinal = mPERIODO.FechaFinal
                                End If
                                ' A last movement inside the window becomes the new start date, so
                                ' earlier rest days are excluded.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter requires tipo 'D', the trimmed worker key and fha194
                                ' within the inclusive window.
                                sFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                                & "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                                & "and (tipo ='D')"

                                ' The raw row count is used with no cap; for example, 4 rest-day
                                ' rows give 4.
                                iTotal = gdtAUSENTISMOSc.Select(sFiltro).Length

                                ' As in DIASC, only Total is written here and Cap1 is left as it
                                ' was.
                                mCONCEPTOS("DDESC").Total = iTotal
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' A failure is shown in a message box, and DDESC keeps any values already set.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
#End Region

End Class
