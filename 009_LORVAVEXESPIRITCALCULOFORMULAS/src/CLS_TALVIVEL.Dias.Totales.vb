' Computes day-count concepts for one worker and pay period, writing every result into the shared
' concept collection by code instead of returning it. Most counters share one shape: a captured
' value is copied to Total; otherwise, only when PagoVigencia is "NO", a date window is chosen,
' its start moved to the worker's last movement date if that falls inside, and matching rows of a
' global DataTable are counted by worker key, date and a tipo letter. Aggregating methods then
' read those totals: DAUS sums absence concepts, DNOM derives payable days from DiasTrabajados,
' SEPD, vacation and absence totals, and the concept-49 method splits an amount against a
' minimum-wage limit. Counters must therefore run before DAUS and DNOM, and DNOM before concept
' 49, while DVAC is written by two methods and the later call wins. Every method shows exceptions
' in a message box and swallows them, so the collection can be left partly updated.
Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO
    ''' <summary>
    ''' Counts incapacity rows of tipo 'T' in the pay window and stores the count in both Cap1 and
    ''' Total of DIAST; the function sets no return value, so callers see only its effect on
    ''' mCONCEPTOS.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            ' A captured concept is taken as entered: Cap1 becomes Total and no rows are counted,
            ' so a manual value overrides the table lookup.
            If lCONCEPTOS.Item("DIAST").Capturado Then
                lCONCEPTOS.Item("DIAST").Total = lCONCEPTOS.Item("DIAST").Cap1
            Else
                ' Counting runs only when PagoVigencia is exactly "NO"; with any other value, "SI"
                ' included, DIAST keeps whatever Total it held on entry.
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    Dim lSQL As String
                    Dim lFechaINICIAL, lFechaFINAL As Date
                    ' Mode "A" counts against the period's cut-off dates; any other value, empty
                    ' included, uses the period's own start and end dates. Incapacities follow
                    ' TipoCorteIncapacidades, while the absence counters follow
                    ' TipoCorteAusentismo.
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                        lFechaINICIAL = lPERIODO.FechaCorteInicial
                        lFechaFINAL = lPERIODO.FechaCorteFinal
                    Else
                        lFechaINICIAL = lPERIODO.FechaInicial
                        lFechaFINAL = lPERIODO.FechaFinal
                    End If

                    ' When the worker's last movement date falls inside the window, counting
                    ' starts there. Example: window 01/03 to 15/03 with FechaUltimoMov 10/03
                    ' counts only rows dated 10/03 through 15/03; a movement date outside the
                    ' window leaves it unchanged.
                    If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov
                    ' Builds a DataTable filter expression; single quotes in the worker key are
                    ' doubled so the literal stays intact, both bounds are inclusive, and dates
                    ' are written as dd/MM/yyyy text.
                    lSQL = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(lFechaINICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFINAL, "dd/MM/yyyy") & "') and (tipo ='T')"
                    ' Each matching row counts as one day, so the result is a row count rather
                    ' than a sum of any column; two rows on the same date count twice.
                    lDias = gdtINCAPACIDADES.Select(lSQL).Length
                    ' Payroll type key "1" caps the count at 6. Example: 9 matching rows gives 6
                    ' for type "1" and 9 for any other type.
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6

                    ' Writing Cap1 as well as Total lets c_DAUS_DiasDeAusentismos, which sums Cap1
                    ' separately from Total, see the computed count.
                    lCONCEPTOS.Item("DIAST").Cap1 = lDias
                    lCONCEPTOS.Item("DIAST").Total = lDias
                End If
            End If
        Catch ex As Exception
            ' The exception is displayed and swallowed; the method returns normally and DIAST may
            ' hold Cap1 without a matching Total.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same shape as the DIAST counter, but over gdtFALTAS with tipo 'O' into DIASO, using the
    ''' absenteeism cut-off mode.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lCONCEPTOS.Item("DIASO").Capturado Then
                lCONCEPTOS.Item("DIASO").Total = lCONCEPTOS.Item("DIASO").Cap1
            Else
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    Dim lSQL As String
                    Dim lFechaINICIAL, lFechaFINAL As Date
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaINICIAL = lPERIODO.FechaCorteInicial
                        lFechaFINAL = lPERIODO.FechaCorteFinal
                    Else
                        lFechaINICIAL = lPERIODO.FechaInicial
                        lFechaFINAL = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov
                    ' The absence table keys worker and date by columns cve146 and fha194; only
                    ' the tipo letter differs between the DIASO, DIASP, DIASR and DIASS counters.
                    lSQL = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFINAL, "dd/MM/yyyy") & "') and (tipo ='O')"
                    lDias = gdtFALTAS.Select(lSQL).Length
                    ' Each absence concept is capped on its own, so for type "1" their later sum
                    ' in DAUS can exceed 6.
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6

                    lCONCEPTOS.Item("DIASO").Cap1 = lDias
                    lCONCEPTOS.Item("DIASO").Total = lDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'P' rows from gdtFALTAS into both Cap1 and Total of DIASP, under the same
    ''' captured, PagoVigencia and window rules as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lCONCEPTOS.Item("DIASP").Capturado Then
                lCONCEPTOS.Item("DIASP").Total = lCONCEPTOS.Item("DIASP").Cap1
            Else
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    Dim lSQL As String
                    Dim lFechaINICIAL, lFechaFINAL As Date
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaINICIAL = lPERIODO.FechaCorteInicial
                        lFechaFINAL = lPERIODO.FechaCorteFinal
                    Else
                        lFechaINICIAL = lPERIODO.FechaInicial
                        lFechaFINAL = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov
                    lSQL = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFINAL, "dd/MM/yyyy") & "') and (tipo ='P')"
                    lDias = gdtFALTAS.Select(lSQL).Length
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6

                    lCONCEPTOS.Item("DIASP").Cap1 = lDias
                    lCONCEPTOS.Item("DIASP").Total = lDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'R' rows from gdtFALTAS into both Cap1 and Total of DIASR, with the same rules
    ''' and 6-day cap as the other absence counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lCONCEPTOS.Item("DIASR").Capturado Then
                lCONCEPTOS.Item("DIASR").Total = lCONCEPTOS.Item("DIASR").Cap1
            Else
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    Dim lSQL As String
                    Dim lFechaINICIAL, lFechaFINAL As Date
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaINICIAL = lPERIODO.FechaCorteInicial
                        lFechaFINAL = lPERIODO.FechaCorteFinal
                    Else
                        lFechaINICIAL = lPERIODO.FechaInicial
                        lFechaFINAL = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov
                    lSQL = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFINAL, "dd/MM/yyyy") & "') and (tipo ='R')"
                    lDias = gdtFALTAS.Select(lSQL).Length
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6

                    lCONCEPTOS.Item("DIASR").Cap1 = lDias
                    lCONCEPTOS.Item("DIASR").Total = lDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'S' rows from gdtFALTAS into both Cap1 and Total of DIASS, with the same rules
    ''' and 6-day cap as the other absence counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lCONCEPTOS.Item("DIASS").Capturado Then
                lCONCEPTOS.Item("DIASS").Total = lCONCEPTOS.Item("DIASS").Cap1
            Else
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    Dim lSQL As String
                    Dim lFechaINICIAL, lFechaFINAL As Date
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaINICIAL = lPERIODO.FechaCorteInicial
                        lFechaFINAL = lPERIODO.FechaCorteFinal
                    Else
                        lFechaINICIAL = lPERIODO.FechaInicial
                        lFechaFINAL = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov
                    lSQL = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFINAL, "dd/MM/yyyy") & "') and (tipo ='S')"
                    lDias = gdtFALTAS.Select(lSQL).Length
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6

                    lCONCEPTOS.Item("DIASS").Cap1 = lDias
                    lCONCEPTOS.Item("DIASS").Total = lDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS; it has no Capturado check, so an
    ''' entered DAUS is overwritten whenever PagoVigencia is "NO", and it reads only the five
    ''' totals, so they must be computed first.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lFechaINICIAL, lFechaFINAL As Date
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaINICIAL = lPERIODO.FechaCorteInicial
                    lFechaFINAL = lPERIODO.FechaCorteFinal
                Else
                    lFechaINICIAL = lPERIODO.FechaInicial
                    lFechaFINAL = lPERIODO.FechaFinal
                End If

                If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov

                ' Cap1 and Total are summed independently. Example: DIASF 1, DIASO 0, DIASP 2,
                ' DIASR 3, DIASS 0 gives DAUS 6 in both fields when each concept's Cap1 equals its
                ' Total.
                lCONCEPTOS.Item("DAUS").Cap1 = lCONCEPTOS.Item("DIASF").Cap1 + lCONCEPTOS.Item("DIASO").Cap1 + lCONCEPTOS.Item("DIASP").Cap1 + lCONCEPTOS.Item("DIASR").Cap1 + lCONCEPTOS.Item("DIASS").Cap1
                lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'C' rows from gdtAUSENTISMOSc into DIASC; unlike the absence counters it writes
    ''' only Total, not Cap1, and applies no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lCONCEPTOS.Item("DIASC").Capturado Then
                lCONCEPTOS.Item("DIASC").Total = lCONCEPTOS.Item("DIASC").Cap1
            Else
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    Dim lSQL As String
                    Dim lFechaINICIAL, lFechaFINAL As Date
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaINICIAL = lPERIODO.FechaCorteInicial
                        lFechaFINAL = lPERIODO.FechaCorteFinal
                    Else
                        lFechaINICIAL = lPERIODO.FechaInicial
                        lFechaFINAL = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov
                    lSQL = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' DIASC, DDESC, DIASX and DVAC are counted from gdtAUSENTISMOSc rather than
                    ' gdtFALTAS, with the same column names in the filter.
                    lDias = gdtAUSENTISMOSc.Select(lSQL).Length

                    ' Cap1 is left as it was, so a later Capturado path reads an older value;
                    ' c_DNOM_DiasDeNomina subtracts DIASC.Total from payable days.
                    lCONCEPTOS.Item("DIASC").Total = lDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'D' rows from gdtAUSENTISMOSc into DDESC.Total only, with the same rules as
    ''' DIASC and no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lCONCEPTOS.Item("DDESC").Capturado Then
                lCONCEPTOS.Item("DDESC").Total = lCONCEPTOS.Item("DDESC").Cap1
            Else
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    Dim lSQL As String
                    Dim lFechaINICIAL, lFechaFINAL As Date
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaINICIAL = lPERIODO.FechaCorteInicial
                        lFechaFINAL = lPERIODO.FechaCorteFinal
                    Else
                        lFechaINICIAL = lPERIODO.FechaInicial
                        lFechaFINAL = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov
                    lSQL = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFINAL, "dd/MM/yyyy") & "') and (tipo ='D')"
                    lDias = gdtAUSENTISMOSc.Select(lSQL).Length

                    lCONCEPTOS.Item("DDESC").Total = lDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'X' rows from gdtAUSENTISMOSc into DIASX.Total only, with the same rules as
    ''' DIASC and no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lCONCEPTOS.Item("DIASX").Capturado Then
                lCONCEPTOS.Item("DIASX").Total = lCONCEPTOS.Item("DIASX").Cap1
            Else
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    Dim lSQL As String
                    Dim lFechaINICIAL, lFechaFINAL As Date
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaINICIAL = lPERIODO.FechaCorteInicial
                        lFechaFINAL = lPERIODO.FechaCorteFinal
                    Else
                        lFechaINICIAL = lPERIODO.FechaInicial
                        lFechaFINAL = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov
                    lSQL = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                    lDias = gdtAUSENTISMOSc.Select(lSQL).Length

                    lCONCEPTOS.Item("DIASX").Total = lDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'V' rows into DVAC.Total with neither a Capturado check nor a PagoVigencia gate,
    ''' so it always overwrites DVAC.Total, including a value set by c_DIAS_DiasVacaciones; the
    ''' later of the two calls decides DVAC.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0
            Dim lSQL As String
            Dim lFechaINICIAL, lFechaFINAL As Date
            ' The vacation window follows its own mode, TipoCorteVacaciones, independent of the
            ' absence and incapacity modes.
            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteVacaciones = "A" Then
                lFechaINICIAL = lPERIODO.FechaCorteInicial
                lFechaFINAL = lPERIODO.FechaCorteFinal
            Else
                lFechaINICIAL = lPERIODO.FechaInicial
                lFechaFINAL = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFechaINICIAL And lTRABAJADOR.FechaUltimoMov <= lFechaFINAL Then lFechaINICIAL = lTRABAJADOR.FechaUltimoMov
            lSQL = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFINAL, "dd/MM/yyyy") & "') and (tipo ='V')"
            lDias = gdtAUSENTISMOSc.Select(lSQL).Length

            lCONCEPTOS.Item("DVAC").Total = lDias
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payable days DNOM, and in the "NO" case DVIG, from DiasTrabajados, SEPD, vacation
    ''' and absence totals, so every concept it reads must already be computed. A captured DNOM is
    ''' copied into both DNOM and DVIG unchanged.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDiasVacaciones As Double = 0
        Dim lDiasFaltas As Double = 0
        Dim lDiasTrabajados As Double = 0
        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("DNOM").Capturado Then
                lCONCEPTOS.Item("DNOM").Total = lCONCEPTOS.Item("DNOM").Cap1
                lCONCEPTOS.Item("DVIG").Total = lCONCEPTOS.Item("DNOM").Cap1
            Else
                ' Here lDiasVacaciones and lDiasFaltas are still 0, so DNOM is DiasTrabajados
                ' minus DVAC plus SEPD. Example: DiasTrabajados 15, DVAC 3, SEPD 1 gives 13. DVIG
                ' is not touched in this branch.
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "SI" Then
                    lCONCEPTOS.Item("DNOM").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS.Item("DVAC").Total
                    lDiasTrabajados = lCONCEPTOS.Item("DNOM").Total
                    lCONCEPTOS.Item("DNOM").Total = lDiasTrabajados - (lDiasVacaciones + lDiasFaltas) + lCONCEPTOS.Item("SEPD").Total
                Else
                    ' The cap tests DVIG's Total as it stands on entry, since DVIG is reassigned
                    ' only further down; type "1" with DVIG above 6 makes the base 6 plus SEPD
                    ' regardless of DiasTrabajados.
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCONCEPTOS.Item("DVIG").Total > 6 Then
                        lDiasTrabajados = 6 + lCONCEPTOS.Item("SEPD").Total
                    Else
                        lDiasTrabajados = lTRABAJADOR.DiasTrabajados + lCONCEPTOS.Item("SEPD").Total
                    End If

                    ' DIASC is grouped with vacation days, so both reduce DNOM.
                    lDiasVacaciones = lCONCEPTOS.Item("DVAC").Total + lCONCEPTOS.Item("DIASC").Total

                    lDiasFaltas = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DINCAP").Total + lCONCEPTOS.Item("DIASM").Total + lCONCEPTOS.Item("DIAST").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total

                    ' Only vacation and DIASC days are subtracted; absence concepts such as DIASF
                    ' or DIAST do not lower DNOM. Example: type "1", DVIG 7, SEPD 0, DVAC 2, DIASC
                    ' 1 gives 6 minus 3, so DNOM 3.
                    lCONCEPTOS.Item("DNOM").Total = lDiasTrabajados - lDiasVacaciones

                    ' The cap is applied again after subtraction because SEPD can lift the base
                    ' above 6: base 6 plus SEPD 2 with no vacation gives 8, capped to 6.
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCONCEPTOS.Item("DNOM").Total > 6 Then
                        lCONCEPTOS.Item("DNOM").Total = 6
                    End If
                    ' Clamped at zero so vacation days larger than the base never yield negative
                    ' payable days.
                    If lCONCEPTOS.Item("DNOM").Total < 0 Then lCONCEPTOS.Item("DNOM").Total = 0

                    ' Copying each absence Total into Cap1 keeps the two fields equal after this
                    ' step, which the Cap1-based DAUS sum below relies on.
                    lCONCEPTOS.Item("DIASF").Cap1 = lCONCEPTOS.Item("DIASF").Total
                    lCONCEPTOS.Item("DINCAP").Cap1 = lCONCEPTOS.Item("DINCAP").Total
                    lCONCEPTOS.Item("DIASM").Cap1 = lCONCEPTOS.Item("DIASM").Total
                    lCONCEPTOS.Item("DIAST").Cap1 = lCONCEPTOS.Item("DIAST").Total
                    lCONCEPTOS.Item("DIASO").Cap1 = lCONCEPTOS.Item("DIASO").Total
                    lCONCEPTOS.Item("DIASP").Cap1 = lCONCEPTOS.Item("DIASP").Total
                    lCONCEPTOS.Item("DIASR").Cap1 = lCONCEPTOS.Item("DIASR").Total
                    lCONCEPTOS.Item("DIASS").Cap1 = lCONCEPTOS.Item("DIASS").Total

                    ' DAUS.Cap1 covers five absence concepts, but DAUS.Total is recomputed below
                    ' over eight, adding DINCAP, DIASM and DIAST, so the five-concept Total
                    ' written on the next line does not survive.
                    lCONCEPTOS.Item("DAUS").Cap1 = lCONCEPTOS.Item("DIASF").Cap1 + lCONCEPTOS.Item("DIASO").Cap1 + lCONCEPTOS.Item("DIASP").Cap1 + lCONCEPTOS.Item("DIASR").Cap1 + lCONCEPTOS.Item("DIASS").Cap1
                    lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total

                    ' This branch runs for any PagoVigencia other than "SI", so DVIG follows DNOM
                    ' only when the value is exactly "NO".
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then lCONCEPTOS.Item("DVIG").Total = lCONCEPTOS.Item("DNOM").Total

                    lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DINCAP").Total + lCONCEPTOS.Item("DIASM").Total + lCONCEPTOS.Item("DIAST").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total
                End If

                ' The final clamp also covers the "SI" branch, where DiasTrabajados minus DVAC can
                ' go negative.
                If lCONCEPTOS.Item("DNOM").Total < 0 Then lCONCEPTOS.Item("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' The worker key in the message identifies whose calculation failed; the exception is
            ' not rethrown.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & lTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Accumulates the configured concepts into concept 49 and splits it into exempt and taxable
    ''' parts against a limit of the minimum wage times payable days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lEX49 As Double
            Dim lConcepto As Object
            Dim lLIM49 As Double
            Dim lTotal As Integer

            ' Reads DNOM plus DPEND, so it must run after c_DNOM_DiasDeNomina; lTotal is Integer,
            ' so the day sum becomes a whole number before multiplying.
            lTotal = lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total

            ' Obtener el limite de exencion
            lLIM49 = CDbl(GetSalarioMinimo_(lTRABAJADOR, lPERIODO)) * lTotal
            ' Decimal.Truncate drops the fractional part of the limit: 100.5 times 7 gives 703.5,
            ' stored as 703.
            lLIM49 = Decimal.Truncate(lLIM49)
            For Each lConcepto In LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosPrevisionSocial
                ' The += adds onto whatever Total concept 49 held on entry, so a second call in
                ' the same run adds the listed concepts again.
                lCONCEPTOS.Item("49").Total += lCONCEPTOS.Item(lConcepto).Total
            Next
            ' The exempt part is the smaller of the total and the limit. Example: total 900 with
            ' limit 703 gives EX49 703.
            lEX49 = IIf(lCONCEPTOS.Item("49").Total <= lLIM49, lCONCEPTOS.Item("49").Total, lLIM49)
            lCONCEPTOS.Item("EX49").Total = lEX49
            ' EXEN and PGR1 are running totals across concepts, incremented rather than set; in
            ' the example 703 is added to EXEN and 197 to PGR1.
            lCONCEPTOS.Item("EXEN").Total += lCONCEPTOS.Item("EX49").Total
            lCONCEPTOS.Item("PGR1").Total += lCONCEPTOS.Item("49").Total - lCONCEPTOS.Item("EX49").Total
            lCONCEPTOS.Item("49").Exento = lEX49
            ' Gravado equals the same excess added to PGR1, so Exento plus Gravado equals concept
            ' 49's Total.
            lCONCEPTOS.Item("49").Gravado = lCONCEPTOS.Item("49").Total - lCONCEPTOS.Item("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function

    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lDiasVacaciones As Integer
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured DVAC with Cap1 of 0 leaves Total untouched rather than zeroing it.
            If lCONCEPTOS.Item("DVAC").Capturado Then
                If lCONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    lCONCEPTOS.Item("DVAC").Total = lCONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                ' Zero or negative DiasVacaciones also leaves DVAC.Total as it was;
                ' c_DVAC_DiasDeVacaciones writes the same Total unconditionally, so call order
                ' decides which value survives.
                lDiasVacaciones = lTRABAJADOR.DiasVacaciones
                If lDiasVacaciones > 0 Then
                    lCONCEPTOS.Item("DVAC").Total = lDiasVacaciones
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try
    End Function

End Class
