' Computes day counts for absence-related payroll concepts for one worker and one pay period:
' incapacity days, solidarity leave, unpaid leave, late arrivals, suspensions, their retroactive
' counterparts, two sums and paid special-event leave. Most methods follow the same path. A
' manually captured value wins first; otherwise, only when gPARAMS02.PagoVigencia is "NO", the
' method picks a date window, moves its start to the worker's last movement date when that date
' falls inside it, and counts matching rows in a global DataTable with DataTable.Select. Results
' go only into the Cap1 and Total fields of the concept collection passed in, and each function,
' declared without a return type under Option Strict Off, returns Nothing. The two sum methods
' read other concepts in the same collection, so they reflect those concepts only if they were
' filled first.
Option Strict Off
Option Explicit On

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO


#Region "********************* CONCEPTOS DE PERCEPCION Y DEDUCCION *********************"

    '---------------------------------------------------------------------------------------
    ' procedure : c_DIAST_R_DiasIncapacidadRT
    ' datetime  : 22/02/2008 
    ' purpose   : [DIAST_R] DIAS DE INCAPACIDAD POR RIESGO DE TRABAJO--> Modelo d40
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIAST_R_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASTR from gdtINCAPACIDADES, counting rows with tipo 'I' and clasificacion 'T'.
        ' It is the only counter here whose window depends on TipoCorteIncapacidades; the rest use
        ' TipoCorteAusentismo.
        Try
            'VARIABLES*****************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '****************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASTR").Capturado Then
                ' A hand-captured concept keeps the days typed into Cap1. Total is copied from it
                ' and no count is made, so a capture always overrides the table, even when Cap1 is
                ' zero.
                lCONCEPTO("DIASTR").Total = lCONCEPTO("DIASTR").Cap1
                ' Leaves through the salir label just before Catch, so none of the window or count
                ' logic runs for a captured concept.
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then
                ' Runs only when PagoVigencia is exactly "NO". The comparison is case-sensitive
                ' under the default binary compare, and for any other value Cap1 and Total keep
                ' what they held on entry.
                Dim Ssql As String
                Dim lFecInicio As Date
                Dim lFecFinal As Date

                ' "A" selects the period's cut-off dates. Any other value, including an empty one,
                ' uses the period's own first and last dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    lFecInicio = lPERIODO.FechaCorteInicial
                    lFecFinal = lPERIODO.FechaCorteFinal
                Else
                    lFecInicio = lPERIODO.FechaInicial
                    lFecFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFecInicio And lTRABAJADOR.FechaUltimoMov <= lFecFinal Then
                    ' Both bounds are inclusive and the `And` evaluates both tests. Example: a
                    ' window from day 1 to day 15 with a last movement on day 10 counts only days
                    ' 10 to 15, while a last movement on day 20 leaves the window as it was.
                    lFecInicio = lTRABAJADOR.FechaUltimoMov
                End If

                ' The worker key is trimmed and every single quote is doubled so the key stays one
                ' quoted literal in the filter. Both dates are written as dd/MM/yyyy text, and the
                ' two FECHA bounds make the range inclusive at both ends.
                Ssql = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(lFecInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFecFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion ='T')"
                ' Length is the number of matching rows, so each row counts as one day. Two rows
                ' on the same date add two, and no match yields zero.
                lDIAS = gdtINCAPACIDADES.Select(Ssql).Length()
                ' Only when the trimmed ClaveTipoNomina is exactly "1" is the count capped at 6.
                ' For example, 9 rows give 6 and 4 rows give 4, while other payroll types keep the
                ' raw count.
                If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDIAS > 6 Then lDIAS = 6
                ' Cap1 and Total both get the count, so readers of either field see the same
                ' figure.
                lCONCEPTO("DIASTR").Cap1 = lDIAS
                lCONCEPTO("DIASTR").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            ' The message names the method. The exception is swallowed and the caller carries on
            ' with any field assigned before the failure.
            MessageBox.Show("c_DIAST_R_DiasIncapacidadRT : " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASO_DiasPermisoSolidario
    ' datetime  : 06/02/2008
    ' purpose   : [DIASO] DIAS DE PERMISO POR SOLIDARIDAD SIN GOCE DE SUELDO--> Modelo d41
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASO from gdtFALTAS, counting the worker's rows with tipo 'O' whose fha194 falls
        ' in the window, with cve146 holding the worker key.
        Try
            'VARIABLES*****************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASO").Capturado Then
                ' A capture short-circuits the count: Total mirrors the typed Cap1 and nothing is
                ' read from gdtFALTAS.
                lCONCEPTO("DIASO").Total = lCONCEPTO("DIASO").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                ' The window rule for every absence counter from here down is TipoCorteAusentismo:
                ' "A" means cut-off dates and anything else means period dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPERIODO.FechaCorteInicial
                    lFechaFinal = lPERIODO.FechaCorteFinal
                Else
                    lFechaInicio = lPERIODO.FechaInicial
                    lFechaFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFechaInicio And lTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                    ' Absences dated before a last movement that lies inside the window drop out
                    ' of the count.
                    lFechaInicio = lTRABAJADOR.FechaUltimoMov
                End If

                ' The filter keeps three inclusive conditions: key equal, fha194 between the two
                ' dd/MM/yyyy literals, and tipo 'O'.
                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                lDIAS = gdtFALTAS.Select(Ssql).Length()
                ' The same cap of 6 applies for payroll type "1". For example, 7 rows of tipo 'O'
                ' yield 6.
                If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDIAS > 6 Then lDIAS = 6
                lCONCEPTO("DIASO").Cap1 = lDIAS
                lCONCEPTO("DIASO").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            ' Failures are reported in a message box and do not propagate, so the payroll run goes
            ' on.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASO_R_DiasPermisoSolidario
    ' datetime  : 20/12/2007 17:37
    ' purpose   : [DIASOR] DIAS PERM SOLIDARIDAD SIN GOCE DE SUELDO EN RETROACTIVIDAD-->Modelo d42
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASO_R_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASOR with the same gdtFALTAS count as DIASO, using tipo 'O', the same window
        ' rule and the same cap. Only the concept key it reads and writes differs.
        Try
            'VARIABLES*****************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASOR").Capturado Then
                ' A captured DIASOR keeps its typed Cap1 as Total regardless of what gdtFALTAS
                ' holds.
                lCONCEPTO("DIASOR").Total = lCONCEPTO("DIASOR").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPERIODO.FechaCorteInicial
                    lFechaFinal = lPERIODO.FechaCorteFinal
                Else
                    lFechaInicio = lPERIODO.FechaInicial
                    lFechaFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFechaInicio And lTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                    ' Narrows the start of the window exactly as in DIASO, so both concepts count
                    ' the same rows when neither is captured.
                    lFechaInicio = lTRABAJADOR.FechaUltimoMov
                End If

                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                lDIAS = gdtFALTAS.Select(Ssql).Length()
                ' For example, with payroll type "1" and 10 tipo 'O' rows, DIASOR becomes 6 in
                ' both Cap1 and Total.
                If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDIAS > 6 Then lDIAS = 6
                lCONCEPTO("DIASOR").Cap1 = lDIAS
                lCONCEPTO("DIASOR").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            MessageBox.Show("c_DIASO_R_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASP_DiasPermisoSinSueldo
    ' datetime  : 10/12/2007 15:00
    ' purpose   : [DIASP] DIAS DE PERMISO DE AUSENTISMO SIN SUELDO ---> Modelo d43
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASP from gdtFALTAS rows with tipo 'P', under the same capture, window and cap
        ' rules as the other absence counters.
        Try
            'VARIABLES*****************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASP").Capturado Then
                ' A captured DIASP copies Cap1 into Total and skips the table.
                lCONCEPTO("DIASP").Total = lCONCEPTO("DIASP").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFecInicio As Date
                Dim lFecFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFecInicio = lPERIODO.FechaCorteInicial
                    lFecFinal = lPERIODO.FechaCorteFinal
                Else
                    lFecInicio = lPERIODO.FechaInicial
                    lFecFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFecInicio And lTRABAJADOR.FechaUltimoMov <= lFecFinal Then
                    lFecInicio = lTRABAJADOR.FechaUltimoMov
                End If

                ' Only the tipo literal 'P' distinguishes this filter from the other gdtFALTAS
                ' counters.
                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFecInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFecFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                lDIAS = gdtFALTAS.Select(Ssql).Length()
                ' For example, with payroll type "1" and 3 rows, DIASP is 3; with 8 rows it is 6.
                If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDIAS > 6 Then lDIAS = 6
                lCONCEPTO("DIASP").Cap1 = lDIAS
                lCONCEPTO("DIASP").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASP_R_DiasPermisoSinSueldo
    ' datetime  : 20/12/2007 17:45
    ' purpose   : [DIASPR] DIAS PERMISO SIN GOCE DE SUELDO EN RETROACTIVIDAD-->Modelo d44
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASP_R_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASPR with the same tipo 'P' count as DIASP, so uncaptured DIASP and DIASPR match
        ' for the same worker and period.
        Try
            'VARIABLES*****************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASPR").Capturado Then
                ' A capture of DIASPR is independent of a capture of DIASP, and each concept
                ' checks only its own Capturado flag.
                lCONCEPTO("DIASPR").Total = lCONCEPTO("DIASPR").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPERIODO.FechaCorteInicial
                    lFechaFinal = lPERIODO.FechaCorteFinal
                Else
                    lFechaInicio = lPERIODO.FechaInicial
                    lFechaFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFechaInicio And lTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTRABAJADOR.FechaUltimoMov
                End If

                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                lDIAS = gdtFALTAS.Select(Ssql).Length()
                ' The cap applies per concept, so DIASPR may hold 6 while the raw gdtFALTAS count
                ' is higher.
                If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDIAS > 6 Then lDIAS = 6
                lCONCEPTO("DIASPR").Cap1 = lDIAS
                lCONCEPTO("DIASPR").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            MessageBox.Show("c_DIASP_R_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASR_DiasRetardo
    ' datetime  : 10/12/2007 14:55
    ' purpose   : [DIASR] DIAS DE RETARDOS --> Modelo d45
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASR from gdtFALTAS rows with tipo 'R'. Each row counts as one day, as in the
        ' other counters.
        Try
            'VARIABLES***********************************************************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0

            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASR").Capturado Then
                ' A captured DIASR keeps the typed value and skips both the window logic and the
                ' count.
                lCONCEPTO("DIASR").Total = lCONCEPTO("DIASR").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFecInicio As Date
                Dim lFecFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFecInicio = lPERIODO.FechaCorteInicial
                    lFecFinal = lPERIODO.FechaCorteFinal
                Else
                    lFecInicio = lPERIODO.FechaInicial
                    lFecFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFecInicio And lTRABAJADOR.FechaUltimoMov <= lFecFinal Then
                    lFecInicio = lTRABAJADOR.FechaUltimoMov
                End If

                ' The worker key and the inclusive fha194 range are built as in the other
                ' counters, with tipo 'R' selecting the rows.
                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFecInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFecFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                lDIAS = gdtFALTAS.Select(Ssql).Length()
                ' For example, with payroll type "1" and 12 tipo 'R' rows, DIASR is 6; with any
                ' other type it is 12.
                If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDIAS > 6 Then lDIAS = 6
                lCONCEPTO("DIASR").Cap1 = lDIAS
                lCONCEPTO("DIASR").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASR_R_DiasRetardo
    ' datetime  : 20/12/2007 17:51
    ' purpose   : [DIASRR] DIAS RETARDOS EN RETROACTIVOS -->Modelo d46
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASR_R_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASRR with the same tipo 'R' count as DIASR and writes it under the DIASRR key.
        Try
            'VARIABLES*****************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASRR").Capturado Then
                ' Only DIASRR's own Capturado flag decides whether the typed Cap1 replaces the
                ' count.
                lCONCEPTO("DIASRR").Total = lCONCEPTO("DIASRR").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPERIODO.FechaCorteInicial
                    lFechaFinal = lPERIODO.FechaCorteFinal
                Else
                    lFechaInicio = lPERIODO.FechaInicial
                    lFechaFinal = lPERIODO.FechaFinal
                End If


                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFechaInicio And lTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTRABAJADOR.FechaUltimoMov
                End If

                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                lDIAS = gdtFALTAS.Select(Ssql).Length()
                ' The cap of 6 for payroll type "1" holds here too.
                If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDIAS > 6 Then lDIAS = 6
                lCONCEPTO("DIASRR").Cap1 = lDIAS
                lCONCEPTO("DIASRR").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            MessageBox.Show("c_DIASR_R_DiasRetardo : " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASS_DiasSuspendido
    ' datetime  : 10/12/2007 15:00
    ' purpose   : [DIASS] DIAS DE SUSPENSION LABORAL --> Modelo d47
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASS from gdtFALTAS rows with tipo 'S', using the shared window and the cap of 6
        ' for payroll type "1".
        Try
            'VARIABLES*****************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASS").Capturado Then
                ' A captured DIASS copies the typed Cap1 to Total and stops there.
                lCONCEPTO("DIASS").Total = lCONCEPTO("DIASS").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFecInicio As Date
                Dim lFecFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFecInicio = lPERIODO.FechaCorteInicial
                    lFecFinal = lPERIODO.FechaCorteFinal
                Else
                    lFecInicio = lPERIODO.FechaInicial
                    lFecFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFecInicio And lTRABAJADOR.FechaUltimoMov <= lFecFinal Then
                    lFecInicio = lTRABAJADOR.FechaUltimoMov
                End If

                ' Only the tipo literal 'S' differs from the other gdtFALTAS filters.
                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFecInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFecFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                lDIAS = gdtFALTAS.Select(Ssql).Length()
                ' For example, 2 tipo 'S' rows give 2 for any payroll type, and 7 rows give 6 for
                ' type "1".
                If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDIAS > 6 Then lDIAS = 6
                lCONCEPTO("DIASS").Cap1 = lDIAS
                lCONCEPTO("DIASS").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASS_R_DiasSuspendido
    ' datetime  : 20/12/2007 17:59
    ' purpose   : [DIASSR] DIAS SUSPENDIDOS ASISTEMCIA EN RETROACTIVO -->Modelo d48
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASS_R_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASSR with the same tipo 'S' count as DIASS, stored under the DIASSR key.
        Try
            'VARIABLES*****************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASSR").Capturado Then
                ' A captured DIASSR keeps the typed days regardless of the rows in gdtFALTAS.
                lCONCEPTO("DIASSR").Total = lCONCEPTO("DIASSR").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPERIODO.FechaCorteInicial
                    lFechaFinal = lPERIODO.FechaCorteFinal
                Else
                    lFechaInicio = lPERIODO.FechaInicial
                    lFechaFinal = lPERIODO.FechaFinal
                End If


                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFechaInicio And lTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTRABAJADOR.FechaUltimoMov
                End If

                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                lDIAS = gdtFALTAS.Select(Ssql).Length()
                ' The cap to 6 for payroll type "1" applies to DIASSR independently of DIASS.
                If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDIAS > 6 Then lDIAS = 6
                lCONCEPTO("DIASSR").Cap1 = lDIAS
                lCONCEPTO("DIASSR").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            MessageBox.Show("c_DIASS_R_DiasSuspendido : " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DAUS_DiasDeAusentismos
    ' datetime  : 08/02/2008
    ' purpose   : TOTAL DE AUSENTISMOS sin goce de sueldo --> MODELO d49
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets DAUS to the sum of DIASF, DIASO, DIASP, DIASR and DIASS. It has no Capturado check,
        ' so when PagoVigencia is "NO" it is always recomputed from the concepts' current values.
        Try
            'VARIABLES***********************************************************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            '******************************************************************************

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPERIODO.FechaCorteInicial
                    lFechaFinal = lPERIODO.FechaCorteFinal
                Else
                    lFechaInicio = lPERIODO.FechaInicial
                    lFechaFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFechaInicio And lTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 is summed from each component's Cap1. For example, DIASF 2, DIASO 0, DIASP
                ' 1, DIASR 3 and DIASS 4 give 10. The sum can pass 6 even for payroll type "1",
                ' since the cap applies only to each counted component.
                lCONCEPTO("DAUS").Cap1 = lCONCEPTO("DIASF").Cap1 + _
                lCONCEPTO("DIASO").Cap1 + lCONCEPTO("DIASP").Cap1 + lCONCEPTO("DIASR").Cap1 + _
                lCONCEPTO("DIASS").Cap1

                ' Total is summed separately from each component's Total, so if any component
                ' holds a Cap1 different from its Total, DAUS.Cap1 and DAUS.Total differ by that
                ' amount.
                lCONCEPTO("DAUS").Total = lCONCEPTO("DIASF").Total + _
                lCONCEPTO("DIASO").Total + lCONCEPTO("DIASP").Total + lCONCEPTO("DIASR").Total + _
                lCONCEPTO("DIASS").Total
            End If
        Catch ex As Exception
            ' A failure here leaves DAUS with whatever was assigned before it, for example Cap1
            ' already summed but Total not.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DAUS_R_DiasDeAusentismos
    ' datetime  : 08/02/2008
    ' purpose   : [DAUSR] TOTAL DE DIAS DE ASUNTISMO SIN GOCE DE SUELDO EN RETROACTIVIDAD -->Modelo d50
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DAUS_R_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets DAUSR to the sum of the retroactive concepts DIASFR, DIASOR, DIASPR, DIASRR and
        ' DIASSR, without a captured-value check.
        Try
            'VARIABLES***********************************************************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            '******************************************************************************

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPERIODO.FechaCorteInicial
                    lFechaFinal = lPERIODO.FechaCorteFinal
                Else
                    lFechaInicio = lPERIODO.FechaInicial
                    lFechaFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFechaInicio And lTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTRABAJADOR.FechaUltimoMov
                End If

                ' The Cap1 fields are added. For example, DIASOR 6, DIASPR 1 and the other three
                ' at 0 give 7.
                lCONCEPTO("DAUSR").Cap1 = lCONCEPTO("DIASFR").Cap1 + _
                lCONCEPTO("DIASOR").Cap1 + lCONCEPTO("DIASPR").Cap1 + lCONCEPTO("DIASRR").Cap1 + _
                lCONCEPTO("DIASSR").Cap1

                ' The Total fields are added independently, so each DAUSR field follows the
                ' matching field of its components.
                lCONCEPTO("DAUSR").Total = lCONCEPTO("DIASFR").Total + _
                lCONCEPTO("DIASOR").Total + lCONCEPTO("DIASPR").Total + lCONCEPTO("DIASRR").Total + _
                lCONCEPTO("DIASSR").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_R_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASC_DiasPermisoConSueldo
    ' datetime  : 08/02/2008
    ' purpose   : [DIASC] DIAS PERMISO DE AUSENTISMOS DE EVENTOS ESPECIALES CON GOCE DE SUELDO--> Modelo d51
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASC from gdtAUSENTISMOSc rows with tipo 'C', a table distinct from the gdtFALTAS
        ' used by the unpaid counters.
        Try
            'VARIABLES***********************************************************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASC").Capturado Then
                ' A capture makes Total equal the typed Cap1 and skips the count.
                lCONCEPTO("DIASC").Total = lCONCEPTO("DIASC").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFecInicio As Date
                Dim lFecFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFecInicio = lPERIODO.FechaCorteInicial
                    lFecFinal = lPERIODO.FechaCorteFinal
                Else
                    lFecInicio = lPERIODO.FechaInicial
                    lFecFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFecInicio And lTRABAJADOR.FechaUltimoMov <= lFecFinal Then
                    lFecInicio = lTRABAJADOR.FechaUltimoMov
                End If

                ' The key, inclusive fha194 range and dd/MM/yyyy literals are built as in the
                ' other counters, with tipo 'C' selecting the rows.
                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFecInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFecFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                ' The count has no cap of 6 here. For example, 9 matching rows give 9 for payroll
                ' type "1" too.
                lDIAS = gdtAUSENTISMOSc.Select(Ssql).Length()
                ' Only Total receives the count. Cap1 keeps the value it had on entry, so
                ' DIASC.Cap1 and DIASC.Total can differ.
                lCONCEPTO("DIASC").Total = lDIAS
            End If

salir:
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function


    '---------------------------------------------------------------------------------------
    ' procedure : c_DIASC_R_DiasPermisoConSueldo
    ' datetime  : 08/02/2008
    ' purpose   : [DIASCR] DIAS PERMISO DE AUSENTISMOS DE EVENTOS ESPECIALES CON GOCE DE SUELDO EN RETROACTIVIDAD  Modelo d52
    '---------------------------------------------------------------------------------------
    '
    Public Overridable Function c_DIASC_R_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fills DIASCR with the same tipo 'C' count on gdtAUSENTISMOSc as DIASC, under the same
        ' window rule and without the cap.
        Try
            'VARIABLES*****************************************************
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDIAS As Integer = 0
            '******************************************************************************

            'Captura de Percepciones capturadas
            '----------------------------------------
            If lCONCEPTO("DIASCR").Capturado Then
                ' A captured DIASCR copies the typed Cap1 into Total and leaves the table unread.
                lCONCEPTO("DIASCR").Total = lCONCEPTO("DIASCR").Cap1
                GoTo salir
            End If
            '----------------------------------------

            If gPARAMS02.PagoVigencia = "NO" Then 'NOMINA ANTERIOR

                Dim Ssql As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPERIODO.FechaCorteInicial
                    lFechaFinal = lPERIODO.FechaCorteFinal
                Else
                    lFechaInicio = lPERIODO.FechaInicial
                    lFechaFinal = lPERIODO.FechaFinal
                End If

                'Validar la última fecha de movimiento
                If lTRABAJADOR.FechaUltimoMov >= lFechaInicio And lTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTRABAJADOR.FechaUltimoMov
                End If

                Ssql = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                ' Each matching row counts as one day, and an empty match leaves Total at 0.
                lDIAS = gdtAUSENTISMOSc.Select(Ssql).Length()
                ' As in DIASC, only Total is written here and Cap1 stays as it was on entry.
                lCONCEPTO("DIASCR").Total = lDIAS
            End If
salir:
        Catch ex As Exception
            ' The error is shown and swallowed. If it arose before this assignment, Total keeps
            ' its previous value.
            MessageBox.Show("c_DIASC_R_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

#End Region

End Class
