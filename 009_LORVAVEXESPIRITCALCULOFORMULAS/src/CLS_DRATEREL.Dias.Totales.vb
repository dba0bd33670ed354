' Computes a worker's day counts for a payroll period and writes them into the shared concepts
' collection as Cap1 and Total values. The counting methods filter the global tables gdtFALTAS,
' gdtAUSENTISMOSc and gdtVACACIONES by worker key, row type and a date window, and the number of
' matching rows becomes the day count. That window comes from a gPARAMS02 cut-type switch and
' starts later if the worker's last movement date falls inside it. The aggregate methods (DAUS,
' DNOM, DVIG, SEPD, 49) add and subtract the Totals that other methods left in the same
' collection, so their results depend on the order in which they are called. Each method catches
' its own exceptions and shows them in a message box, keeping whatever it had already assigned.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.FUNCIONES_NOMINA
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MENSAJES_RH
Imports System.Data
Imports LORVAVEX.RH.PAGOS_ADICIONALES
Imports System.Linq

Imports MinetraCore.Cuentas
Imports MinetraLogic


Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

#Region "NUMERO_DE_DIAS"

    ''' <summary>
    ''' Counts gdtFALTAS rows for this worker with tipo 'P' inside the date window and stores the
    ''' count in both Cap1 and Total of DIASP. The count is capped at 6 when the worker's
    ''' ClaveTipoNomina is "1". The function returns no value; its result lives only in the
    ''' collection.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'numero de dias de permiso sin sueldo
        Try
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtPERIODO As CLS_PERIODO = mPERIODO
            Dim lNumeroDias As Integer = 0, strWHERE As String, FechaInicial As Date, FechaFinal As Date

            ' A captured value wins: its Cap1 is copied to Total and the table is not read. If the
            ' value is not captured and PagoVigencia is anything but "NO", DIASP is left exactly
            ' as it came in.
            If dtCONCEPTOS("DIASP").Capturado Then
                dtCONCEPTOS("DIASP").Total = dtCONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '02.03.2007

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        ' With TipoCorteAusentismo "A" the window uses the period's cut dates; any
                        ' other value uses the period's ordinary start and end dates.
                        FechaInicial = dtPERIODO.FechaCorteInicial
                        FechaFinal = dtPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = dtPERIODO.FechaInicial
                        FechaFinal = dtPERIODO.FechaFinal
                    End If

                    ' When the last movement date lies inside the window, the window starts there
                    ' instead. Example: window 1–15 and FechaUltimoMov on the 10th gives 10–15; a
                    ' movement on the 20th leaves 1–15.
                    If (dtTRABAJADOR.FechaUltimoMov >= FechaInicial And dtTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = dtTRABAJADOR.FechaUltimoMov
                    End If

                    'FIN

                    strWHERE = "(cve146='" & dtTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                    ' Both bounds are inclusive, the dates are written into the filter text as
                    ' dd/MM/yyyy, and the worker key is trimmed. Each matching row counts as one
                    ' day, so two rows on the same date count as two.
                    lNumeroDias = gdtFALTAS.Select(strWHERE).Length
                    'Validacion para maximo de faltas por Periodo
                    If dtTRABAJADOR.ClaveTipoNomina.Trim = "1" And lNumeroDias > 6 Then lNumeroDias = 6
                    ' The cap has already been applied here: 9 matching rows give 6 for nomina
                    ' type "1" and stay 9 for any other type. Writing Cap1 as well as Total lets
                    ' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina read the same number from
                    ' either field.
                    dtCONCEPTOS("DIASP").Cap1 = lNumeroDias
                    dtCONCEPTOS("DIASP").Total = lNumeroDias
                End If
            End If
        Catch ex As Exception
            ' The method name in the message identifies which concept failed. Assignments made
            ' before the exception are not undone.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as c_DIASP_DiasPermisoSinSueldo, but for gdtFALTAS rows with tipo 'R', storing
    ''' into DIASR with the same cap of 6 for nomina type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'numero de dias de retardo
        Try
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtPERIODO As CLS_PERIODO = mPERIODO
            Dim lNumeroDias As Integer = 0, strWHERE As String, FechaInicial As Date, FechaFinal As Date

            If dtCONCEPTOS("DIASR").Capturado Then
                dtCONCEPTOS("DIASR").Total = dtCONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '02.03.2007

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = dtPERIODO.FechaCorteInicial
                        FechaFinal = dtPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = dtPERIODO.FechaInicial
                        FechaFinal = dtPERIODO.FechaFinal
                    End If

                    If (dtTRABAJADOR.FechaUltimoMov >= FechaInicial And dtTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = dtTRABAJADOR.FechaUltimoMov
                    End If

                    'FIN

                    strWHERE = "(cve146='" & dtTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    ' Only rows of type 'R' are counted here. Rows of other types in the same
                    ' window go to the sibling counters.
                    lNumeroDias = gdtFALTAS.Select(strWHERE).Length
                    'Validacion para maximo de faltas por Periodo
                    If dtTRABAJADOR.ClaveTipoNomina.Trim = "1" And lNumeroDias > 6 Then lNumeroDias = 6
                    dtCONCEPTOS("DIASR").Cap1 = lNumeroDias
                    dtCONCEPTOS("DIASR").Total = lNumeroDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as c_DIASP_DiasPermisoSinSueldo, but for gdtFALTAS rows with tipo 'S', storing
    ''' into DIASS with the same cap of 6 for nomina type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'numero de dias de Suspendido
        Try
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtPERIODO As CLS_PERIODO = mPERIODO
            Dim lNumeroDias As Integer = 0, strWHERE As String, FechaInicial As Date, FechaFinal As Date

            If dtCONCEPTOS("DIASS").Capturado Then
                dtCONCEPTOS("DIASS").Total = dtCONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '02.03.2007

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = dtPERIODO.FechaCorteInicial
                        FechaFinal = dtPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = dtPERIODO.FechaInicial
                        FechaFinal = dtPERIODO.FechaFinal
                    End If

                    If (dtTRABAJADOR.FechaUltimoMov >= FechaInicial And dtTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = dtTRABAJADOR.FechaUltimoMov
                    End If

                    'FIN

                    strWHERE = "(cve146='" & dtTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                    ' Only rows of type 'S' are counted.
                    lNumeroDias = gdtFALTAS.Select(strWHERE).Length
                    'Validacion para maximo de faltas por Periodo
                    If dtTRABAJADOR.ClaveTipoNomina.Trim = "1" And lNumeroDias > 6 Then lNumeroDias = 6
                    dtCONCEPTOS("DIASS").Cap1 = lNumeroDias
                    dtCONCEPTOS("DIASS").Total = lNumeroDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DAUS Cap1 and Total to the sums of those fields across DIASF, DIASO, DIASP, DIASR and
    ''' DIASS, but only when PagoVigencia is "NO". It does not check whether DAUS was captured, so
    ''' it overwrites any captured value. Those five concepts must already hold their values.
    ''' Example: DIASF 2 and DIASP 1, the rest 0, gives DAUS 3.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'numero de dias de ausentismos
        Try
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtPERIODO As CLS_PERIODO = mPERIODO
            Dim FechaInicial As Date, FechaFinal As Date
            If gPARAMS02.PagoVigencia = "NO" Then
                '02.03.2007

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = dtPERIODO.FechaCorteInicial
                    FechaFinal = dtPERIODO.FechaCorteFinal
                Else
                    FechaInicial = dtPERIODO.FechaInicial
                    FechaFinal = dtPERIODO.FechaFinal
                End If

                If (dtTRABAJADOR.FechaUltimoMov >= FechaInicial And dtTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = dtTRABAJADOR.FechaUltimoMov
                End If

                'FIN
                dtCONCEPTOS("DAUS").Cap1 = dtCONCEPTOS("DIASF").Cap1 + dtCONCEPTOS("DIASO").Cap1 + dtCONCEPTOS("DIASP").Cap1 + dtCONCEPTOS("DIASR").Cap1 + dtCONCEPTOS("DIASS").Cap1 'CUALQUIER INCAPACIDAD
                ' Cap1 and Total are summed separately. When a counter was captured, its Cap1 and
                ' Total match, because that counter copied Cap1 into Total.
                dtCONCEPTOS("DAUS").Total = dtCONCEPTOS("DIASF").Total + dtCONCEPTOS("DIASO").Total + dtCONCEPTOS("DIASP").Total + dtCONCEPTOS("DIASR").Total + dtCONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'C' in the same kind of window as the gdtFALTAS
    ''' counters. There is no cap of 6, and only Total is written, so DIASC Cap1 keeps whatever it
    ''' held.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'numero de dias de permiso con sueldo
        Try
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtPERIODO As CLS_PERIODO = mPERIODO
            Dim lNumeroDias As Integer = 0, strWHERE As String, FechaInicial As Date, FechaFinal As Date

            If dtCONCEPTOS("DIASC").Capturado Then
                dtCONCEPTOS("DIASC").Total = dtCONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '02.03.2007

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = dtPERIODO.FechaCorteInicial
                        FechaFinal = dtPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = dtPERIODO.FechaInicial
                        FechaFinal = dtPERIODO.FechaFinal
                    End If

                    If (dtTRABAJADOR.FechaUltimoMov >= FechaInicial And dtTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = dtTRABAJADOR.FechaUltimoMov
                    End If

                    'FIN
                    strWHERE = "(cve146='" & dtTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' Reads gdtAUSENTISMOSc, not gdtFALTAS, with the same column names and date
                    ' filter.
                    lNumeroDias = gdtAUSENTISMOSc.Select(strWHERE).Length
                    dtCONCEPTOS("DIASC").Total = lNumeroDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as c_DIASC_DiasPermisoConSueldo for rows with tipo 'D', storing only DDESC
    ''' Total. The count runs only when DDESC is not captured and PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'numero de dias de descanso
        Try
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtPERIODO As CLS_PERIODO = mPERIODO
            Dim lNumeroDias As Integer = 0, strWHERE As String, FechaInicial As Date, FechaFinal As Date

            If dtCONCEPTOS("DDESC").Capturado Then
                dtCONCEPTOS("DDESC").Total = dtCONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '02.03.2007

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = dtPERIODO.FechaCorteInicial
                        FechaFinal = dtPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = dtPERIODO.FechaInicial
                        FechaFinal = dtPERIODO.FechaFinal
                    End If

                    If (dtTRABAJADOR.FechaUltimoMov >= FechaInicial And dtTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = dtTRABAJADOR.FechaUltimoMov
                    End If

                    'FIN

                    strWHERE = "(cve146='" & dtTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    ' Uncapped count of type 'D' rows for the worker in the window.
                    lNumeroDias = gdtAUSENTISMOSc.Select(strWHERE).Length
                    dtCONCEPTOS("DDESC").Total = lNumeroDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as c_DIASC_DiasPermisoConSueldo for rows with tipo 'X', storing only DIASX
    ''' Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'numero de dias de descanso trabajados
        Try
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtPERIODO As CLS_PERIODO = mPERIODO
            Dim lNumeroDias As Integer = 0, strWHERE As String, FechaInicial As Date, FechaFinal As Date

            If dtCONCEPTOS("DIASX").Capturado Then
                dtCONCEPTOS("DIASX").Total = dtCONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '02.03.2007

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = dtPERIODO.FechaCorteInicial
                        FechaFinal = dtPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = dtPERIODO.FechaInicial
                        FechaFinal = dtPERIODO.FechaFinal
                    End If

                    If (dtTRABAJADOR.FechaUltimoMov >= FechaInicial And dtTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                        FechaInicial = dtTRABAJADOR.FechaUltimoMov
                    End If

                    'FIN

                    strWHERE = "(cve146='" & dtTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    ' Uncapped count of type 'X' rows for the worker in the window.
                    lNumeroDias = gdtAUSENTISMOSc.Select(strWHERE).Length
                    dtCONCEPTOS("DIASX").Total = lNumeroDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtVACACIONES rows for the worker with CLAVE_AUSENTISMO 'V' into DVAC Total. Unlike
    ''' the other counters, it runs whatever PagoVigencia is. Its window follows TipoCorteVacaciones
    ''' rather than TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'nunmero de dias disfrutados de  VACACIONES
        Try
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtPERIODO As CLS_PERIODO = mPERIODO
            Dim lNumeroDias As Integer = 0, strWHERE As String, FechaInicial As Date, FechaFinal As Date

            If dtCONCEPTOS("DVAC").Capturado Then
                dtCONCEPTOS("DVAC").Total = dtCONCEPTOS("DVAC").Cap1
            Else
                ' "A" selects the period's cut dates; anything else selects the ordinary period
                ' dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = dtPERIODO.FechaCorteInicial
                    FechaFinal = dtPERIODO.FechaCorteFinal
                Else
                    FechaInicial = dtPERIODO.FechaInicial
                    FechaFinal = dtPERIODO.FechaFinal
                End If

                ' The window still moves to the last movement date when that date falls inside it.
                If (dtTRABAJADOR.FechaUltimoMov >= FechaInicial And dtTRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = dtTRABAJADOR.FechaUltimoMov
                End If

                ' This table uses its own column names (CLAVE_TRABAJADOR, FECHA, CLAVE_AUSENTISMO)
                ' instead of cve146, fha194 and tipo.
                strWHERE = "(CLAVE_TRABAJADOR='" & dtTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                lNumeroDias = gdtVACACIONES.Select(strWHERE).Length
                dtCONCEPTOS("DVAC").Total = lNumeroDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out DNOM Total through one of three exclusive paths, checked in this order: captured
    ''' DNOM, captured DVIG, PagoVigencia "SI", and then every other case. It clamps the result at
    ''' zero. It reads Totals left by the counters, by c_DVIG_DiasTrabajados and by
    ''' c_SEPD_SeptimoDia, so those must have run first to be reflected.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'numero de dias de nomina
        Dim dtTRABAJADOR As CLS_TRABAJADORc, dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim nFALTASAUSENCIAS As Double = 0
        Dim nINCAPACIDADES As Double = 0
        Dim nSuma As Double = 0
        Try
            dtTRABAJADOR = mTRABAJADOR
            dtCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also forces DVIG Total to the same number.
            If dtCONCEPTOS("DNOM").Capturado Then
                dtCONCEPTOS("DNOM").Total = dtCONCEPTOS("DNOM").Cap1
                dtCONCEPTOS("DVIG").Total = dtCONCEPTOS("DNOM").Cap1
            ElseIf dtCONCEPTOS("DVIG").Capturado Then
                ' Reads DVIG Total, not Cap1. This relies on c_DVIG_DiasTrabajados having already
                ' copied the captured Cap1 into Total.
                dtCONCEPTOS("DNOM").Total = dtCONCEPTOS("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' On this path both accumulators are still 0, so the result is DiasTrabajados −
                ' DVAC + SEPD. Example: 15 worked, 2 vacation and SEPD 2.5 give 15.5.
                dtCONCEPTOS("DNOM").Total = dtTRABAJADOR.DiasTrabajados - dtCONCEPTOS("DVAC").Total
                nSuma = dtCONCEPTOS("DNOM").Total
                dtCONCEPTOS("DNOM").Total = nSuma - (nFALTASAUSENCIAS + nINCAPACIDADES) + dtCONCEPTOS("SEPD").Total
            Else
                ' This branch handles every PagoVigencia other than "SI", including "NO" and
                ' empty.
                nSuma = dtTRABAJADOR.DiasTrabajados + dtCONCEPTOS("SEPD").Total
                ' Vacation and DIASC days are subtracted first. The absence concepts are
                ' subtracted later through DAUS.
                nFALTASAUSENCIAS = dtCONCEPTOS("DVAC").Total + dtCONCEPTOS("DIASC").Total
                nINCAPACIDADES = dtCONCEPTOS("DIASF").Total + dtCONCEPTOS("DINCAP").Total + dtCONCEPTOS("DIASM").Total + dtCONCEPTOS("DIAST").Total + dtCONCEPTOS("DIASO").Total + dtCONCEPTOS("DIASP").Total + dtCONCEPTOS("DIASR").Total + dtCONCEPTOS("DIASS").Total
                ' Intermediate clamp: 10 worked days against 12 vacation days gives 0 rather than
                ' −2 before the absences come off.
                dtCONCEPTOS("DNOM").Total = (nSuma - nFALTASAUSENCIAS)
                If dtCONCEPTOS("DNOM").Total < 0 Then dtCONCEPTOS("DNOM").Total = 0
                ' Copies each absence Total into its Cap1 so the DAUS Cap1 sum below matches the
                ' DAUS Total sum.
                dtCONCEPTOS("DIASF").Cap1 = dtCONCEPTOS("DIASF").Total
                dtCONCEPTOS("DINCAP").Cap1 = dtCONCEPTOS("DINCAP").Total
                dtCONCEPTOS("DIASM").Cap1 = dtCONCEPTOS("DIASM").Total
                dtCONCEPTOS("DIAST").Cap1 = dtCONCEPTOS("DIAST").Total
                dtCONCEPTOS("DIASO").Cap1 = dtCONCEPTOS("DIASO").Total
                dtCONCEPTOS("DIASP").Cap1 = dtCONCEPTOS("DIASP").Total
                dtCONCEPTOS("DIASR").Cap1 = dtCONCEPTOS("DIASR").Total
                dtCONCEPTOS("DIASS").Cap1 = dtCONCEPTOS("DIASS").Total

                ' DAUS here covers eight concepts: DINCAP, DIASM and DIAST in addition to the five
                ' summed by c_DAUS_DiasDeAusentismos.
                dtCONCEPTOS("DAUS").Cap1 = dtCONCEPTOS("DINCAP").Cap1 + dtCONCEPTOS("DIASM").Cap1 + dtCONCEPTOS("DIAST").Cap1 + dtCONCEPTOS("DIASF").Cap1 + dtCONCEPTOS("DIASO").Cap1 + dtCONCEPTOS("DIASP").Cap1 + dtCONCEPTOS("DIASR").Cap1 + dtCONCEPTOS("DIASS").Cap1 'CUALQUIER INCAPACIDAD
                dtCONCEPTOS("DAUS").Total = dtCONCEPTOS("DINCAP").Total + dtCONCEPTOS("DIASM").Total + dtCONCEPTOS("DIAST").Total + dtCONCEPTOS("DIASF").Total + dtCONCEPTOS("DIASO").Total + dtCONCEPTOS("DIASP").Total + dtCONCEPTOS("DIASR").Total + dtCONCEPTOS("DIASS").Total
                dtCONCEPTOS("DAUS").Total = dtCONCEPTOS("DIASF").Total + dtCONCEPTOS("DINCAP").Total + dtCONCEPTOS("DIASM").Total + dtCONCEPTOS("DIAST").Total + dtCONCEPTOS("DIASO").Total + dtCONCEPTOS("DIASP").Total + dtCONCEPTOS("DIASR").Total + dtCONCEPTOS("DIASS").Total

                ' Example: 15 worked, SEPD 0, DVAC 2 and DIASC 1 give 12. DIASF 2 and DIASP 1 then
                ' give DAUS 3, so DNOM is 9.
                dtCONCEPTOS("DNOM").Total = dtCONCEPTOS("DNOM").Total - dtCONCEPTOS("DAUS").Total
            End If

            ' Final clamp, applied on every path, so DNOM Total never leaves here negative.
            If dtCONCEPTOS("DNOM").Total < 0 Then dtCONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & dtTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds into concept 49's Total the Totals of the type "P" concepts listed in
    ''' gPARAMS02.ConceptosPrevisionSocial. It then sets EX49 to that amount, limited to a daily
    ''' rate times the DNOM plus DPEND days. Because 49 is added to and not reset, whatever it held
    ''' on entry stays in the sum, and calling the method twice adds the listed concepts twice.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim nDiasDNOM As Integer
        Dim concepto As CLS_CONCEPTO
        Dim nCAMPO As String

        Try
            dtCONCEPTOS = mCONCEPTOS

            ' CInt rounds to the nearest whole number with ties going to the even one: 14.5 days
            ' become 14 and 15.5 become 16.
            nDiasDNOM = CInt(dtCONCEPTOS("DNOM").Total + dtCONCEPTOS("DPEND").Total)
            ' The rate is UMA_Diario when concept 49's AplicaUma is "SI", otherwise
            ' SalarioMinimoDf. Decimal.Truncate drops the fraction of the product: 100.5 × 15 =
            ' 1507.5 gives 1507.
            Dim PrevSocial As Double = Decimal.Truncate(CDbl(IIf(dtCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * nDiasDNOM)

            ' Scans the whole collection, so concept 49 itself is added if it is listed and typed
            ' "P".
            For Each concepto In mCONCEPTOS
                ' Every key in the list, the last one included, must be followed by a comma,
                ' since the search is for a comma, the key and a comma in the list with a
                ' comma put in front and spaces left out.
                nCAMPO = "," & Replace(concepto.Clave.Trim, " ", "") & ","

                ' InStr returns a position, and And with the Boolean works bitwise: True is −1, so
                ' a found key stays nonzero, while False or a missing key gives 0. Example: the
                ' list "01, 05," becomes ",01,05," and key "05" matches ",05,", but key "5" does
                ' not.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), nCAMPO) And concepto.TipoConcepto.Trim = "P") Then
                    dtCONCEPTOS("49").Total += concepto.Total
                End If
            Next

            ' EX49 is set to the amount of 49, up to the PrevSocial limit.
            dtCONCEPTOS("EX49").Total = dtCONCEPTOS("49").Total
            ' Example: 49 at 2000 with a limit of 1507 gives EX49 1507. At 900, EX49 stays 900.
            If dtCONCEPTOS("EX49").Total > PrevSocial Then dtCONCEPTOS("EX49").Total = PrevSocial
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTOS DE DIAS"

    ''' <summary>
    ''' Replaces DVAC Total with either a captured nonzero Cap1 or the worker's DiasVacaciones when
    ''' that is positive. A captured zero, or a non-positive DiasVacaciones, leaves DVAC Total as it
    ''' was, including any count c_DVAC_DiasDeVacaciones stored.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'numero de dias de VACACIONES
        Try
            Dim liDias As Integer
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If dtCONCEPTOS("DVAC").Capturado Then
                If dtCONCEPTOS("DVAC").Cap1 <> 0 Then dtCONCEPTOS("DVAC").Total = dtCONCEPTOS("DVAC").Cap1
            Else
                liDias = dtTRABAJADOR.DiasVacaciones
                If liDias > 0 Then dtCONCEPTOS("DVAC").Total = liDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG Total to the days worked minus vacation-type days (DVAC, DIASC, DPXP), clamped at
    ''' zero. A captured DVIG takes its Cap1 and returns at once. The absence concepts are never
    ''' subtracted here. They only matter in the Q-category check.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'NUMERO DE DIAS DE VIGENCIA EN PAGADOS
        Dim dtTRABAJADOR As CLS_TRABAJADORc, dtPERIODO As CLS_PERIODO, dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim nVacaciones As Double = 0
        Dim nAusentismos As Double = 0
        Try
            dtTRABAJADOR = mTRABAJADOR
            dtPERIODO = mPERIODO
            dtCONCEPTOS = mCONCEPTOS
            If dtCONCEPTOS("DVIG").Capturado Then
                dtCONCEPTOS("DVIG").Total = dtCONCEPTOS("DVIG").Cap1
                Exit Function
            End If
            ' These Totals must already be set, since each missing count simply leaves its Total
            ' as it stood.
            nVacaciones = dtCONCEPTOS("DVAC").Total + dtCONCEPTOS("DIASC").Total + dtCONCEPTOS("DPXP").Total
            nAusentismos = dtCONCEPTOS("DIASF").Total + dtCONCEPTOS("DIASO").Total + dtCONCEPTOS("DIASP").Total + dtCONCEPTOS("DIASR").Total + dtCONCEPTOS("DIASS").Total

            dtCONCEPTOS("DVIG").Total = dtTRABAJADOR.DiasTrabajados - nVacaciones

            'VALIDA SI SE DEBEN DESCONTAR LAS FALTAS DEL DIAS VIGENTE
            If gPARAMS02.PagoVigencia = "NO" And Mid(dtPERIODO.Categoria, 1, 1) = "Q" Then
                ' Applies only when PagoVigencia is "NO" and Categoria starts with "Q". If the
                ' absence sum exceeds the days worked, DVIG is reset to the full DiasTrabajados,
                ' which undoes the vacation subtraction. Example: 15 worked, 3 vacation and 16
                ' absences give 15 instead of 12.
                If nAusentismos > dtTRABAJADOR.DiasTrabajados Then dtCONCEPTOS("DVIG").Total = dtTRABAJADOR.DiasTrabajados
            End If

            ' Example: 15 worked and 16 vacation days give −1, which becomes 0.
            If dtCONCEPTOS("DVIG").Total < 0 Then dtCONCEPTOS("DVIG").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & dtTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTOS QUE CONSIDERAN PERIODOS"

    ''' <summary>
    ''' Sets SEPD to one sixth of the current days (Cap1 from DNOM, Total from DVIG), or to zero for
    ''' a 7-day period. It then recomputes DAUS Total. c_DNOM_DiasDeNomina adds SEPD Total, and this
    ''' method reads DNOM Total, so each uses whatever the other left in the collection at call
    ''' time.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CALCULA EL CONCEPTO SEPTIMO DIA
        Dim dtTRABAJADOR As CLS_TRABAJADORc

        Try
            dtTRABAJADOR = mTRABAJADOR
            Dim dtPERIODO As CLS_PERIODO = mPERIODO
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Floating division with no rounding: DNOM 12 gives 2, and DVIG 14 gives about 2.333.
            dtCONCEPTOS("SEPD").Cap1 = (dtCONCEPTOS("DNOM").Total) / (6)
            dtCONCEPTOS("SEPD").Total = dtCONCEPTOS("DVIG").Total / 6

            ' For a 7-day period both values are zero, whatever DNOM and DVIG hold.
            If dtPERIODO.Dias = 7 Then
                dtCONCEPTOS("SEPD").Cap1 = 0
                dtCONCEPTOS("SEPD").Total = 0
            End If

            ' With "NO" DAUS becomes the same eight-concept sum used in c_DNOM_DiasDeNomina. Any
            ' other PagoVigencia sets a fixed 7, whatever was recorded.
            If gPARAMS02.PagoVigencia = "NO" Then
                dtCONCEPTOS("DAUS").Total = dtCONCEPTOS("DIASF").Total + dtCONCEPTOS("DINCAP").Total + dtCONCEPTOS("DIASM").Total + dtCONCEPTOS("DIAST").Total + dtCONCEPTOS("DIASO").Total + dtCONCEPTOS("DIASP").Total + dtCONCEPTOS("DIASR").Total + dtCONCEPTOS("DIASS").Total 'CUALQUIER INCAPACIDAD
            Else
                dtCONCEPTOS("DAUS").Total = 7 'CUALQUIER INCAPACIDAD DE 7 DIAS 
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & dtTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "CONCEPTOS DE AUSENTISMOS"

    'USO EN DIAS DE AGUINALDO
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'numero de dias de ausentismos
        Try
            ' Uses DAUS Cap1 whenever it is nonzero or captured, otherwise the worker's
            ' DiasAusentismo. Because c_DNOM_DiasDeNomina and c_DAUS_DiasDeAusentismos write DAUS
            ' Cap1, a nonzero sum left by either one is what lands in Total here.
            Dim dtTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dtCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If dtCONCEPTOS("DAUS").Cap1 <> 0 Or dtCONCEPTOS("DAUS").Capturado Then
                dtCONCEPTOS("DAUS").Total = dtCONCEPTOS("DAUS").Cap1
            Else
                dtCONCEPTOS("DAUS").Total = dtTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
