' Computes the day-count concepts of one worker's pay period, such as absences, permits, rest days
' and vacation days, then the payable days and a capped social-welfare amount. Every result is
' written into the concept collection it is given, not returned. Each counting method uses a
' manually captured value first; otherwise it picks a date window from global parameters, narrows
' it to the worker's last movement date, and counts matching rows in a global DataTable. The
' aggregate methods read the Totals those counters leave behind. So the counters, DVAC and DIASC
' must run before c_DNOM_DiasDeNomina, and DNOM must run before c_49_PREVISION_SOCIAL_.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO
#Region "DETERMINA NUMERO DE DIAS DE INCAPACIDAD DEL PERIODO"
    ''' <summary>
    ''' Counts the type I, classification T incapacity rows for the worker in the window and stores
    ''' the count in both Cap1 and Total of DIAST. Like every function here, it never assigns a
    ''' return value, so callers receive Nothing and must read the concept collection instead.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            ' A captured concept wins: its Cap1 is copied to Total and no lookup is done. When
            ' DIAST is not captured and PagoVigencia is anything other than "NO", DIAST is left
            ' exactly as it was.
            If xCONCEPTOS("DIAST").Capturado Then
                xCONCEPTOS("DIAST").Total = xCONCEPTOS("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim FechaInicial, FechaFinal As Date

                    ' Incapacities have their own window switch: "A" selects the period's cut
                    ' dates, and any other value selects the period's start and end dates.
                    If (gPARAMS02.TipoCorteIncapacidades = "A") Then
                        FechaInicial = xDatosPeriodo.FechaCorteInicial
                        FechaFinal = xDatosPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = xDatosPeriodo.FechaInicial
                        FechaFinal = xDatosPeriodo.FechaFinal
                    End If
                    ' If the worker's last movement date falls inside the window, counting starts
                    ' from that date, so earlier rows are ignored. Example: for a window from day
                    ' 1 to day 15 and a last movement on day 10, only rows dated 10 through 15 are
                    ' counted. A movement outside the window leaves the window unchanged.
                    If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                        FechaInicial = xTRABAJADOR.FechaUltimoMov()
                    End If

                    ' Filter for DataTable.Select: single quotes in the worker key are doubled so
                    ' the key stays one string literal, and both date bounds are inclusive.
                    SQL = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave().Trim().Replace("'", "''") & "') and (FECHA>='" & Format(CDate(FechaInicial), "dd/MM/yyyy") & "' and FECHA<='" & Format(CDate(FechaFinal), "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    ' The number of matching rows is used directly as the day count; a worker with
                    ' no rows gets 0, which overwrites any earlier value.
                    Total = gdtINCAPACIDADES.Select(SQL).Length
                    ' For a period category whose first character is "S", the count is capped at
                    ' 6, so 8 rows become 6.
                    If (Mid(xDatosPeriodo.Categoria, 1, 1) = "S" And Total > 6) Then Total = 6
                    ' For a category starting with "Q", a worker whose CategoriaFactor is "C", and
                    ' PagoConfianza set, the cap is 15 instead; 20 rows become 15, and 12 rows
                    ' stay 12.
                    If (Mid(xDatosPeriodo.Categoria, 1, 1) = "Q" And xTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Total > 15) Then Total = 15
                    ' Writing Cap1 as well as Total lets c_DAUS_DiasDeAusentismos and
                    ' c_DNOM_DiasDeNomina sum the computed value through either field.
                    xCONCEPTOS("DIAST").Cap1 = Total
                    xCONCEPTOS("DIAST").Total = Total
                End If
            End If

        Catch ex As Exception
            ' Any exception is shown in a message box and then swallowed, so the calculation
            ' carries on with whatever DIAST held when the failure happened.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DIASO :D.V.DE PERMISOS SOLIDARIOS"
    ''' <summary>
    ''' Counts the type O rows in gdtFALTAS for the worker and stores the count in both Cap1 and
    ''' Total of DIASO. It follows the same captured-first and window rules as the incapacity
    ''' counter.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            If xCONCEPTOS("DIASO").Capturado Then
                xCONCEPTOS("DIASO").Total = xCONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim FechaInicial, FechaFinal As Date

                    ' The absence counters use TipoCorteAusentismo rather than the incapacity
                    ' switch, so the two windows can differ within the same period.
                    If (gPARAMS02.TipoCorteAusentismo = "A") Then
                        FechaInicial = xDatosPeriodo.FechaCorteInicial
                        FechaFinal = xDatosPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = xDatosPeriodo.FechaInicial
                        FechaFinal = xDatosPeriodo.FechaFinal
                    End If
                    If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                        FechaInicial = xTRABAJADOR.FechaUltimoMov()
                    End If
                    ' gdtFALTAS is filtered on its own worker-key and date columns, which differ
                    ' from those of the incapacity table; the type letter O selects this concept's
                    ' rows.
                    SQL = "(cve146='" & xTRABAJADOR.Clave().Trim().Replace("'", "''") & "') and (fha194>='" & Format(CDate(FechaInicial), "dd/MM/yyyy") & "' and fha194<='" & Format(CDate(FechaFinal), "dd/MM/yyyy") & "') and (tipo ='O')"

                    Total = gdtFALTAS.Select(SQL).Length
                    ' Here the cap of 6 depends on the worker's payroll-type key being "1", not on
                    ' the period category. For such a worker, 9 rows store 6.
                    If (xTRABAJADOR.ClaveTipoNomina().Trim() = "1" And Total > 6) Then Total = 6
                    xCONCEPTOS("DIASO").Cap1 = Total
                    xCONCEPTOS("DIASO").Total = Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DIASP :D.V.DE PERMISOS SIN SUELDO"
    ''' <summary>
    ''' Counts the type P rows in gdtFALTAS and stores them in both Cap1 and Total of DIASP; only
    ''' the type letter differs from the DIASO counter.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            If xCONCEPTOS("DIASP").Capturado Then
                xCONCEPTOS("DIASP").Total = xCONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim FechaInicial, FechaFinal As Date

                    If (gPARAMS02.TipoCorteAusentismo = "A") Then
                        FechaInicial = xDatosPeriodo.FechaCorteInicial
                        FechaFinal = xDatosPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = xDatosPeriodo.FechaInicial
                        FechaFinal = xDatosPeriodo.FechaFinal
                    End If
                    If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                        FechaInicial = xTRABAJADOR.FechaUltimoMov()
                    End If
                    SQL = "(cve146='" & xTRABAJADOR.Clave().Trim().Replace("'", "''") & "') and (fha194>='" & Format(CDate(FechaInicial), "dd/MM/yyyy") & "' and fha194<='" & Format(CDate(FechaFinal), "dd/MM/yyyy") & "') and (tipo ='P')"

                    Total = gdtFALTAS.Select(SQL).Length
                    ' Same payroll-type cap of 6 as DIASO; other payroll types keep the raw count.
                    If (xTRABAJADOR.ClaveTipoNomina().Trim() = "1" And Total > 6) Then
                        Total = 6
                    End If
                    xCONCEPTOS("DIASP").Cap1 = Total
                    xCONCEPTOS("DIASP").Total = Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DIASR :D.V. DE RETARDOS"
    ''' <summary>
    ''' Counts the type R rows in gdtFALTAS into DIASR. It uses the same window, the same narrowing
    ''' of the start date, and the same cap of 6 for payroll type "1" as the other gdtFALTAS
    ''' counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            If xCONCEPTOS("DIASR").Capturado Then
                xCONCEPTOS("DIASR").Total = xCONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim FechaInicial, FechaFinal As Date


                    If (gPARAMS02.TipoCorteAusentismo = "A") Then
                        FechaInicial = xDatosPeriodo.FechaCorteInicial
                        FechaFinal = xDatosPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = xDatosPeriodo.FechaInicial
                        FechaFinal = xDatosPeriodo.FechaFinal
                    End If
                    If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                        FechaInicial = xTRABAJADOR.FechaUltimoMov()
                    End If

                    SQL = "(cve146='" & xTRABAJADOR.Clave().Trim().Replace("'", "''") & "') and (fha194>='" & Format(CDate(FechaInicial), "dd/MM/yyyy") & "' and fha194<='" & Format(CDate(FechaFinal), "dd/MM/yyyy") & "') and (tipo ='R')"

                    ' A worker with no matching rows gets 0, and that 0 still overwrites any
                    ' previous Cap1 and Total.
                    Total = gdtFALTAS.Select(SQL).Length
                    If (xTRABAJADOR.ClaveTipoNomina().Trim() = "1" And Total > 6) Then
                        Total = 6
                    End If
                    xCONCEPTOS("DIASR").Cap1 = Total
                    xCONCEPTOS("DIASR").Total = Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DIASS : D.V. DE DIAS SUSPENDIDOS"
    ''' <summary>
    ''' Counts the type S rows in gdtFALTAS into DIASS; its rules match those of the other gdtFALTAS
    ''' counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            If xCONCEPTOS("DIASS").Capturado Then
                xCONCEPTOS("DIASS").Total = xCONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim FechaInicial, FechaFinal As Date

                    If (gPARAMS02.TipoCorteAusentismo = "A") Then
                        FechaInicial = xDatosPeriodo.FechaCorteInicial
                        FechaFinal = xDatosPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = xDatosPeriodo.FechaInicial
                        FechaFinal = xDatosPeriodo.FechaFinal
                    End If
                    If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                        FechaInicial = xTRABAJADOR.FechaUltimoMov()
                    End If
                    SQL = "(cve146='" & xTRABAJADOR.Clave().Trim().Replace("'", "''") & "') and (fha194>='" & Format(CDate(FechaInicial), "dd/MM/yyyy") & "' and fha194<='" & Format(CDate(FechaFinal), "dd/MM/yyyy") & "') and (tipo ='S')"
                    Total = gdtFALTAS.Select(SQL).Length
                    ' Example: payroll type "1" with 7 matching rows stores 6, while payroll type
                    ' "2" with 7 rows stores 7.
                    If (xTRABAJADOR.ClaveTipoNomina().Trim() = "1" And Total > 6) Then
                        Total = 6
                    End If
                    xCONCEPTOS("DIASS").Cap1 = Total
                    xCONCEPTOS("DIASS").Total = Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DAUS :DIAS DE AUSENTISMOS FALTAS,INCAPACIDADES,PERMISOS "
    ''' <summary>
    ''' When PagoVigencia is "NO", sums five absence concepts (DIASF, DIASO, DIASP, DIASR and DIASS)
    ''' into DAUS, separately for Cap1 and for Total. It runs no Select of its own and has no
    ''' captured-value check, so those concepts must already hold their values. Unlike
    ''' c_DNOM_DiasDeNomina, it leaves out DINCAP, DIASM and DIAST.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial, FechaFinal As Date

                If (gPARAMS02.TipoCorteAusentismo = "A") Then
                    FechaInicial = xDatosPeriodo.FechaCorteInicial
                    FechaFinal = xDatosPeriodo.FechaCorteFinal
                Else
                    FechaInicial = xDatosPeriodo.FechaInicial
                    FechaFinal = xDatosPeriodo.FechaFinal
                End If
                If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                    FechaInicial = xTRABAJADOR.FechaUltimoMov()
                End If
                ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give a DAUS of 4 in the
                ' field being summed.
                xCONCEPTOS("DAUS").Cap1 = xCONCEPTOS("DIASF").Cap1 + xCONCEPTOS("DIASO").Cap1 + _
                    xCONCEPTOS("DIASP").Cap1 + xCONCEPTOS("DIASR").Cap1 + _
                    xCONCEPTOS("DIASS").Cap1
                xCONCEPTOS("DAUS").Total = xCONCEPTOS("DIASF").Total + xCONCEPTOS("DIASO").Total + _
                    xCONCEPTOS("DIASP").Total + xCONCEPTOS("DIASR").Total + _
                    xCONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DIASC :D.V. DE PERMISOS CON SUELDO"
    ''' <summary>
    ''' Counts the type C rows in gdtAUSENTISMOSc into DIASC. Unlike the gdtFALTAS counters, it sets
    ''' only Total, leaves Cap1 untouched and applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            If xCONCEPTOS("DIASC").Capturado Then
                xCONCEPTOS("DIASC").Total = xCONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim SQL As String
                    Dim FechaInicial, FechaFinal As Date

                    If (gPARAMS02.TipoCorteAusentismo = "A") Then
                        FechaInicial = xDatosPeriodo.FechaCorteInicial
                        FechaFinal = xDatosPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = xDatosPeriodo.FechaInicial
                        FechaFinal = xDatosPeriodo.FechaFinal
                    End If
                    If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                        FechaInicial = xTRABAJADOR.FechaUltimoMov()
                    End If
                    SQL = "(cve146='" & xTRABAJADOR.Clave().Trim().Replace("'", "''") & "') and (fha194>='" & Format(CDate(FechaInicial), "dd/MM/yyyy") & "' and fha194<='" & Format(CDate(FechaFinal), "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' c_DNOM_DiasDeNomina subtracts this Total, together with DVAC, from worked
                    ' days before it takes off absences.
                    Total = gdtAUSENTISMOSc.Select(SQL).Length
                    xCONCEPTOS("DIASC").Total = Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DDESC :D.V. DE DIAS DE DESCANSO"
    ''' <summary>
    ''' Counts the type D rows in gdtAUSENTISMOSc into the Total of DDESC only, with no cap. It uses
    ''' the same captured-first and window rules as the other counters.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            If xCONCEPTOS("DDESC").Capturado Then
                xCONCEPTOS("DDESC").Total = xCONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim FechaInicial, FechaFinal As Date


                    If (gPARAMS02.TipoCorteAusentismo = "A") Then
                        FechaInicial = xDatosPeriodo.FechaCorteInicial
                        FechaFinal = xDatosPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = xDatosPeriodo.FechaInicial
                        FechaFinal = xDatosPeriodo.FechaFinal
                    End If
                    If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                        FechaInicial = xTRABAJADOR.FechaUltimoMov()
                    End If
                    SQL = "(cve146='" & xTRABAJADOR.Clave().Trim().Replace("'", "''") & "') and (fha194>='" & Format(CDate(FechaInicial), "dd/MM/yyyy") & "' and fha194<='" & Format(CDate(FechaFinal), "dd/MM/yyyy") & "') and (tipo ='D')"
                    ' No other function here reads DDESC, so its Total does not enter the
                    ' payable-day calculation.
                    Total = gdtAUSENTISMOSc.Select(SQL).Length
                    xCONCEPTOS("DDESC").Total = Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DIASX :D.V. DE DIAS DE DESCANSO X VACACIONES"
    ''' <summary>
    ''' Counts the type X rows in gdtAUSENTISMOSc into the Total of DIASX only. Like DDESC, it is
    ''' not read by c_DNOM_DiasDeNomina.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object

        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            If xCONCEPTOS("DIASX").Capturado Then
                xCONCEPTOS("DIASX").Total = xCONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim SQL As String
                    Dim FechaInicial, FechaFinal As Date

                    If (gPARAMS02.TipoCorteAusentismo = "A") Then
                        FechaInicial = xDatosPeriodo.FechaCorteInicial
                        FechaFinal = xDatosPeriodo.FechaCorteFinal
                    Else
                        FechaInicial = xDatosPeriodo.FechaInicial
                        FechaFinal = xDatosPeriodo.FechaFinal
                    End If
                    If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                        FechaInicial = xTRABAJADOR.FechaUltimoMov()
                    End If
                    SQL = "(cve146='" & xTRABAJADOR.Clave().Trim().Replace("'", "''") & "') and (fha194>='" & Format(CDate(FechaInicial), "dd/MM/yyyy") & "' and fha194<='" & Format(CDate(FechaFinal), "dd/MM/yyyy") & "') and (tipo ='X')"
                    Total = gdtAUSENTISMOSc.Select(SQL).Length
                    xCONCEPTOS("DIASX").Total = Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DVAC :D.V.DE VACACIONES"
    ''' <summary>
    ''' Counts vacation rows in gdtVACACIONES into the Total of DVAC. It has no PagoVigencia check,
    ''' so it runs in either payment mode, and it uses its own window switch, TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO

            Dim Total As Integer = 0
            If xCONCEPTOS("DVAC").Capturado Then
                xCONCEPTOS("DVAC").Total = xCONCEPTOS("DVAC").Cap1
            Else
                Dim SQL As String
                Dim FechaInicial, FechaFinal As Date
                If (gPARAMS02.TipoCorteVacaciones = "A") Then
                    FechaInicial = xDatosPeriodo.FechaCorteInicial
                    FechaFinal = xDatosPeriodo.FechaCorteFinal
                Else
                    FechaInicial = xDatosPeriodo.FechaInicial
                    FechaFinal = xDatosPeriodo.FechaFinal
                End If
                If ((xTRABAJADOR.FechaUltimoMov() >= FechaInicial) And (xTRABAJADOR.FechaUltimoMov() <= FechaFinal)) Then
                    FechaInicial = xTRABAJADOR.FechaUltimoMov()
                End If
                ' Vacation rows are matched on CLAVE_AUSENTISMO "V" instead of a tipo column; the
                ' key escaping and the inclusive date bounds are the same as in the incapacity
                ' filter.
                SQL = "(CLAVE_TRABAJADOR='" & xTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(CDate(FechaInicial), "dd/MM/yyyy") & "' and FECHA<='" & Format(CDate(FechaFinal), "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                Total = gdtVACACIONES.Select(SQL).Length
                ' c_DIAS_DiasVacaciones also writes DVAC.Total from another source, so whichever
                ' of the two runs last decides the value that DNOM reads.
                xCONCEPTOS("DVAC").Total = Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + ex.Message)
        End Try
    End Function
#End Region
#Region "DNOM :D.V. DIAS DE NOMINA"
    ''' <summary>
    ''' Derives the payable days (DNOM) from worked days minus paid leave and absences. It applies
    ''' three levels of precedence: a captured DNOM, then a captured DVIG, then the calculation. In
    ''' the calculated path without vigencia, it also rewrites the Cap1 fields of the absence
    ''' concepts and rebuilds DAUS, so it must run after every concept it reads. Unlike the
    ''' counters, it is not Overridable.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasLaborado As Double = 0
        Dim DiasAusentismo As Double = 0
        Dim DiasTrabajados As Double = 0
        Try
            xTRABAJADOR = mTRABAJADOR
            xCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also overwrites the Total of DVIG, keeping the two equal.
            If xCONCEPTOS("DNOM").Capturado Then
                xCONCEPTOS("DNOM").Total = xCONCEPTOS("DNOM").Cap1
                xCONCEPTOS("DVIG").Total = xCONCEPTOS("DNOM").Cap1
            Else
                ' A captured DVIG supplies its Total, not its Cap1, as the payable days.
                If xCONCEPTOS("DVIG").Capturado Then
                    xCONCEPTOS("DNOM").Total = xCONCEPTOS("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' Vigencia mode: payable days are worked days minus vacation days plus
                        ' SEPD. Example: 15 worked days, 3 vacation days and SEPD 1 give 12 and
                        ' then 13. DiasLaborado and DiasAusentismo are still 0 at this point, so
                        ' the middle subtraction removes nothing, and absences are not deducted in
                        ' this mode.
                        xCONCEPTOS("DNOM").Total = xTRABAJADOR.DiasTrabajados - xCONCEPTOS("DVAC").Total
                        DiasTrabajados = xCONCEPTOS("DNOM").Total
                        xCONCEPTOS("DNOM").Total = DiasTrabajados - (DiasLaborado + DiasAusentismo) + xCONCEPTOS("SEPD").Total
                    Else
                        ' Otherwise, SEPD is added to the worked days first, and then vacation
                        ' days plus paid-permit days (DIASC) are taken away.
                        DiasTrabajados = xTRABAJADOR.DiasTrabajados + xCONCEPTOS("SEPD").Total
                        DiasLaborado = xCONCEPTOS("DVAC").Total + xCONCEPTOS("DIASC").Total
                        DiasAusentismo = xCONCEPTOS("DIASF").Total _
                                       + xCONCEPTOS("DINCAP").Total _
                                       + xCONCEPTOS("DIASM").Total _
                                       + xCONCEPTOS("DIAST").Total _
                                       + xCONCEPTOS("DIASO").Total _
                                       + xCONCEPTOS("DIASP").Total _
                                       + xCONCEPTOS("DIASR").Total _
                                       + xCONCEPTOS("DIASS").Total
                        ' Clamped at 0 before absences are taken off; the final clamp after the If
                        ' catches a negative result from that later subtraction.
                        xCONCEPTOS("DNOM").Total = DiasTrabajados - DiasLaborado
                        If xCONCEPTOS("DNOM").Total < 0 Then xCONCEPTOS("DNOM").Total = 0
                        ' The Totals are copied into Cap1 for each of the eight absence concepts,
                        ' so both fields agree before DAUS is summed.
                        xCONCEPTOS("DIASF").Cap1 = xCONCEPTOS("DIASF").Total
                        xCONCEPTOS("DINCAP").Cap1 = xCONCEPTOS("DINCAP").Total
                        xCONCEPTOS("DIASM").Cap1 = xCONCEPTOS("DIASM").Total
                        xCONCEPTOS("DIAST").Cap1 = xCONCEPTOS("DIAST").Total
                        xCONCEPTOS("DIASO").Cap1 = xCONCEPTOS("DIASO").Total
                        xCONCEPTOS("DIASP").Cap1 = xCONCEPTOS("DIASP").Total
                        xCONCEPTOS("DIASR").Cap1 = xCONCEPTOS("DIASR").Total
                        xCONCEPTOS("DIASS").Cap1 = xCONCEPTOS("DIASS").Total
                        ' DAUS is rebuilt from eight concepts: DINCAP, DIASM and DIAST are added
                        ' to the five that c_DAUS_DiasDeAusentismos sums. This value therefore
                        ' replaces the one written there.
                        xCONCEPTOS("DAUS").Cap1 = xCONCEPTOS("DINCAP").Cap1 _
                                                + xCONCEPTOS("DIASM").Cap1 _
                                                + xCONCEPTOS("DIAST").Cap1 _
                                                + xCONCEPTOS("DIASF").Cap1 _
                                                + xCONCEPTOS("DIASO").Cap1 _
                                                + xCONCEPTOS("DIASP").Cap1 _
                                                + xCONCEPTOS("DIASR").Cap1 _
                                                + xCONCEPTOS("DIASS").Cap1
                        xCONCEPTOS("DAUS").Total = xCONCEPTOS("DINCAP").Total _
                                                + xCONCEPTOS("DIASM").Total _
                                                + xCONCEPTOS("DIAST").Total _
                                                + xCONCEPTOS("DIASF").Total _
                                                + xCONCEPTOS("DIASO").Total _
                                                + xCONCEPTOS("DIASP").Total _
                                                + xCONCEPTOS("DIASR").Total _
                                                + xCONCEPTOS("DIASS").Total
                        xCONCEPTOS("DAUS").Total = xCONCEPTOS("DIASF").Total _
                                                + xCONCEPTOS("DINCAP").Total _
                                                + xCONCEPTOS("DIASM").Total _
                                                + xCONCEPTOS("DIAST").Total _
                                                + xCONCEPTOS("DIASO").Total _
                                                + xCONCEPTOS("DIASP").Total _
                                                + xCONCEPTOS("DIASR").Total _
                                                + xCONCEPTOS("DIASS").Total

                        ' Example: 15 worked days, SEPD 0, DVAC 2 and DIASC 1 give 12. With DIASF
                        ' 1 and DIAST 2, DAUS is 3, and the payable days end at 9.
                        xCONCEPTOS("DNOM").Total = xCONCEPTOS("DNOM").Total - xCONCEPTOS("DAUS").Total
                    End If
                End If
            End If
            ' Applies in every branch, so a negative captured value or a negative DVIG Total also
            ' ends up stored in DNOM as 0.
            If xCONCEPTOS("DNOM").Total < 0 Then xCONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
            ' The message includes the worker key to show whose calculation failed; the error is
            ' then swallowed and the run continues.
            MessageBox.Show("c_DNOM_DiasDeNomina(" + xTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
#End Region
#Region "49 PREVISION SOCIAL "
    ''' <summary>
    ''' Adds the Totals of the listed perception concepts into concept 49, then stores in EX49 that
    ''' sum capped at a daily rate times the payable days plus DPEND. DNOM, DPEND and the listed
    ''' concepts must already be calculated.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                    As Object
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim xConc As CLS_CONCEPTO
            Dim DiasPrevision As Integer
            Dim CadenaP As String
            xCONCEPTOS = mCONCEPTOS
            ' DiasPrevision is an Integer, so a fractional sum is rounded to a whole number on
            ' assignment.
            DiasPrevision = xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total
            Dim MontoMensualDF As Double = 0
            ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf
            ' otherwise; Int drops the fraction. Example: a rate of 100.50 over 15 days gives
            ' 1507.5, stored as 1507.
            MontoMensualDF = Int(IIf(xCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasPrevision)
            ' Only perception concepts ("P") whose key, followed by a comma, appears in
            ' ConceptosPrevisionSocial are summed. Every key in that list therefore needs a
            ' trailing comma, the last one included. The key is searched with a leading comma
            ' too, so "1," does not match inside "21,".
            For Each xConc In mCONCEPTOS
                CadenaP = "," & xConc.Clave.Trim & ","
                ' Spaces are stripped from the list, so entries written as "1, 2," still match.
                If InStr("," & gPARAMS02.ConceptosPrevisionSocial.Replace(" ", ""), CadenaP) And xConc.TipoConcepto.Trim = "P" Then
                    ' Nothing here resets the Total of 49 first, so each matching Total is added
                    ' onto its current value.
                    xCONCEPTOS("49").Total += xConc.Total
                End If
            Next
            ' EX49 is the 49 total, capped at the monthly limit.
            xCONCEPTOS("EX49").Total = IIf(xCONCEPTOS("49").Total > MontoMensualDF, MontoMensualDF, xCONCEPTOS("49").Total)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function
#End Region
#Region "DIAS_DE_VACACIONES"
    ''' <summary>
    ''' Sets the Total of DVAC from a captured Cap1 or from the worker's own vacation-day count,
    ''' replacing what c_DVAC_DiasDeVacaciones stored.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                         As Object
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xDatosPeriodo As CLS_PERIODO = mPERIODO
            Dim Total As Integer = 0
            Dim DiasVacaciones As Integer
            If xCONCEPTOS("DVAC").Capturado Then
                ' A captured Cap1 of 0 does not overwrite Total, so an earlier DVAC value
                ' survives.
                If xCONCEPTOS("DVAC").Cap1 <> 0 Then
                    xCONCEPTOS("DVAC").Total = xCONCEPTOS("DVAC").Cap1
                End If
            Else
                DiasVacaciones = xTRABAJADOR.DiasVacaciones()
                ' Only a positive count is stored; a count of 0 or less leaves the Total of DVAC
                ' as it was.
                If DiasVacaciones > 0 Then
                    xCONCEPTOS("DVAC").Total = DiasVacaciones
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try
    End Function
#End Region
End Class
End Namespace
