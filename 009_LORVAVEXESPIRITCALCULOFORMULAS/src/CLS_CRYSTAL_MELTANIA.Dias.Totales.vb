' Computes a worker's day-count payroll concepts for one period and combines them into payroll
' days and a social-provision amount. Each counting method takes a manually captured value when
' the concept is marked Capturado. Otherwise it counts the matching rows in one of the shared
' global tables: gdtINCAPACIDADES, gdtFALTAS, gdtAUSENTISMOSc or gdtVACACIONES. Rows are matched
' by worker key, date window and type letter, with the window set by the gPARAMS02 cut settings
' and the worker's last movement date. c_DAUS, c_DNOM and c_49 read the Totals the counting
' methods leave in CONCEPTOS, so those methods must run first. The functions return no value:
' every result is written into CONCEPTOS, and any exception is shown in a message box rather than
' rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CORE
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports LORVAVEX.ESPIRIT.WS.Calculos
Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO

#Region "***** SUELDOS, ASIGNACIONES, AYUDAS, SEPARACION, SEPARACION DEL E.U., DNOM... etc. *****"

    ''' <summary>
    ''' Counts T-classified incapacity days for the worker and stores the count in both Cap1 and
    ''' Total of DIAST. When PagoVigencia is anything other than "NO" and the concept was not
    ''' captured, DIAST is left exactly as it was.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Filtro As String
            Dim DFechaI As Date
            Dim DFechaF As Date
            Dim Total As Integer = 0

            ' A captured concept keeps the user's Cap1 as its Total, and no table is queried.
            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Incapacities choose their window with TipoCorteIncapacidades, while the
                    ' absence methods below use TipoCorteAusentismo. "A" selects the period's cut
                    ' dates, and any other value selects the period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        DFechaI = PERIODO.FechaCorteInicial
                        DFechaF = PERIODO.FechaCorteFinal
                    Else
                        DFechaI = PERIODO.FechaInicial
                        DFechaF = PERIODO.FechaFinal
                    End If

                    ' Moves the window start up to the last movement date when that date falls
                    ' inside the window. For example, a window of 01/03 to 15/03 with a movement
                    ' on 10/03 counts only 10/03 to 15/03. A movement date outside the window
                    ' leaves the window unchanged.
                    If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                        DFechaI = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Builds a DataTable.Select expression. The worker key is trimmed, and both
                    ' bounds are written as dd/MM/yyyy text literals and compared inclusively.
                    Filtro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " &
                             "(FECHA>='" & Format(DFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(DFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='I') and (clasificacion = 'T')"
                    ' Each matching row counts as one day, so duplicate rows for the same date are
                    ' counted twice. When no rows match, the result is 0.
                    Total = gdtINCAPACIDADES.Select(Filtro).Length

                    ' Workers whose trimmed payroll type is "1" are limited to 6 days. For
                    ' example, 8 matching rows become 6, while 4 rows stay 4.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then Total = 6

                    ' Cap1 is written as well as Total so that the Cap1 sums in c_DAUS and c_DNOM
                    ' see the computed count.
                    CONCEPTOS("DIAST").Cap1 = Total
                    CONCEPTOS("DIAST").Total = Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of type "O" in gdtFALTAS over the same window rules. The result is capped at
    ''' 6 for payroll type "1" and stored in Cap1 and Total of DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Filtro As String
            Dim DFechaI As Date
            Dim DFechaF As Date

            Dim Total As Integer = 0

            ' A captured value takes priority over the table count.
            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        DFechaI = PERIODO.FechaCorteInicial
                        DFechaF = PERIODO.FechaCorteFinal
                    Else
                        DFechaI = PERIODO.FechaInicial
                        DFechaF = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                        DFechaI = TRABAJADOR.FechaUltimoMov
                    End If

                    ' gdtFALTAS uses cve146 for the worker key and fha194 for the date. It is
                    ' shared with the P, R and S methods, which differ only in the tipo letter.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(DFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(DFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='O')"
                    ' One matching row counts as one day.
                    Total = gdtFALTAS.Select(Filtro).Length

                    ' The same payroll-type "1" limit of 6 days applies here as for incapacities.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then Total = 6
                    CONCEPTOS("DIASO").Cap1 = Total
                    CONCEPTOS("DIASO").Total = Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same algorithm as DIASO, but it counts gdtFALTAS rows of type "P" into DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Filtro As String
            Dim DFechaI As Date
            Dim DFechaF As Date

            Dim Total As Integer = 0

            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The window rule is the same as above: "A" takes the cut dates, and any other
                    ' value takes the period dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        DFechaI = PERIODO.FechaCorteInicial
                        DFechaF = PERIODO.FechaCorteFinal
                    Else
                        DFechaI = PERIODO.FechaInicial
                        DFechaF = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                        DFechaI = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Only the tipo letter "P" separates this filter from the other gdtFALTAS
                    ' counts.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(DFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(DFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='P')"
                    Total = gdtFALTAS.Select(Filtro).Length

                    ' For payroll type "1", a count of 9 becomes 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then Total = 6
                    CONCEPTOS("DIASP").Cap1 = Total
                    CONCEPTOS("DIASP").Total = Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same algorithm as DIASO, but it counts gdtFALTAS rows of type "R" into DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Filtro As String
            Dim DFechaI As Date
            Dim DFechaF As Date

            Dim Total As Integer = 0

            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        DFechaI = PERIODO.FechaCorteInicial
                        DFechaF = PERIODO.FechaCorteFinal
                    Else
                        DFechaI = PERIODO.FechaInicial
                        DFechaF = PERIODO.FechaFinal
                    End If

                    ' The window start is narrowed to the last movement date when that date lies
                    ' inside the window.
                    If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                        DFechaI = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Rows of type "R" for this worker key within the inclusive window are
                    ' selected.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(DFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(DFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='R')"
                    Total = gdtFALTAS.Select(Filtro).Length

                    ' Payroll type "1" is capped at 6 days, and both Cap1 and Total receive the
                    ' capped value.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then Total = 6
                    CONCEPTOS("DIASR").Cap1 = Total
                    CONCEPTOS("DIASR").Total = Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same algorithm as DIASO, but it counts gdtFALTAS rows of type "S" into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Filtro As String
            Dim DFechaI As Date
            Dim DFechaF As Date

            Dim Total As Integer = 0

            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        DFechaI = PERIODO.FechaCorteInicial
                        DFechaF = PERIODO.FechaCorteFinal
                    Else
                        DFechaI = PERIODO.FechaInicial
                        DFechaF = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                        DFechaI = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Rows of type "S" for this worker key within the inclusive window are
                    ' selected.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(DFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(DFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='S')"
                    Total = gdtFALTAS.Select(Filtro).Length

                    ' Payroll type "1" is capped at 6 days before the result is stored.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then Total = 6
                    CONCEPTOS("DIASS").Cap1 = Total
                    CONCEPTOS("DIASS").Total = Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Totals five absence concepts into DAUS. This only works after DIASO, DIASP, DIASR, DIASS and
    ''' DIASF have their values for this worker.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DFechaI As Date
            Dim DFechaF As Date

            ' When PagoVigencia is not "NO", DAUS is not touched.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    DFechaI = PERIODO.FechaCorteInicial
                    DFechaF = PERIODO.FechaCorteFinal
                Else
                    DFechaI = PERIODO.FechaInicial
                    DFechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                    DFechaI = TRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately from the same five concepts. For example,
                ' DIASF 1, DIASO 2, DIASP 0, DIASR 0 and DIASS 1 give a DAUS of 4.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts type "C" rows in gdtAUSENTISMOSc into DIASC. Unlike the gdtFALTAS counts, it has no
    ''' 6-day limit and writes only Total, leaving Cap1 as it was.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Filtro As String
            Dim DFechaI As Date
            Dim DFechaF As Date

            Dim Total As Integer = 0

            ' A captured DIASC keeps its Cap1 as Total.
            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        DFechaI = PERIODO.FechaCorteInicial
                        DFechaF = PERIODO.FechaCorteFinal
                    Else
                        DFechaI = PERIODO.FechaInicial
                        DFechaF = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                        DFechaI = TRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(DFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(DFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='C')"
                    ' This count comes from gdtAUSENTISMOSc, not gdtFALTAS, although the columns
                    ' cve146 and fha194 have the same names.
                    Total = gdtAUSENTISMOSc.Select(Filtro).Length

                    ' Only Total is set. c_DNOM subtracts this value together with DVAC when it
                    ' computes payroll days.
                    CONCEPTOS("DIASC").Total = Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "D" rows in gdtAUSENTISMOSc into DDESC's Total, with the same window and capture
    ''' rules and no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Filtro As String
            Dim DFechaI As Date
            Dim DFechaF As Date

            Dim Total As Integer = 0

            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        DFechaI = PERIODO.FechaCorteInicial
                        DFechaF = PERIODO.FechaCorteFinal
                    Else
                        DFechaI = PERIODO.FechaInicial
                        DFechaF = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                        DFechaI = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Rows of type "D" for this worker within the inclusive window are selected.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(DFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(DFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='D')"
                    Total = gdtAUSENTISMOSc.Select(Filtro).Length

                    CONCEPTOS("DDESC").Total = Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "X" rows in gdtAUSENTISMOSc into DIASX's Total, with the same window and capture
    ''' rules and no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Filtro As String
            Dim DFechaI As Date
            Dim DFechaF As Date

            Dim Total As Integer = 0

            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        DFechaI = PERIODO.FechaCorteInicial
                        DFechaF = PERIODO.FechaCorteFinal
                    Else
                        DFechaI = PERIODO.FechaInicial
                        DFechaF = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                        DFechaI = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Rows of type "X" for this worker within the inclusive window are selected.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                             "(fha194>='" & Format(DFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(DFechaF, "dd/MM/yyyy") & "') and " &
                             "(tipo ='X')"
                    Total = gdtAUSENTISMOSc.Select(Filtro).Length

                    CONCEPTOS("DIASX").Total = Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES into DVAC's Total. Unlike the other counters, it
    ''' runs whatever the value of PagoVigencia, and it picks its window with TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Filtro As String
            Dim DFechaI As Date
            Dim DFechaF As Date

            Dim Total As Integer = 0

            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else

                ' "A" selects the period's cut dates, and any other value selects the period
                ' dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    DFechaI = PERIODO.FechaCorteInicial
                    DFechaF = PERIODO.FechaCorteFinal
                Else
                    DFechaI = PERIODO.FechaInicial
                    DFechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= DFechaI And TRABAJADOR.FechaUltimoMov <= DFechaF Then
                    DFechaI = TRABAJADOR.FechaUltimoMov
                End If

                ' gdtVACACIONES is filtered on CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO = "V",
                ' not on the cve146 and fha194 columns.
                Filtro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " &
                         "(FECHA>='" & Format(DFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(DFechaF, "dd/MM/yyyy") & "') and " &
                         "(CLAVE_AUSENTISMO ='V')"
                ' Each matching vacation row counts as one day.
                Total = gdtVACACIONES.Select(Filtro).Length

                CONCEPTOS("DVAC").Total = Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days DNOM from days worked, SEPD, vacations and absences. It uses this
    ''' precedence: captured DNOM, then captured DVIG, then one of the two PagoVigencia formulas.
    ''' The result is floored at 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DVAC As Double = 0
        Dim DUSAUS As Double = 0
        Dim DIASDEL As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG's Total, which keeps the two equal.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                ' A captured DVIG supplies DNOM directly, and no absence arithmetic is done.
                If CONCEPTOS("DVIG").Capturado Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' Under PagoVigencia "SI", the locals DVAC and DUSAUS are still 0. The
                        ' result is therefore DiasTrabajados − DVAC Total + SEPD Total; for
                        ' example, 15 − 2 + 0 = 13.
                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        DIASDEL = CONCEPTOS("DNOM").Total
                        CONCEPTOS("DNOM").Total = DIASDEL - (DVAC + DUSAUS) + CONCEPTOS("SEPD").Total
                    Else
                        ' For example, with 15 days worked and SEPD 0, DIASDEL is 15.
                        DIASDEL = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                        ' Paid-leave days DIASC are subtracted together with vacations. With DVAC
                        ' 3 and DIASC 1, the value is 4, giving an interim DNOM of 11.
                        DVAC = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        DUSAUS = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DNOM").Total = DIASDEL - DVAC

                        ' This clamps the interim result before absences are subtracted.
                        If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

                        ' The final Totals are copied into Cap1, so the DAUS Cap1 sum below
                        ' matches the values actually subtracted, including captured ones.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                        ' The Cap1 sum covers eight concepts: DINCAP, DIASM and DIAST plus the
                        ' five absence counts. This is a wider set than the one summed in
                        ' c_DAUS_DiasDeAusentismos.
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 _
                                               + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total _
                                                + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total _
                                                + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        ' Continuing the example, DIASF 1 and DIAST 2 make DAUS 3, and 11 − 3
                        ' leaves DNOM at 8.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                    End If
                End If
            End If

            ' Absences larger than the remaining days would make DNOM negative. For example, 11 −
            ' 14 is forced to 0.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Totals of the configured perception concepts into concept 49 and mirrors the result
    ''' into EX49. It must run after DNOM and the listed concepts have their Totals.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' CInt rounds the fractional sum to the nearest integer, with halves going to the
            ' nearest even integer.
            Dim Dias As Integer = CInt(CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total)
            Dim Salario As Double = Math.Truncate(CDec(CDbl(IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * Dias))


            Dim Strg As String
            ' Loops over every concept in the collection, including 49 itself.
            For Each Ptr As CLS_CONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas makes the match whole-element only. For example, key
                ' "5" becomes ",5," and does not match inside ",15,".
                Strg = "," & Ptr.Clave.Trim & ","
                ' The setting has its spaces removed and a leading comma added. For example, "01,
                ' 05," becomes ",01,05,", in which ",05," is found. A non-zero InStr position
                ' counts as a match, and only concepts of type "P" are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), Strg) And Ptr.TipoConcepto.Trim = "P" Then
                    ' Adds on top of whatever Total concept 49 already held, so 49 is not reset by
                    ' this method.
                    CONCEPTOS("49").Total += Ptr.Total
                End If
            Next
            ' EX49 receives the same total as 49.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC's Total from either a captured value or the worker's vacation days. Zero inputs
    ''' are ignored, so an earlier DVAC Total survives.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVAC").Capturado Then
                ' A captured Cap1 of 0 leaves the existing Total in place instead of zeroing it.
                If CONCEPTOS("DVAC").Cap1 <> 0 Then CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                ' For an uncaptured DVAC, only a positive DiasVacaciones replaces the Total. For
                ' example, 0 or a negative number leaves it unchanged.
                Dim DIAS_VAC As Integer = TRABAJADOR.DiasVacaciones
                If DIAS_VAC > 0 Then CONCEPTOS("DVAC").Total = DIAS_VAC
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try
    End Function
#End Region


End Class
