' Computes a worker's day counts for absence-related payroll concepts in one period. It counts
' matching rows in shared in-memory tables and writes each count into an entry of the concept
' collection passed in. Most methods follow one path: keep a manually captured value, pick a date
' window from the period using a cut setting in gPARAMS02, move the window start to the worker's
' last movement date when that date falls inside it, then count rows with DataTable.Select.
' gPARAMS02 and the global tables must be loaded first. c_DAUS_DiasDeAusentismos only adds up
' entries that other methods fill, so it has to run after them. No function sets a return value,
' and any exception is shown in a message box labelled with the method name instead of being
' rethrown.
Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rows of tipo 'PP' for the worker in gdtAUSENTISMOSc. Unlike most methods here, it
    ''' does not check gPARAMS02.PagoVigencia and applies no six-row limit, so it recalculates DPXP
    ''' on every call unless the entry is captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date
            ' A captured entry takes its entered Cap1 as the total and skips the table count
            ' entirely, so a manual value always overrides the computed one.
            If rCONCEPTOS("DPXP").Capturado Then
                rCONCEPTOS("DPXP").Total = rCONCEPTOS("DPXP").Cap1
                Exit Function
            End If
            ' TipoCorteAusentismo = "A" selects the period's cut dates. Any other value falls back
            ' to the period's own start and end dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                f_inicial = rPERIODO.FechaCorteInicial
                f_final = rPERIODO.FechaCorteFinal
            Else
                f_inicial = rPERIODO.FechaInicial
                f_final = rPERIODO.FechaFinal
            End If
            ' When the last movement date lies inside the window, both ends inclusive, counting
            ' starts there instead. For a window of 01/03 to 15/03 and FechaUltimoMov 10/03, the
            ' window becomes 10/03 to 15/03 and rows dated 01/03 to 09/03 drop out. A last
            ' movement of 20/03 leaves the window unchanged.
            If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                f_inicial = rTRABAJADOR.FechaUltimoMov
            End If
            ' Single quotes in the worker key are doubled so the key stays inside its quoted
            ' literal in the filter expression. Dates are written as dd/MM/yyyy text, and both
            ' bounds are inclusive.
            SQL = "(cve146='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                  "(fha194>='" & Format(f_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                  "(tipo ='PP')"
            ' Select returns the matching rows as an array, and its Length is the count. When
            ' nothing matches, 0 is written.
            r_numero_mov = gdtAUSENTISMOSc.Select(SQL).Length
            rCONCEPTOS("DPXP").Cap1 = r_numero_mov
            rCONCEPTOS("DPXP").Total = r_numero_mov 'Total

        Catch ex As Exception
            ' After the message the function simply returns, and any field already assigned before
            ' the failure keeps that value.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtINCAPACIDADES rows of tipo 'I' and clasificacion 'E' for the worker. The three
    ''' incapacity methods differ only in that letter and the concept key. Their window follows
    ''' TipoCorteIncapacidades, not TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DINCAP").Capturado Then
                rCONCEPTOS("DINCAP").Total = rCONCEPTOS("DINCAP").Cap1
                Exit Function
            End If

            ' Work is done only when PagoVigencia is exactly "NO". For any other value, DINCAP's
            ' Cap1 and Total are left exactly as they were before the call.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                ' This table is filtered on CLAVE_TRABAJADOR and FECHA instead of the
                ' cve146/fha194 columns used by the absence tables.
                SQL = "(CLAVE_TRABAJADOR='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(FECHA>='" & Format(f_inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='I') and (clasificacion = 'E')"
                r_numero_mov = gdtINCAPACIDADES.Select(SQL).Length
                ' For ClaveTipoNomina "1" (after trimming), the count is limited to 6: 8 matching
                ' rows become 6, while 4 stay 4. Other payroll types keep the full count.
                If rTRABAJADOR.ClaveTipoNomina.Trim = "1" And r_numero_mov > 6 Then r_numero_mov = 6
                ' Both fields receive the limited count, so neither one ever shows the raw row
                ' count when the limit applies.
                rCONCEPTOS("DINCAP").Cap1 = r_numero_mov
                rCONCEPTOS("DINCAP").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as c_DINCAP_DiasIncapacidadEG but counts clasificacion 'M' into
    ''' DIASM, with the same six-row limit for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DIASM").Capturado Then
                rCONCEPTOS("DIASM").Total = rCONCEPTOS("DIASM").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                SQL = "(CLAVE_TRABAJADOR='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(FECHA>='" & Format(f_inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='I') and (clasificacion = 'M')"
                r_numero_mov = gdtINCAPACIDADES.Select(SQL).Length
                ' Example: a type "1" worker with 7 matching rows gets 6 stored in both Cap1 and
                ' Total.
                If rTRABAJADOR.ClaveTipoNomina.Trim = "1" And r_numero_mov > 6 Then r_numero_mov = 6
                rCONCEPTOS("DIASM").Cap1 = r_numero_mov
                rCONCEPTOS("DIASM").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps with clasificacion 'T' feeding DIAST, reading the same
    ''' gdtINCAPACIDADES table as the two methods above.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DIAST").Capturado Then
                rCONCEPTOS("DIAST").Total = rCONCEPTOS("DIAST").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                SQL = "(CLAVE_TRABAJADOR='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(FECHA>='" & Format(f_inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='I') and (clasificacion = 'T')"
                ' Rows whose clasificacion is anything other than 'E', 'M' or 'T' are not counted
                ' by any of the three incapacity methods.
                r_numero_mov = gdtINCAPACIDADES.Select(SQL).Length
                If rTRABAJADOR.ClaveTipoNomina.Trim = "1" And r_numero_mov > 6 Then r_numero_mov = 6
                rCONCEPTOS("DIAST").Cap1 = r_numero_mov
                rCONCEPTOS("DIAST").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'O' into DIASO. This method and the three after it share one
    ''' body and differ only in the tipo letter and concept key. Their values are later summed by
    ''' c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DIASO").Capturado Then
                rCONCEPTOS("DIASO").Total = rCONCEPTOS("DIASO").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Unlike the incapacity methods, the window here follows TipoCorteAusentismo.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                SQL = "(cve146='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(fha194>='" & Format(f_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='O')"
                ' gdtFALTAS is filtered with the same cve146/fha194 column names as
                ' gdtAUSENTISMOSc.
                r_numero_mov = gdtFALTAS.Select(SQL).Length
                If rTRABAJADOR.ClaveTipoNomina.Trim = "1" And r_numero_mov > 6 Then r_numero_mov = 6
                rCONCEPTOS("DIASO").Cap1 = r_numero_mov
                rCONCEPTOS("DIASO").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'P' into DIASP, capped at 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DIASP").Capturado Then
                rCONCEPTOS("DIASP").Total = rCONCEPTOS("DIASP").Cap1
                Exit Function
            End If
            ' With PagoVigencia other than "NO", DIASP is not updated here.
            ' c_DAUS_DiasDeAusentismos also skips its sum in that case, so the two stay in step.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                SQL = "(cve146='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(fha194>='" & Format(f_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='P')"
                r_numero_mov = gdtFALTAS.Select(SQL).Length
                If rTRABAJADOR.ClaveTipoNomina.Trim = "1" And r_numero_mov > 6 Then r_numero_mov = 6
                rCONCEPTOS("DIASP").Cap1 = r_numero_mov
                rCONCEPTOS("DIASP").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'R' into DIASR, using the same window and limit rules as the
    ''' neighbouring methods.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DIASR").Capturado Then
                rCONCEPTOS("DIASR").Total = rCONCEPTOS("DIASR").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                SQL = "(cve146='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(fha194>='" & Format(f_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='R')"
                ' When the worker has no row of this tipo in the window, 0 is written to Cap1 and
                ' Total, replacing any earlier value.
                r_numero_mov = gdtFALTAS.Select(SQL).Length
                If rTRABAJADOR.ClaveTipoNomina.Trim = "1" And r_numero_mov > 6 Then r_numero_mov = 6
                rCONCEPTOS("DIASR").Cap1 = r_numero_mov
                rCONCEPTOS("DIASR").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'S' into DIASS, the last of the five entries added up by
    ''' c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DIASS").Capturado Then
                rCONCEPTOS("DIASS").Total = rCONCEPTOS("DIASS").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                SQL = "(cve146='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(fha194>='" & Format(f_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='S')"
                r_numero_mov = gdtFALTAS.Select(SQL).Length
                ' The limit applies to each concept separately, so a type "1" worker can reach 6
                ' here and 6 in each sibling entry at the same time.
                If rTRABAJADOR.ClaveTipoNomina.Trim = "1" And r_numero_mov > 6 Then r_numero_mov = 6
                rCONCEPTOS("DIASS").Cap1 = r_numero_mov
                rCONCEPTOS("DIASS").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds up existing entries instead of counting rows, so DIASF, DIASO, DIASP, DIASR and DIASS
    ''' must already hold this period's values. It has no Capturado check and always overwrites DAUS
    ''' when PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim f_inicial As Date
            Dim f_final As Date

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately, and the sum itself is not limited. For
                ' example, entries of 6, 0, 6, 1 and 0 give 13 even for a type "1" worker.
                rCONCEPTOS("DAUS").Cap1 = rCONCEPTOS("DIASF").Cap1 + rCONCEPTOS("DIASO").Cap1 + rCONCEPTOS("DIASP").Cap1 + rCONCEPTOS("DIASR").Cap1 + rCONCEPTOS("DIASS").Cap1
                ' For entries computed by the methods above, Total equals Cap1. Captured entries
                ' also copy Cap1 into Total, so in those cases both sums agree.
                rCONCEPTOS("DAUS").Total = rCONCEPTOS("DIASF").Total + rCONCEPTOS("DIASO").Total + rCONCEPTOS("DIASP").Total + rCONCEPTOS("DIASR").Total + rCONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'C' and applies no six-row limit. Only Total is written,
    ''' so Cap1 keeps whatever it held before.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DIASC").Capturado Then
                rCONCEPTOS("DIASC").Total = rCONCEPTOS("DIASC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                SQL = "(cve146='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(fha194>='" & Format(f_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='C')"
                r_numero_mov = gdtAUSENTISMOSc.Select(SQL).Length
                rCONCEPTOS("DIASC").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'D' into DDESC.Total only, with the shared window rules
    ''' and no limit. A captured entry takes its Cap1 as Total instead.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DDESC").Capturado Then
                rCONCEPTOS("DDESC").Total = rCONCEPTOS("DDESC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                SQL = "(cve146='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(fha194>='" & Format(f_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='D')"
                r_numero_mov = gdtAUSENTISMOSc.Select(SQL).Length
                rCONCEPTOS("DDESC").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'X' into DIASX.Total only, following the same steps as
    ''' the 'C' and 'D' counts.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_numero_mov As Int32 = 0
            Dim SQL As String
            Dim f_inicial As Date
            Dim f_final As Date

            If rCONCEPTOS("DIASX").Capturado Then
                rCONCEPTOS("DIASX").Total = rCONCEPTOS("DIASX").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    f_inicial = rPERIODO.FechaCorteInicial
                    f_final = rPERIODO.FechaCorteFinal
                Else
                    f_inicial = rPERIODO.FechaInicial
                    f_final = rPERIODO.FechaFinal
                End If
                If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                    f_inicial = rTRABAJADOR.FechaUltimoMov
                End If
                SQL = "(cve146='" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(fha194>='" & Format(f_inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(f_final, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='X')"
                r_numero_mov = gdtAUSENTISMOSc.Select(SQL).Length
                rCONCEPTOS("DIASX").Total = r_numero_mov 'Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combines two vacation counts: dated rows inside the window from gdtVACACIONES, and every row
    ''' for the worker in gdtVACACIONESANTI regardless of date. There is no Capturado shortcut and
    ''' no PagoVigencia check, so DVAC is recomputed on every call.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim rCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim rPERIODO As CLS_PERIODO = mPERIODO
            Dim r_num_vacac As Integer = 0
            Dim r_num_vacac_anti As Integer = 0
            Dim SQL As String
            Dim SQL_ANTI As String

            Dim f_inicial As Date
            Dim f_final As Date

            ' The window follows TipoCorteVacaciones, a cut setting separate from the absence and
            ' incapacity ones.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                f_inicial = rPERIODO.FechaCorteInicial
                f_final = rPERIODO.FechaCorteFinal
            Else
                f_inicial = rPERIODO.FechaInicial
                f_final = rPERIODO.FechaFinal
            End If
            If rTRABAJADOR.FechaUltimoMov >= f_inicial And rTRABAJADOR.FechaUltimoMov <= f_final Then
                f_inicial = rTRABAJADOR.FechaUltimoMov
            End If
            ' Vacation rows are matched on CLAVE_AUSENTISMO 'V' instead of a tipo column, with the
            ' same inclusive date bounds.
            SQL = "(CLAVE_TRABAJADOR = '" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(f_inicial, "dd/MM/yyyy") & "' and fecha <='" & Format(f_final, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            r_num_vacac = gdtVACACIONES.Select(SQL).Length
            ' This filter has no date condition, so every 'V' row for the worker in
            ' gdtVACACIONESANTI counts, whatever the period window.
            SQL_ANTI = "(CLAVE_TRABAJADOR = '" & rTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (CLAVE_AUSENTISMO ='V')"
            r_num_vacac_anti = gdtVACACIONESANTI.Select(SQL_ANTI).Length
            ' Cap1 and Cap2 keep the two counts apart, and Total adds them. Three dated rows plus
            ' two rows from the second table give Cap1 = 3, Cap2 = 2 and Total = 5.
            rCONCEPTOS("DVAC").Cap1 = r_num_vacac
            rCONCEPTOS("DVAC").Cap2 = r_num_vacac_anti
            rCONCEPTOS("DVAC").Total = r_num_vacac + r_num_vacac_anti 'Total
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function
End Class
