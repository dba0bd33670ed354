' Computes the day-count concepts of a payroll run (absences, incapacities, vacations, payroll
' days) and one social-welfare sum, writing every result into the Cap1, Cap2 or Total of concepts
' keyed by code in the collection passed in; no function here sets a return value. Most counting
' methods share one path: a concept flagged Capturado keeps its captured Cap1 as Total, otherwise,
' when gPARAMS02.PagoVigencia is "NO", a date window is chosen, matching rows of a shared global
' DataTable are counted and the count is stored. c_DAUS and c_DNOM add up totals the counting
' methods write, and c_49 reads DNOM, so those must run first for the sums to use current values.
Option Strict Off
Option Explicit On

Imports System.Data
Imports MINETRA_CLSCOL_TABLAS
Imports MINETRA
Imports MINETRA_CLSCOL_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Imports Microsoft.VisualBasic.Conversion

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO
#Region "ASISTENCIAS - AUSENTISMOS"
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO
            Dim lsw As String

            Dim vDIAS As Integer : vDIAS = 0
            ' A captured value wins: Total is copied from Cap1 and no table lookup happens, so a
            ' manual entry is never overwritten by the count.
            If vCONCEPTOS("DIAST").Capturado = True Then
                vCONCEPTOS("DIAST").Total = vCONCEPTOS("DIAST").Cap1
                Exit Function
            End If
            ' The whole lookup is gated on this parameter; any other value, including "SI" or an
            ' empty one, skips it and leaves Cap1 and Total as they were.
            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FecInicial As Date
                Dim FecFinal As Date
                ' TipoCorteIncapacidades "A" takes the period's cut dates; any other value takes
                ' the period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FecInicial = vPERIODO.FechaCorteInicial
                    FecFinal = vPERIODO.FechaCorteFinal
                Else
                    FecInicial = vPERIODO.FechaInicial
                    FecFinal = vPERIODO.FechaFinal
                End If
                'CONDICIONES PARA PRIMER MOVIMIENTO 
                If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                    ' A worker whose last movement falls inside the window is counted from that
                    ' date on; e.g. a window of the 1st to the 15th with a movement on the 10th
                    ' counts only the 10th to the 15th.
                    FecInicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' The filter matches the trimmed worker key and bounds FECHA by both window dates
                ' inclusive, written day-first as dd/MM/yyyy; each matching row counts as one day.
                lsw = "(CLAVE_TRABAJADOR='" + vTRABAJADOR.Clave.Trim + "') and (FECHA>='" & Format(FecInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FecFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                ' The day count is simply the number of rows Select returns, so an empty match
                ' gives zero.
                vDIAS = gdtINCAPACIDADES.Select(lsw).Length
                ' For periods whose category starts with S the count is capped at six; e.g. eight
                ' matching rows give 6, while five stay 5.
                If Mid(vPERIODO.Categoria, 1, 1) = "S" And vDIAS > 6 Then vDIAS = 6
                ' Cap1 and Total both receive the count so later sums such as c_DAUS see the same
                ' value in either field.
                vCONCEPTOS("DIAST").Cap1 = vDIAS
                vCONCEPTOS("DIAST").Total = vDIAS
            End If
        Catch mierror As Exception
            ' Errors are shown to the user and swallowed, so the run continues and DIAST may keep
            ' whatever value it had before the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as c_DIAST, but the window comes from TipoCorteAusentismo and the rows are
    ''' counted in gdtFALTAS with tipo O, using its cve146 and fha194 columns as worker key and
    ''' date.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO
            Dim lsw As String

            Dim vDIAS As Integer : vDIAS = 0
            If vCONCEPTOS("DIASO").Capturado = True Then
                vCONCEPTOS("DIASO").Total = vCONCEPTOS("DIASO").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FecInicial As Date
                Dim FecFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FecInicial = vPERIODO.FechaCorteInicial
                    FecFinal = vPERIODO.FechaCorteFinal
                Else
                    FecInicial = vPERIODO.FechaInicial
                    FecFinal = vPERIODO.FechaFinal
                End If
                'CONDICIONES PARA PRIMER MOVIMIENTO 
                If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                    FecInicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' Only the tipo letter differs among the DIASO, DIASP, DIASR and DIASS filters;
                ' all share the same key and inclusive date bounds.
                lsw = "(cve146='" + vTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                vDIAS = gdtFALTAS.Select(lsw).Length
                ' Same six-day cap for S-category periods as in c_DIAST, applied before the count
                ' is stored.
                If Mid(vPERIODO.Categoria, 1, 1) = "S" And vDIAS > 6 Then vDIAS = 6
                vCONCEPTOS("DIASO").Cap1 = vDIAS
                vCONCEPTOS("DIASO").Total = vDIAS
            End If
        Catch mierror As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo P in the absence window into DIASP Cap1 and Total, with the
    ''' captured-value override and the S-category cap.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO
            Dim lsw As String

            Dim vDIAS As Integer : vDIAS = 0
            If vCONCEPTOS("DIASP").Capturado = True Then
                vCONCEPTOS("DIASP").Total = vCONCEPTOS("DIASP").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FecInicial As Date
                Dim FecFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FecInicial = vPERIODO.FechaCorteInicial
                    FecFinal = vPERIODO.FechaCorteFinal
                Else
                    FecInicial = vPERIODO.FechaInicial
                    FecFinal = vPERIODO.FechaFinal
                End If
                'CONDICIONES PARA PRIMER MOVIMIENTO 
                If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                    FecInicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' Tipo P selects the rows for this concept; the window bounds are inclusive on
                ' both ends.
                lsw = "(cve146='" + vTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                vDIAS = gdtFALTAS.Select(lsw).Length
                If Mid(vPERIODO.Categoria, 1, 1) = "S" And vDIAS > 6 Then vDIAS = 6
                vCONCEPTOS("DIASP").Cap1 = vDIAS
                vCONCEPTOS("DIASP").Total = vDIAS
            End If
        Catch mierror As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo R in the absence window into DIASR Cap1 and Total, following
    ''' the same capture, gating and cap rules as the other absence counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO
            Dim lsw As String

            Dim vDIAS As Integer : vDIAS = 0
            If vCONCEPTOS("DIASR").Capturado = True Then
                vCONCEPTOS("DIASR").Total = vCONCEPTOS("DIASR").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FecInicial As Date
                Dim FecFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FecInicial = vPERIODO.FechaCorteInicial
                    FecFinal = vPERIODO.FechaCorteFinal
                Else
                    FecInicial = vPERIODO.FechaInicial
                    FecFinal = vPERIODO.FechaFinal
                End If
                'CONDICIONES PARA PRIMER MOVIMIENTO 
                If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                    FecInicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' Tipo R rows of the worker within the window are the ones counted.
                lsw = "(cve146='" + vTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                vDIAS = gdtFALTAS.Select(lsw).Length
                If Mid(vPERIODO.Categoria, 1, 1) = "S" And vDIAS > 6 Then vDIAS = 6
                vCONCEPTOS("DIASR").Cap1 = vDIAS
                vCONCEPTOS("DIASR").Total = vDIAS
            End If
        Catch mierror As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo S in the absence window into DIASS Cap1 and Total, following
    ''' the same capture, gating and cap rules.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO
            Dim lsw As String
            Dim vDIAS As Integer : vDIAS = 0
            If vCONCEPTOS("DIASS").Capturado = True Then
                vCONCEPTOS("DIASS").Total = vCONCEPTOS("DIASS").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FecInicial As Date
                Dim FecFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FecInicial = vPERIODO.FechaCorteInicial
                    FecFinal = vPERIODO.FechaCorteFinal
                Else
                    FecInicial = vPERIODO.FechaInicial
                    FecFinal = vPERIODO.FechaFinal
                End If
                'CONDICIONES PARA PRIMER MOVIMIENTO 
                If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                    FecInicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' Tipo S rows of the worker within the window are the ones counted.
                lsw = "(cve146='" + vTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                vDIAS = gdtFALTAS.Select(lsw).Length
                If Mid(vPERIODO.Categoria, 1, 1) = "S" And vDIAS > 6 Then vDIAS = 6
                vCONCEPTOS("DIASS").Cap1 = vDIAS
                vCONCEPTOS("DIASS").Total = vDIAS
            End If
        Catch mierror As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the seven absence concepts DIASF, DIASO, DIASP, DIASR, DIASS, DIASJ and DIASU into
    ''' DAUS, with no table lookup and no capture check on DAUS itself.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO

            Dim vDIAS As Integer : vDIAS = 0
            ' As with the counters, nothing is summed unless PagoVigencia is exactly "NO";
            ' otherwise DAUS keeps its previous values.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FecInicial As Date
                Dim FecFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FecInicial = vPERIODO.FechaCorteInicial
                    FecFinal = vPERIODO.FechaCorteFinal
                Else
                    FecInicial = vPERIODO.FechaInicial
                    FecFinal = vPERIODO.FechaFinal
                End If
                'CONDICIONES PARA PRIMER MOVIMIENTO 
                If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                    FecInicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately, so a captured concept contributes its
                ' captured Cap1 here and its Total in the next line; e.g. DIASF 2, DIASO 1 and the
                ' rest 0 give 3.
                vCONCEPTOS("DAUS").Cap1 = vCONCEPTOS("DIASF").Cap1 + vCONCEPTOS("DIASO").Cap1 + vCONCEPTOS("DIASP").Cap1 + vCONCEPTOS("DIASR").Cap1 + vCONCEPTOS("DIASS").Cap1 + vCONCEPTOS("DIASJ").Cap1 + vCONCEPTOS("DIASU").Cap1
                ' The values summed are only as current as the last run of each counter, so this
                ' must follow them to reflect this period.
                vCONCEPTOS("DAUS").Total = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total + vCONCEPTOS("DIASJ").Total + vCONCEPTOS("DIASU").Total
            End If
        Catch mierror As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's gdtAUSENTISMOSc rows of tipo C in the absence window and writes the
    ''' count to DIASC Total only; unlike the other counters, Cap1 is not updated and no six-day cap
    ''' applies.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO
            Dim lsw As String

            Dim vDIAS As Integer : vDIAS = 0
            If vCONCEPTOS("DIASC").Capturado = True Then
                vCONCEPTOS("DIASC").Total = vCONCEPTOS("DIASC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FecInicial As Date
                Dim FecFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FecInicial = vPERIODO.FechaCorteInicial
                    FecFinal = vPERIODO.FechaCorteFinal
                Else
                    FecInicial = vPERIODO.FechaInicial
                    FecFinal = vPERIODO.FechaFinal
                End If
                'CONDICIONES PARA PRIMER MOVIMIENTO 
                If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                    FecInicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' Same key and inclusive date bounds as the gdtFALTAS filters, but against the
                ' gdtAUSENTISMOSc table and tipo C.
                lsw = "(cve146='" + vTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                vDIAS = gdtAUSENTISMOSc.Select(lsw).Length
                ' Only Total carries the count; c_DNOM later adds this Total into the days it
                ' subtracts from worked days.
                vCONCEPTOS("DIASC").Total = vDIAS
                Exit Function
            End If
        Catch mierror As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's gdtAUSENTISMOSc rows of tipo D in the absence window into DDESC Total,
    ''' with the usual captured-value override and no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO
            Dim lsw As String

            Dim vDIAS As Integer : vDIAS = 0
            If vCONCEPTOS("DDESC").Capturado = True Then
                vCONCEPTOS("DDESC").Total = vCONCEPTOS("DDESC").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FecInicial As Date
                Dim FecFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FecInicial = vPERIODO.FechaCorteInicial
                    FecFinal = vPERIODO.FechaCorteFinal
                Else
                    FecInicial = vPERIODO.FechaInicial
                    FecFinal = vPERIODO.FechaFinal
                End If
                'CONDICIONES PARA PRIMER MOVIMIENTO 
                If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                    FecInicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' Tipo D rows of the worker within the window are counted; Cap1 keeps its previous
                ' value.
                lsw = "(cve146='" + vTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                vDIAS = gdtAUSENTISMOSc.Select(lsw).Length
                vCONCEPTOS("DDESC").Total = vDIAS
            End If
        Catch mierror As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of the worker with CLAVE_AUSENTISMO X in gdtDESCANSOSANTI into DIASX Total, with
    ''' the captured-value override and the PagoVigencia gate.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO
            Dim lsw As String

            Dim vDIAS As Integer : vDIAS = 0
            If vCONCEPTOS("DIASX").Capturado = True Then
                vCONCEPTOS("DIASX").Total = vCONCEPTOS("DIASX").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FecInicial As Date
                Dim FecFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FecInicial = vPERIODO.FechaCorteInicial
                    FecFinal = vPERIODO.FechaCorteFinal
                Else
                    FecInicial = vPERIODO.FechaInicial
                    FecFinal = vPERIODO.FechaFinal
                End If
                If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                    FecInicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' This filter has no date condition, so every type-X row of the worker in the
                ' table is counted whatever the window.
                lsw = "(CLAVE_TRABAJADOR='" + vTRABAJADOR.Clave.Trim + "') and (CLAVE_AUSENTISMO ='X')"
                vDIAS = gdtDESCANSOSANTI.Select(lsw).Length
                vCONCEPTOS("DIASX").Total = vDIAS
                Exit Function
            End If
        Catch mierror As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits vacation days into in-window rows of gdtVACACIONES (Cap1) and rows of
    ''' gdtVACACIONESANTI (Cap2), with Total as their sum; unlike the absence counters this runs
    ''' whatever PagoVigencia holds.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc : vTRABAJADOR = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO : vPERIODO = mPERIODO
            Dim lsw As String

            Dim vDIAS As Integer
            Dim vDIASA As Integer
            vDIAS = 0 : vDIASA = 0
            If vCONCEPTOS("DVAC").Capturado = True Then
                vCONCEPTOS("DVAC").Total = vCONCEPTOS("DVAC").Cap1
                Exit Function
            End If
            Dim FecInicial As Date
            Dim FecFinal As Date
            ' The window follows TipoCorteVacaciones, with the same cut-date or period-date choice
            ' and last-movement trimming as the other counters.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FecInicial = vPERIODO.FechaCorteInicial
                FecFinal = vPERIODO.FechaCorteFinal
            Else
                FecInicial = vPERIODO.FechaInicial
                FecFinal = vPERIODO.FechaFinal
            End If
            'CONDICIONES PARA PRIMER MOVIMIEN0TO 
            If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                FecInicial = vTRABAJADOR.FechaUltimoMov
            End If
            ' Type-V rows of the worker with fecha inside the inclusive window make up Cap1.
            lsw = "(CLAVE_TRABAJADOR = '" + vTRABAJADOR.Clave.Trim + "') and (fecha >= '" & Format(FecInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(FecFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            vDIAS = gdtVACACIONES.Select(lsw).Length
            ' The second count has no date bound, so all type-V rows of the worker in
            ' gdtVACACIONESANTI go into Cap2.
            lsw = "(CLAVE_TRABAJADOR = '" + vTRABAJADOR.Clave.Trim + "') and (CLAVE_AUSENTISMO ='V')"
            vDIASA = gdtVACACIONESANTI.Select(lsw).Length
            vCONCEPTOS("DVAC").Cap1 = vDIAS
            vCONCEPTOS("DVAC").Cap2 = vDIASA
            ' Total adds both counts; e.g. 3 rows in the window and 2 rows in the second table
            ' give Cap1 3, Cap2 2, Total 5, and c_DNOM uses only Cap1.
            vCONCEPTOS("DVAC").Total = vDIAS + vDIASA
        Catch mierror As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & mierror.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the payroll days DNOM from worked days, vacation and absence concepts and the SEPD
    ''' adjustment, and also mirrors absence Totals into Cap1 and recomputes DAUS, so it must follow
    ''' the counters and c_DVAC.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDA As Double : mDA = 0
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vPERIODO As CLS_PERIODO
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vDIASNOMINA As Double : vDIASNOMINA = 0
        Dim vDIASAUSENTISMO As Double : vDIASAUSENTISMO = 0
        Dim DTRA As Double : DTRA = 0
        Try
            vTRABAJADOR = mTRABAJADOR : vPERIODO = mPERIODO : vCONCEPTOS = mCONCEPTOS
            Dim FecInicial As Date
            Dim FecFinal As Date
            Dim mDIASVI As Integer : mDIASVI = 0
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FecInicial = vPERIODO.FechaCorteInicial
                FecFinal = vPERIODO.FechaCorteFinal
            Else
                FecInicial = vPERIODO.FechaInicial
                FecFinal = vPERIODO.FechaFinal
            End If
            'CONDICIONES PARA PRIMER MOVIMIEN0TO
            If vTRABAJADOR.FechaUltimoMov >= FecInicial And vTRABAJADOR.FechaUltimoMov <= FecFinal Then
                FecInicial = vTRABAJADOR.FechaUltimoMov
            End If
            Dim lsw As String
            lsw = "(CLAVE_TRABAJADOR = '" + vTRABAJADOR.Clave.Trim + "') and (fecha >= '" & Format(FecInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(FecFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            ' Type-V rows of the worker in gdtVACACIONESPERANT inside the vacation window are
            ' counted here and subtracted from DNOM at the end of either branch.
            mDIASVI = gdtVACACIONESPERANT.Select(lsw).Length
            ' A captured DNOM sets both DNOM and DVIG Totals to the captured Cap1 and skips
            ' everything below, including the final deduction and clamp.
            If vCONCEPTOS("DNOM").Capturado = True Then
                vCONCEPTOS("DNOM").Total = vCONCEPTOS("DNOM").Cap1
                vCONCEPTOS("DVIG").Total = vCONCEPTOS("DNOM").Cap1
                Exit Function
            End If
            'SI PAGA LA VIGENCIA
            If gPARAMS02.PagoVigencia = "SI" Then
                ' With PagoVigencia "SI" the base is worked days less the in-window vacation days
                ' of DVAC Cap1.
                vCONCEPTOS("DNOM").Total = vTRABAJADOR.DiasTrabajados - vCONCEPTOS("DVAC").Cap1
                DTRA = vCONCEPTOS("DNOM").Total
                ' vDIASNOMINA and vDIASAUSENTISMO are still zero in this branch, so this adds
                ' SEPD; e.g. 15 worked, 3 vacation, SEPD 1 and two gdtVACACIONESPERANT rows give
                ' 15 - 3 + 1 - 2 = 11.
                vCONCEPTOS("DNOM").Total = DTRA - (vDIASNOMINA + vDIASAUSENTISMO) + vCONCEPTOS("SEPD").Total

                'descuento
                vCONCEPTOS("DNOM").Total -= mDIASVI
            Else
                ' For an S-category period whose DVIG Total exceeds six, the base is fixed at 6
                ' plus SEPD instead of the worker's worked days.
                If Mid(vPERIODO.Categoria, 1, 1) = "S" And vCONCEPTOS("DVIG").Total > 6 Then
                    DTRA = 6 + vCONCEPTOS("SEPD").Total
                Else
                    DTRA = vTRABAJADOR.DiasTrabajados + vCONCEPTOS("SEPD").Total
                End If
                ' Days subtracted from the base are DVAC Cap1 plus the DIASC and DIASZ Totals;
                ' e.g. 15 worked, SEPD 0, 2 vacation, 1 DIASC and 0 DIASZ give 15 - 3 = 12.
                vDIASNOMINA = vCONCEPTOS("DVAC").Cap1 + vCONCEPTOS("DIASC").Total + vCONCEPTOS("DIASZ").Total
                vDIASAUSENTISMO = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total + vCONCEPTOS("DIASU").Total
                ' DNOM is the base less those days, before the cap and the clamp that follow.
                vCONCEPTOS("DNOM").Total = DTRA - vDIASNOMINA
                ' The S-category cap of six applies again after the subtraction, so the 12 of the
                ' example becomes 6 for such a period.
                If Mid(vPERIODO.Categoria, 1, 1) = "S" And vCONCEPTOS("DNOM").Total > 6 Then vCONCEPTOS("DNOM").Total = 6
                If vCONCEPTOS("DNOM").Total < 0 Then vCONCEPTOS("DNOM").Total = 0
                ' These copies make each absence concept's Cap1 equal its Total, so later readers
                ' of Cap1 see the final totals.
                vCONCEPTOS("DIASF").Cap1 = vCONCEPTOS("DIASF").Total
                vCONCEPTOS("DINCAP").Cap1 = vCONCEPTOS("DINCAP").Total
                vCONCEPTOS("DIASM").Cap1 = vCONCEPTOS("DIASM").Total
                vCONCEPTOS("DIAST").Cap1 = vCONCEPTOS("DIAST").Total
                vCONCEPTOS("DIASO").Cap1 = vCONCEPTOS("DIASO").Total
                vCONCEPTOS("DIASP").Cap1 = vCONCEPTOS("DIASP").Total
                vCONCEPTOS("DIASR").Cap1 = vCONCEPTOS("DIASR").Total
                vCONCEPTOS("DIASS").Cap1 = vCONCEPTOS("DIASS").Total
                vCONCEPTOS("DIASU").Cap1 = vCONCEPTOS("DIASU").Total
                vCONCEPTOS("DIASZ").Cap1 = vCONCEPTOS("DIASZ").Total
                ' DAUS is rebuilt as in c_DAUS from the absence concepts, now with their Cap1
                ' matching their Totals.
                vCONCEPTOS("DAUS").Cap1 = vCONCEPTOS("DIASF").Cap1 + vCONCEPTOS("DIASO").Cap1 + vCONCEPTOS("DIASP").Cap1 + vCONCEPTOS("DIASR").Cap1 + vCONCEPTOS("DIASS").Cap1 + vCONCEPTOS("DIASJ").Cap1 + vCONCEPTOS("DIASU").Cap1
                vCONCEPTOS("DAUS").Total = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total + vCONCEPTOS("DIASJ").Total + vCONCEPTOS("DIASU").Total
                'VIGENCIA SI ANALIZO
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Reached only when PagoVigencia is exactly "NO"; a captured DVIG then
                    ' replaces the computed DNOM with DVIG Total before the deduction.
                    If vCONCEPTOS("DVIG").Capturado = True Then
                        vCONCEPTOS("DNOM").Total = vCONCEPTOS("DVIG").Total
                    End If
                End If
                'descuento
                vCONCEPTOS("DNOM").Total -= mDIASVI
            End If
            ' The deduction of gdtVACACIONESPERANT days can push DNOM below zero; e.g. DNOM 1 with
            ' two such days gives -1, which is raised to 0.
            If vCONCEPTOS("DNOM").Total < 0 Then vCONCEPTOS("DNOM").Total = 0
        Catch mierror As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & vTRABAJADOR.Clave.Trim & "): " & mierror.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accumulates into concept 49 the Totals of listed P-type concepts and derives EX49 from it;
    ''' it reads DNOM and DPEND, so it must follow c_DNOM.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS : vCONCEPTOS = mCONCEPTOS
            ' CInt rounds to the nearest integer, with halves going to the even one; e.g. DNOM 6
            ' and DPEND 1.5 give 7.5, which becomes 8.
            Dim DIASXPS As Integer : DIASXPS = CInt(vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total)
            ' The daily rate is the UMA when concept 49 has AplicaUma "SI", otherwise the minimum
            ' wage; the product is truncated toward zero, so a rate of 100.5 over 7 days gives
            ' 703.5 and then 703.
            Dim VALOR As Double : VALOR = Decimal.Truncate(CDbl(IIf(vCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DIASXPS)

            ' Concept 49's Total is not reset before this loop, so each matching Total is added to
            ' whatever 49 already held.
            For Each item As CLS_CONCEPTO In mCONCEPTOS
                Dim pConcepto As String
                ' Spaces are removed from the parameter list before matching; e.g. a list of "01,
                ' 05," becomes ",01,05," and concept 05 is found as ",05,".
                pConcepto = (item.Clave.Trim & ",")
                ' InStr returns a position, and And with True (-1) keeps it nonzero, so the test
                ' passes when "key," appears as a whole entry in the list and TipoConcepto is P.
                ' Each key in ConceptosPrevisionSocial must be followed by a comma. A key does
                ' not match inside a longer key that ends with it.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & pConcepto) And item.TipoConcepto.Trim = "P" Then
                    vCONCEPTOS("49").Total += item.Total
                End If
            Next

            ' EX49 is the accumulated 49 Total plus the Exento of concept 45, so concept 45 must
            ' already carry its exempt part.
            vCONCEPTOS("EX49").Total = vCONCEPTOS("49").Total + vCONCEPTOS("45").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region


End Class
