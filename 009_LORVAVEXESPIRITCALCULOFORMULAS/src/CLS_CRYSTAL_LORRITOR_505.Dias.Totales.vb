' Computes day-count payroll concepts for one worker and period and writes each result into the
' shared concepts collection instead of returning it. Most counters follow one pattern. A captured
' value wins; otherwise the code counts matching rows in a global table (incapacities, absences,
' paid absences or vacations) between the period dates or the cutoff dates. The window starts no
' earlier than the worker's last movement date when that date falls inside it. c_DNOM_DiasDeNomina
' then combines those totals with worked days to get payroll days, and c_49_PREVISION_SOCIAL_ adds
' up listed perceptions and caps the exempt part at days times a daily reference value, so the
' counters must run before those two.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.MinetraLogic.CCO_DATAACCESS
Partial Public Class CLS_CRYSTAL_LORRITOR_505
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts incapacity rows of tipo "I" and clasificacion "T" in gdtINCAPACIDADES and stores the
    ''' count in both Cap1 and Total of DIAST. The function never assigns its own result, so callers
    ''' get nothing back.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCOUNT As Integer = 0
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO

            ' A captured concept keeps the value entered by hand: Total is copied from Cap1 and
            ' the table is never queried.
            If vCONCEPTOS("DIAST").Capturado Then
                vCONCEPTOS("DIAST").Total = vCONCEPTOS("DIAST").Cap1
                Exit Function
            End If
            ' When PagoVigencia is anything other than "NO", nothing is computed, so DIAST keeps
            ' whatever Total and Cap1 it already had.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vWHERE As String
                Dim vFECHAINICIAL As Date
                Dim vFECHAFINAL As Date
                ' TipoCorteIncapacidades "A" selects the period's cutoff dates; any other value
                ' uses the period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    vFECHAINICIAL = vPERIODO.FechaCorteInicial
                    vFECHAFINAL = vPERIODO.FechaCorteFinal
                Else
                    vFECHAINICIAL = vPERIODO.FechaInicial
                    vFECHAFINAL = vPERIODO.FechaFinal
                End If
                ' When the last movement date lies inside the window, the start moves up to it.
                ' For example, a window from the 1st to the 15th with FechaUltimoMov on the 8th
                ' counts the 8th through the 15th. A date outside the window leaves it unchanged,
                ' and both bounds are inclusive.
                If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                    vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
                End If
                ' Builds a DataTable.Select filter from the trimmed worker key and the two dates
                ' written as dd/MM/yyyy literals, matched against the CLAVE_TRABAJADOR, FECHA,
                ' tipo and clasificacion columns.
                vWHERE = "(CLAVE_TRABAJADOR='" & vTRABAJADOR.Clave.Trim & "') and " & _
                         "(FECHA>='" & Format(vFECHAINICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFECHAFINAL, "dd/MM/yyyy") & "') and " & _
                         "(tipo ='I') and (clasificacion = 'T')"
                ' Each matching row adds one day; when no rows match, the count is 0.
                vCOUNT = gdtINCAPACIDADES.Select(vWHERE).Length

                ' When the period's Categoria starts with "S", the count is capped at 6, e.g. 8
                ' rows become 6.
                If Mid(vPERIODO.Categoria, 1, 1) = "S" And vCOUNT > 6 Then vCOUNT = 6
                ' When Categoria starts with "Q", the cap is 15, but only for workers with
                ' CategoriaFactor "C" while PagoConfianza is set; other Q workers keep the raw
                ' count. VB's And evaluates every operand here, with no short-circuit.
                If Mid(vPERIODO.Categoria, 1, 1) = "Q" And vTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vCOUNT > 15 Then vCOUNT = 15

                ' Cap1 gets the same count as Total, so the Cap1 sums built later in
                ' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina include the computed days.
                vCONCEPTOS("DIAST").Cap1 = vCOUNT
                vCONCEPTOS("DIAST").Total = vCOUNT

            End If
        Catch ex As Exception

            ' Errors are shown in a message box and swallowed, so the run continues with DIAST as
            ' it stood when the exception hit.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts solidarity-permission rows, tipo "O", in gdtFALTAS, matched on the cve146 key and the
    ''' fha194 date column. The count goes into both Cap1 and Total of DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCOUNT As Integer = 0
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO

            If vCONCEPTOS("DIASO").Capturado Then
                vCONCEPTOS("DIASO").Total = vCONCEPTOS("DIASO").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vWHERE As String
                Dim vFECHAINICIAL As Date
                Dim vFECHAFINAL As Date
                ' The absence counters take their window from TipoCorteAusentismo, whereas DIAST
                ' uses TipoCorteIncapacidades.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFECHAINICIAL = vPERIODO.FechaCorteInicial
                    vFECHAFINAL = vPERIODO.FechaCorteFinal
                Else
                    vFECHAINICIAL = vPERIODO.FechaInicial
                    vFECHAFINAL = vPERIODO.FechaFinal
                End If
                If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                    vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
                End If
                ' This filter has the same shape as DIAST's but uses the absence table's column
                ' names and has no clasificacion test.
                vWHERE = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(vFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='O')"
                vCOUNT = gdtFALTAS.Select(vWHERE).Length

                ' The 6-day cap here depends on the trimmed ClaveTipoNomina being "1", not on the
                ' period category as in DIAST.
                If vTRABAJADOR.ClaveTipoNomina.Trim = "1" And vCOUNT > 6 Then vCOUNT = 6

                vCONCEPTOS("DIASO").Cap1 = vCOUNT
                vCONCEPTOS("DIASO").Total = vCOUNT
            End If
        Catch ex As Exception

            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the same way as c_DIASO_DiasPermisoSolidario but for tipo "P" rows, feeding DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCOUNT As Integer = 0
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO

            If vCONCEPTOS("DIASP").Capturado Then
                vCONCEPTOS("DIASP").Total = vCONCEPTOS("DIASP").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vWHERE As String
                Dim vFECHAINICIAL As Date
                Dim vFECHAFINAL As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFECHAINICIAL = vPERIODO.FechaCorteInicial
                    vFECHAFINAL = vPERIODO.FechaCorteFinal
                Else
                    vFECHAINICIAL = vPERIODO.FechaInicial
                    vFECHAFINAL = vPERIODO.FechaFinal
                End If
                If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                    vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
                End If
                vWHERE = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(vFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='P')"
                vCOUNT = gdtFALTAS.Select(vWHERE).Length
                ' The cap applies only for payroll type "1": 7 rows give 6 there and stay 7 for
                ' any other type.
                If vTRABAJADOR.ClaveTipoNomina.Trim = "1" And vCOUNT > 6 Then vCOUNT = 6

                vCONCEPTOS("DIASP").Cap1 = vCOUNT
                vCONCEPTOS("DIASP").Total = vCOUNT
            End If
        Catch ex As Exception

            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo "R" rows of gdtFALTAS into DIASR, one day per row, with the same window and
    ''' payroll-type cap as the other absence counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCOUNT As Integer = 0
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO

            If vCONCEPTOS("DIASR").Capturado Then
                vCONCEPTOS("DIASR").Total = vCONCEPTOS("DIASR").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vWHERE As String
                Dim vFECHAINICIAL As Date
                Dim vFECHAFINAL As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFECHAINICIAL = vPERIODO.FechaCorteInicial
                    vFECHAFINAL = vPERIODO.FechaCorteFinal
                Else
                    vFECHAINICIAL = vPERIODO.FechaInicial
                    vFECHAFINAL = vPERIODO.FechaFinal
                End If
                If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                    vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
                End If
                vWHERE = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(vFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='R')"
                vCOUNT = gdtFALTAS.Select(vWHERE).Length
                If vTRABAJADOR.ClaveTipoNomina.Trim = "1" And vCOUNT > 6 Then vCOUNT = 6

                vCONCEPTOS("DIASR").Cap1 = vCOUNT
                vCONCEPTOS("DIASR").Total = vCOUNT
            End If
        Catch ex As Exception

            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo "S" rows into DIASS. The result is one of the five terms summed in
    ''' c_DAUS_DiasDeAusentismos and one of the eight in the absence sum of c_DNOM_DiasDeNomina.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCOUNT As Integer = 0
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO

            If vCONCEPTOS("DIASS").Capturado Then
                vCONCEPTOS("DIASS").Total = vCONCEPTOS("DIASS").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vWHERE As String
                Dim vFECHAINICIAL As Date
                Dim vFECHAFINAL As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFECHAINICIAL = vPERIODO.FechaCorteInicial
                    vFECHAFINAL = vPERIODO.FechaCorteFinal
                Else
                    vFECHAINICIAL = vPERIODO.FechaInicial
                    vFECHAFINAL = vPERIODO.FechaFinal
                End If
                If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                    vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
                End If
                ' Only the tipo letter separates this filter from those of DIASO, DIASP and DIASR,
                ' so a row is counted under exactly one of them.
                vWHERE = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(vFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='S')"
                vCOUNT = gdtFALTAS.Select(vWHERE).Length
                If vTRABAJADOR.ClaveTipoNomina.Trim = "1" And vCOUNT > 6 Then vCOUNT = 6

                vCONCEPTOS("DIASS").Cap1 = vCOUNT
                vCONCEPTOS("DIASS").Total = vCOUNT
            End If
        Catch ex As Exception

            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, adding Cap1
    ''' to Cap1 and Total to Total. Those counters must run first; DIASF is read here but not
    ''' computed in this class section.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO
            ' Runs only when PagoVigencia is "NO". There is no Capturado shortcut, so a captured
            ' DAUS is overwritten.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vFECHAINICIAL As Date
                Dim vFECHAFINAL As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFECHAINICIAL = vPERIODO.FechaCorteInicial
                    vFECHAFINAL = vPERIODO.FechaCorteFinal
                Else
                    vFECHAINICIAL = vPERIODO.FechaInicial
                    vFECHAFINAL = vPERIODO.FechaFinal
                End If
                If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                    vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
                End If
                ' For example, DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give DAUS 4. The
                ' non-"SI" branch of c_DNOM_DiasDeNomina later replaces DAUS with an eight-term
                ' sum that also includes DINCAP, DIASM and DIAST.
                vCONCEPTOS("DAUS").Cap1 = vCONCEPTOS("DIASF").Cap1 + vCONCEPTOS("DIASO").Cap1 + vCONCEPTOS("DIASP").Cap1 + vCONCEPTOS("DIASR").Cap1 + vCONCEPTOS("DIASS").Cap1
                vCONCEPTOS("DAUS").Total = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception

            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts paid-permission rows, tipo "C", in gdtAUSENTISMOSc rather than gdtFALTAS. It sets
    ''' only DIASC.Total and applies no cap, so Cap1 keeps its previous value.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCOUNT As Integer = 0
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO

            If vCONCEPTOS("DIASC").Capturado Then
                vCONCEPTOS("DIASC").Total = vCONCEPTOS("DIASC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vWHERE As String
                Dim vFECHAINICIAL As Date
                Dim vFECHAFINAL As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFECHAINICIAL = vPERIODO.FechaCorteInicial
                    vFECHAFINAL = vPERIODO.FechaCorteFinal
                Else
                    vFECHAINICIAL = vPERIODO.FechaInicial
                    vFECHAFINAL = vPERIODO.FechaFinal
                End If
                If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                    vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
                End If
                vWHERE = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(vFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
                ' c_DNOM_DiasDeNomina subtracts this total, together with DVAC, before it removes
                ' absences.
                vCOUNT = gdtAUSENTISMOSc.Select(vWHERE).Length
                vCONCEPTOS("DIASC").Total = vCOUNT
            End If
        Catch ex As Exception

            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rest days, tipo "D" rows of gdtAUSENTISMOSc, into DDESC.Total only, with no cap; Cap1
    ''' is left untouched.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCOUNT As Integer = 0
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO

            If vCONCEPTOS("DDESC").Capturado Then
                vCONCEPTOS("DDESC").Total = vCONCEPTOS("DDESC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vWHERE As String
                Dim vFECHAINICIAL As Date
                Dim vFECHAFINAL As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFECHAINICIAL = vPERIODO.FechaCorteInicial
                    vFECHAFINAL = vPERIODO.FechaCorteFinal
                Else
                    vFECHAINICIAL = vPERIODO.FechaInicial
                    vFECHAFINAL = vPERIODO.FechaFinal
                End If
                If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                    vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
                End If
                vWHERE = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(vFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='D')"
                vCOUNT = gdtAUSENTISMOSc.Select(vWHERE).Length

                vCONCEPTOS("DDESC").Total = vCOUNT
            End If
        Catch ex As Exception

            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo "X" rows of gdtAUSENTISMOSc into DIASX.Total only. Like DIASC and DDESC, it
    ''' applies no cap and does not set Cap1.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCOUNT As Integer = 0
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO

            If vCONCEPTOS("DIASX").Capturado Then
                vCONCEPTOS("DIASX").Total = vCONCEPTOS("DIASX").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vWHERE As String
                Dim vFECHAINICIAL As Date
                Dim vFECHAFINAL As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFECHAINICIAL = vPERIODO.FechaCorteInicial
                    vFECHAFINAL = vPERIODO.FechaCorteFinal
                Else
                    vFECHAINICIAL = vPERIODO.FechaInicial
                    vFECHAFINAL = vPERIODO.FechaFinal
                End If
                If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                    vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
                End If
                vWHERE = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and " & _
                         "(fha194>='" & Format(vFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                vCOUNT = gdtAUSENTISMOSc.Select(vWHERE).Length
                vCONCEPTOS("DIASX").Total = vCOUNT

            End If
        Catch ex As Exception

            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts vacation rows whose CLAVE_AUSENTISMO is "V" in gdtVACACIONES into DVAC.Total. Unlike
    ''' the absence counters, it runs whatever PagoVigencia is, and its window follows
    ''' TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vPERIODO As CLS_PERIODO
            Dim vCOUNT As Integer = 0
            vCONCEPTOS = mCONCEPTOS : vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO

            If vCONCEPTOS("DVAC").Capturado Then
                vCONCEPTOS("DVAC").Total = vCONCEPTOS("DVAC").Cap1
                Exit Function
            End If
            Dim vWHERE As String
            Dim vFECHAINICIAL As Date
            Dim vFECHAFINAL As Date
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                vFECHAINICIAL = vPERIODO.FechaCorteInicial
                vFECHAFINAL = vPERIODO.FechaCorteFinal
            Else
                vFECHAINICIAL = vPERIODO.FechaInicial
                vFECHAFINAL = vPERIODO.FechaFinal
            End If
            If (vTRABAJADOR.FechaUltimoMov >= vFECHAINICIAL And vTRABAJADOR.FechaUltimoMov <= vFECHAFINAL) Then
                vFECHAINICIAL = vTRABAJADOR.FechaUltimoMov
            End If
            ' This filter uses the CLAVE_TRABAJADOR and FECHA columns, as the incapacity table
            ' does, not the cve146 and fha194 columns of the absence tables.
            vWHERE = "(CLAVE_TRABAJADOR='" & vTRABAJADOR.Clave.Trim & "') and " & _
                     "(FECHA>='" & Format(vFECHAINICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFECHAFINAL, "dd/MM/yyyy") & "') and " & _
                     "(CLAVE_AUSENTISMO ='V')"
            vCOUNT = gdtVACACIONES.Select(vWHERE).Length
            ' c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever of the two runs last
            ' decides the value.
            vCONCEPTOS("DVAC").Total = vCOUNT

        Catch ex As Exception

            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) in this order of precedence. A captured DNOM wins and is copied
    ''' to DVIG. Otherwise a captured DVIG supplies DNOM from its Total. Otherwise, with
    ''' PagoVigencia "SI", a short formula applies; in every other case vacation, paid permission
    ''' and absences are all deducted. The final result is never below 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim VAUS As Double = 0
        Dim vDIAS As Double = 0
        Dim VDINCAP As Double = 0

        Try
            vTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("DNOM").Capturado Then
                vCONCEPTOS("DNOM").Total = vCONCEPTOS("DNOM").Cap1
                ' DVIG.Total takes the captured DNOM so that the two concepts agree.
                vCONCEPTOS("DVIG").Total = vCONCEPTOS("DNOM").Cap1
            ElseIf vCONCEPTOS("DVIG").Capturado Then
                vCONCEPTOS("DNOM").Total = vCONCEPTOS("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then

                ' At this point VDINCAP and VAUS are still 0, so the two steps give DiasTrabajados
                ' minus DVAC plus SEPD, e.g. 15 − 2 + 1 = 14.
                vCONCEPTOS("DNOM").Total = vTRABAJADOR.DiasTrabajados - vCONCEPTOS("DVAC").Total
                vDIAS = vCONCEPTOS("DNOM").Total
                vCONCEPTOS("DNOM").Total = vDIAS - (VDINCAP + VAUS) + vCONCEPTOS("SEPD").Total

            Else
                '=========================================================================================================================
                ' CALCULO DE DIAS DE NÓMINA
                vDIAS = vTRABAJADOR.DiasTrabajados + vCONCEPTOS("SEPD").Total
                ' DVAC and DIASC are deducted first. For example, DiasTrabajados 15, SEPD 0, DVAC
                ' 2 and DIASC 1 give 12 before absences.
                VDINCAP = vCONCEPTOS("DVAC").Total + vCONCEPTOS("DIASC").Total
                VAUS = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
                vCONCEPTOS("DNOM").Total = vDIAS - VDINCAP
                ' This clamp happens before absences are removed, so DAUS is subtracted from a
                ' base that is not negative.
                If vCONCEPTOS("DNOM").Total < 0 Then vCONCEPTOS("DNOM").Total = 0
                ' Each absence concept's Cap1 is overwritten with its Total, so the DAUS Cap1 sum
                ' built below ends up equal to the DAUS Total sum.
                vCONCEPTOS("DIASF").Cap1 = vCONCEPTOS("DIASF").Total
                vCONCEPTOS("DINCAP").Cap1 = vCONCEPTOS("DINCAP").Total
                vCONCEPTOS("DIASM").Cap1 = vCONCEPTOS("DIASM").Total
                vCONCEPTOS("DIAST").Cap1 = vCONCEPTOS("DIAST").Total
                vCONCEPTOS("DIASO").Cap1 = vCONCEPTOS("DIASO").Total
                vCONCEPTOS("DIASP").Cap1 = vCONCEPTOS("DIASP").Total
                vCONCEPTOS("DIASR").Cap1 = vCONCEPTOS("DIASR").Total
                vCONCEPTOS("DIASS").Cap1 = vCONCEPTOS("DIASS").Total

                vCONCEPTOS("DAUS").Cap1 = vCONCEPTOS("DINCAP").Cap1 + vCONCEPTOS("DIASM").Cap1 + vCONCEPTOS("DIAST").Cap1 + vCONCEPTOS("DIASF").Cap1 + vCONCEPTOS("DIASO").Cap1 + vCONCEPTOS("DIASP").Cap1 + vCONCEPTOS("DIASR").Cap1 + vCONCEPTOS("DIASS").Cap1
                ' DAUS here totals eight concepts: the five used by c_DAUS_DiasDeAusentismos plus
                ' DINCAP, DIASM and DIAST, replacing what that method stored.
                vCONCEPTOS("DAUS").Total = vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total + vCONCEPTOS("DIASF").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
                vCONCEPTOS("DAUS").Total = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total
                '------------------------------------------------------------------------------------------------
                vCONCEPTOS("DNOM").Total = vCONCEPTOS("DNOM").Total - vCONCEPTOS("DAUS").Total
            End If
            ' This final clamp covers every branch. Continuing the example, 12 minus DAUS 3 gives
            ' 9, while 12 minus 14 absence days gives 0 rather than −2.
            If vCONCEPTOS("DNOM").Total < 0 Then vCONCEPTOS("DNOM").Total = 0

        Catch ex As Exception

            ' The message includes the trimmed worker key so the failing record can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the listed perception concepts into concept 49 and sets the exempt amount EX49 from the
    ''' payroll and pending days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vDIAS As Integer
            Dim vCLAVE As String
            vCONCEPTOS = mCONCEPTOS
            ' Days are DNOM plus DPEND. Under Option Strict Off the Double sum is rounded into an
            ' Integer using banker's rounding, so 14.5 becomes 14 and 15.5 becomes 16.
            vDIAS = vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total

            Dim vVALOR As Double
            ' The rate is UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf
            ' otherwise. The product is truncated to whole units, e.g. a rate of 100.5 times 15
            ' days gives 1507.5, which becomes 1507. IIf evaluates both properties before choosing
            ' one.
            vVALOR = System.Convert.ToDouble(Decimal.Truncate(CDbl(IIf(vCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * vDIAS))

            ' Adds the totals of every perception-type ("P") concept listed in
            ' ConceptosPrevisionSocial. Each key is matched whole, spaces ignored, with a trailing
            ' comma, so the list needs a comma after every key, the last one included, e.g. "10,12,".
            For Each vCONCEPTO In mCONCEPTOS
                vCLAVE = vCONCEPTO.Clave.Trim + ","
                ' InStr returns a match position. Under Option Strict Off that position is
                ' bitwise-Anded with the Boolean test (True is −1), which leaves the position when
                ' the type is "P" and 0 otherwise, so any match with type "P" counts.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & vCLAVE) And vCONCEPTO.TipoConcepto.Trim = "P" Then
                    ' Amounts are added onto 49's existing Total, which is not cleared here, so
                    ' the caller must reset it before each run.
                    vCONCEPTOS("49").Total += vCONCEPTO.Total
                End If
            Next vCONCEPTO
            ' EX49 equals the 49 total, capped at the daily reference value times the days.
            vCONCEPTOS("EX49").Total = Math.Min(vCONCEPTOS("49").Total, vVALOR)
        Catch ex As Exception

            ' If an exception occurs inside the loop, 49 may be partly accumulated and EX49 keeps
            ' its earlier value.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC.Total either from a captured value or from the worker's DiasVacaciones.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            vCONCEPTOS = mCONCEPTOS
            vTRABAJADOR = mTRABAJADOR

            If vCONCEPTOS("DVAC").Capturado Then
                ' A captured zero leaves Total unchanged instead of forcing it to 0.
                If vCONCEPTOS("DVAC").Cap1 <> 0 Then vCONCEPTOS("DVAC").Total = vCONCEPTOS("DVAC").Cap1
            Else
                Dim vCOUNT As Integer
                vCOUNT = vTRABAJADOR.DiasVacaciones
                ' When DiasVacaciones is zero or negative, the existing DVAC.Total, for example
                ' one set by c_DVAC_DiasDeVacaciones, stays in place.
                If vCOUNT > 0 Then
                    vCONCEPTOS("DVAC").Total = vCOUNT
                End If
            End If

        Catch ex As Exception

            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
