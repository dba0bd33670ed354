' Counts per-period absence, leave, incapacity and rest days for one worker and stores them in
' that worker's concept collection, under keys such as DIASF, DINCAP or DAUS. Each calculator
' follows the same path. A value marked as captured is copied from Cap1 into Total. Otherwise the
' calculator builds a date window from the period, narrowed by the worker's last movement date. It
' then counts the matching rows in one of the shared global tables (gdtFALTAS, gdtAUSENTISMOSc or
' gdtINCAPACIDADES) and writes the count back. The calculators read shared settings from
' gPARAMS02, and the DAUS total reads five other concepts, so those must be computed before it.
Imports System.Windows.Forms

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts unjustified absences (type 'F' rows in gdtFALTAS) for the worker inside the period
    ''' window and stores the count in the DIASF concept. There is no Return statement, so the
    ''' function's own result stays Nothing. Callers get the outcome only through the changed Cap1
    ''' and Total of the concept. The DIASF values written here are later summed by
    ''' c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            ' A captured concept holds a hand-entered Cap1, and only Total is refreshed from it.
            ' The table lookup is skipped entirely, so a manual entry always wins over the counted
            ' rows.
            If xconceptos("DIASF").Capturado Then
                xconceptos("DIASF").Total = xconceptos("DIASF").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", neither Cap1 nor Total is
                ' touched. The concept keeps whatever values it already had from earlier
                ' processing.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    ' Setting "A" counts absences between the period's cut-off dates. Any other
                    ' value uses the period's own start and end dates. Only the absence setting is
                    ' read here; the incapacity calculators read TipoCorteIncapacidades instead.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    ' Narrows the window for a worker whose last movement falls inside it, so rows
                    ' before that date are not counted. Example: a window of 01/03 to 15/03 with
                    ' FechaUltimoMov 10/03 becomes 10/03 to 15/03. A movement on 20/02 lies
                    ' outside the window and leaves it unchanged. Both bounds are inclusive.
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    ' Builds a DataTable.Select filter on the worker's trimmed key, the inclusive
                    ' date range and the row type. The dates are embedded as quoted text in
                    ' day/month/year form, so the comparison follows how the table's column type
                    ' reads that text.
                    xcondicion = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='F')"

                    ' One row is treated as one day, so the row count is the number of days. If no
                    ' row matches, Select returns an empty array and the count is 0.
                    xDato = gdtFALTAS.Select(xcondicion).Length
                    ' For payroll type "1" the count is capped at six days. Example: 8 matching
                    ' rows give 6, and 5 rows stay 5. Other payroll types keep the raw count. The
                    ' same cap appears in most of the other calculators.
                    If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDato > 6 Then
                        xDato = 6
                    End If

                    ' Both fields get the computed count, so Cap1 here reflects the calculated
                    ' value rather than a manual entry until the concept is marked captured.
                    xconceptos("DIASF").Cap1 = xDato
                    xconceptos("DIASF").Total = xDato
                End If
            End If

        Catch ex As Exception
            ' Any exception, including a failed lookup or filter, is shown to the user with the
            ' method name as a prefix. It is not rethrown, so the payroll run continues and the
            ' concept may be left half-updated or unchanged.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave days (type 'PP' rows in gdtAUSENTISMOSc) into DPXP. Unlike the other
    ''' calculators, it runs its count regardless of PagoVigencia and applies no cap for payroll
    ''' type "1".
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DPXP").Capturado Then
                xconceptos("DPXP").Total = xconceptos("DPXP").Cap1
            Else
                ' The window is chosen and narrowed exactly as in the other absence calculators,
                ' using TipoCorteAusentismo and the worker's last movement date.
                Dim xcondicion As String
                Dim xFechaI As DateTime
                Dim xFechaF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaI = xperiodo.FechaCorteInicial
                    xFechaF = xperiodo.FechaCorteFinal
                Else
                    xFechaI = xperiodo.FechaInicial
                    xFechaF = xperiodo.FechaFinal
                End If
                If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                    xFechaI = xTRABAJADOR.FechaUltimoMov
                End If

                xcondicion = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                              Format(xFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaF, "dd/MM/yyyy") &
                             "') and (tipo ='PP')"

                ' The raw row count is stored without any payroll-type cap. For example, 9
                ' matching rows give 9 days even for payroll type "1".
                xDato = gdtAUSENTISMOSc.Select(xcondicion).Length
                xconceptos("DPXP").Cap1 = xDato
                xconceptos("DPXP").Total = xDato
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days (type 'I' rows in gdtINCAPACIDADES) into DINCAP. The
    ''' window uses the incapacity cut-off setting, and the payroll-type adjustment differs from all
    ''' the other calculators.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DINCAP").Capturado Then
                xconceptos("DINCAP").Total = xconceptos("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    ' Incapacity concepts read TipoCorteIncapacidades, so their window can differ
                    ' from the absence window for the same period.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    ' The incapacities table uses the CLAVE_TRABAJADOR and FECHA columns in place
                    ' of cve146 and fha194. The filter's column names must match the table being
                    ' queried.
                    xcondicion = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim & "') and (FECHA>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='I')"

                    xDato = gdtINCAPACIDADES.Select(xcondicion).Length

                    ' For payroll type "1", six or more matching rows become exactly 7 days.
                    ' Example: 5 rows stay 5, while 6 rows and 9 rows both give 7. No other
                    ' calculator shown rounds up this way; the rest cap at 6.
                    If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDato >= 6 Then
                        xDato = 7
                    End If

                    xconceptos("DINCAP").Cap1 = xDato
                    xconceptos("DINCAP").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity incapacity days (type 'M' rows in gdtINCAPACIDADES) into DIASM. It uses the
    ''' incapacity window setting and the six-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DIASM").Capturado Then
                xconceptos("DIASM").Total = xconceptos("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    xcondicion = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim & "') and (FECHA>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='M')"

                    ' This calculator reads the same incapacities table as DINCAP and DIAST; only
                    ' the type code in the filter separates their counts.
                    xDato = gdtINCAPACIDADES.Select(xcondicion).Length

                    If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDato > 6 Then
                        xDato = 6
                    End If

                    xconceptos("DIASM").Cap1 = xDato
                    xconceptos("DIASM").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts work-risk incapacity days (type 'T' rows in gdtINCAPACIDADES) into DIAST. It uses the
    ''' incapacity window setting and caps at six days for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DIAST").Capturado Then
                xconceptos("DIAST").Total = xconceptos("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    xcondicion = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim & "') and (FECHA>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='T')"

                    xDato = gdtINCAPACIDADES.Select(xcondicion).Length

                    If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDato > 6 Then
                        xDato = 6
                    End If

                    xconceptos("DIAST").Cap1 = xDato
                    xconceptos("DIAST").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'O' rows from gdtFALTAS into DIASO using the absence window. It caps the count
    ''' at six for payroll type "1", and its values feed the DAUS total.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DIASO").Capturado Then
                xconceptos("DIASO").Total = xconceptos("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    xcondicion = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='O')"

                    xDato = gdtFALTAS.Select(xcondicion).Length

                    If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDato > 6 Then
                        xDato = 6
                    End If

                    xconceptos("DIASO").Cap1 = xDato
                    xconceptos("DIASO").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'P' rows from gdtFALTAS into DIASP using the absence window and the same six-day
    ''' cap. Its Cap1 and Total are both summed into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DIASP").Capturado Then
                xconceptos("DIASP").Total = xconceptos("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    xcondicion = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='P')"

                    xDato = gdtFALTAS.Select(xcondicion).Length

                    If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDato > 6 Then
                        xDato = 6
                    End If

                    xconceptos("DIASP").Cap1 = xDato
                    xconceptos("DIASP").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'R' rows from gdtFALTAS into DIASR, one day per row. It applies the six-day cap
    ''' for payroll type "1" and contributes to DAUS.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DIASR").Capturado Then
                xconceptos("DIASR").Total = xconceptos("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    xcondicion = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='R')"

                    xDato = gdtFALTAS.Select(xcondicion).Length

                    If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDato > 6 Then
                        xDato = 6
                    End If

                    xconceptos("DIASR").Cap1 = xDato
                    xconceptos("DIASR").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'S' rows from gdtFALTAS into DIASS using the absence window and the six-day cap.
    ''' It is the last of the five concepts that DAUS adds together.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DIASS").Capturado Then
                xconceptos("DIASS").Total = xconceptos("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    xcondicion = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='S')"

                    xDato = gdtFALTAS.Select(xcondicion).Length

                    If xTRABAJADOR.ClaveTipoNomina.Trim = "1" And xDato > 6 Then
                        xDato = 6
                    End If

                    xconceptos("DIASS").Cap1 = xDato
                    xconceptos("DIASS").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the five gdtFALTAS-based concepts into DAUS without querying any table. It must run
    ''' after the DIASF, DIASO, DIASP, DIASR and DIASS calculators, or it sums stale or default
    ''' values. There is no captured check for DAUS, so its values are always overwritten when
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO

            ' With any other PagoVigencia value, DAUS keeps its previous Cap1 and Total, just as
            ' the individual calculators do.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaI As DateTime
                Dim xFechaF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaI = xperiodo.FechaCorteInicial
                    xFechaF = xperiodo.FechaCorteFinal
                Else
                    xFechaI = xperiodo.FechaInicial
                    xFechaF = xperiodo.FechaFinal
                End If
                If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                    xFechaI = xTRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately. A captured concept contributes its manual
                ' Cap1 to both sums, because its calculator copied Cap1 into Total. Example: DIASF
                ' 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give a DAUS Total of 6. Each part can
                ' already be capped at six.
                xconceptos("DAUS").Cap1 = xconceptos("DIASF").Cap1 + xconceptos("DIASO").Cap1 + xconceptos("DIASP").Cap1 + xconceptos("DIASR").Cap1 + xconceptos("DIASS").Cap1
                xconceptos("DAUS").Total = xconceptos("DIASF").Total + xconceptos("DIASO").Total + xconceptos("DIASP").Total + xconceptos("DIASR").Total + xconceptos("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-leave days (type 'C' rows in gdtAUSENTISMOSc) into DIASC using the absence
    ''' window. It applies no payroll-type cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DIASC").Capturado Then
                xconceptos("DIASC").Total = xconceptos("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    xcondicion = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='C')"

                    xDato = gdtAUSENTISMOSc.Select(xcondicion).Length
                    ' Only Total is written; Cap1 keeps its prior value. This differs from the
                    ' gdtFALTAS-based calculators, which set both fields.
                    xconceptos("DIASC").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days (type 'D' rows in gdtAUSENTISMOSc) into DDESC using the absence window. It
    ''' applies no cap and writes only Total, so Cap1 is left as it was.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DDESC").Capturado Then
                xconceptos("DDESC").Total = xconceptos("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    xcondicion = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='D')"

                    xDato = gdtAUSENTISMOSc.Select(xcondicion).Length
                    xconceptos("DDESC").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days tied to vacations (type 'X' rows in gdtAUSENTISMOSc) into DIASX. It uses
    ''' the absence window and the same Total-only, uncapped handling as DIASC and DDESC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xperiodo As CLS_PERIODO = mPERIODO
            Dim xDato As Integer = 0

            If xconceptos("DIASX").Capturado Then
                xconceptos("DIASX").Total = xconceptos("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim xcondicion As String
                    Dim xFechaI As DateTime
                    Dim xFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        xFechaI = xperiodo.FechaCorteInicial
                        xFechaF = xperiodo.FechaCorteFinal
                    Else
                        xFechaI = xperiodo.FechaInicial
                        xFechaF = xperiodo.FechaFinal
                    End If
                    If (xTRABAJADOR.FechaUltimoMov >= xFechaI And xTRABAJADOR.FechaUltimoMov <= xFechaF) Then
                        xFechaI = xTRABAJADOR.FechaUltimoMov
                    End If

                    xcondicion = "(cve146='" & xTRABAJADOR.Clave.Trim & "') and (fha194>='" &
                                  Format(xFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaF, "dd/MM/yyyy") &
                                 "') and (tipo ='X')"

                    xDato = gdtAUSENTISMOSc.Select(xcondicion).Length
                    ' Cap1 is not updated here, so a later read of DIASX Cap1 returns whatever
                    ' value it held before this calculation.
                    xconceptos("DIASX").Total = xDato
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

End Class
