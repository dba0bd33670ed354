' Computes day-count payroll concepts for one worker in one period and writes each result into
' entries of the concept collection (Cap1 and Total) instead of returning it. The counting
' functions build a DataTable.Select filter from the worker key, a date window and a one-letter
' type code, then count the matching rows in the global tables gdtFALTAS, gdtAUSENTISMOSc or
' gdtVACACIONES. The aggregating functions (DAUS, DNOM, DVIG, SEPD, 49) read the Totals that
' earlier calls left behind, so the call order decides their results. c_DNOM_DiasDeNomina reads
' SEPD, and c_SEPD_SeptimoDia reads DNOM, so those two depend on each other. The global
' gPARAMS02.PagoVigencia flag switches most of them between counting absences ("NO") and paying by
' vigency ("SI"). Errors are shown in a message box and swallowed, so any concept already written
' before the failure keeps its new value.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts type 'P' rows in gdtFALTAS for the worker inside the absence cut window. The count is
    ''' stored in DIASP Cap1 and Total. The function returns nothing useful; callers read the
    ''' concept entries.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object
        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X10 As CLS_PERIODO = mPERIODO
            Dim DIASP As Integer = 0
            ' A captured concept wins: its Cap1 becomes the Total and no counting is done. When
            ' PagoVigencia is not "NO" and the concept is not captured, DIASP is left as it was.
            If X("DIASP").Capturado Then
                X("DIASP").Total = X("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String
                    Dim X9 As Date
                    Dim X11 As Date
                    ' Cut type "A" uses the period's cut dates
                    ' (FechaCorteInicial/FechaCorteFinal); any other value uses the period's own
                    ' start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        X9 = X10.FechaCorteInicial
                        X11 = X10.FechaCorteFinal
                    Else
                        X9 = X10.FechaInicial
                        X11 = X10.FechaFinal
                    End If
                    ' If the worker's last movement falls inside the window, counting starts
                    ' there. Example: window 01–15 and last movement on the 10th gives rows from
                    ' the 10th to the 15th. A movement outside the window leaves the window
                    ' unchanged.
                    If X1.FechaUltimoMov >= X9 And X1.FechaUltimoMov <= X11 Then
                        X9 = X1.FechaUltimoMov
                    End If
                    ' Single quotes in the key are doubled so the key stays a valid string literal
                    ' in the Select expression. Dates are written as dd/MM/yyyy text, and both
                    ' ends of the range are inclusive.
                    Filtro = "(cve146='" & X1.Clave.Trim.Replace("'", "''") & "')" & " and " & "(fha194>='" & Format(X9, "dd/MM/yyyy") & "' and " & "fha194<='" & Format(X11, "dd/MM/yyyy") & "')" & " and " _
                               & "(tipo ='P')"
                    DIASP = gdtFALTAS.Select(Filtro).Length
                    ' For payroll type "1" the count is capped at six. Example: 8 matching rows
                    ' give 6, and 4 rows stay 4.
                    If X1.ClaveTipoNomina.Trim = "1" And DIASP > 6 Then
                        DIASP = 6
                    End If
                    X("DIASP").Cap1 = DIASP
                    X("DIASP").Total = DIASP

                End If
            End If
        Catch ex As Exception
            ' The exception is only displayed, so the calculation run goes on with DIASP holding
            ' whatever it had.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same flow as c_DIASP_DiasPermisoSinSueldo, but it counts type 'R' rows in gdtFALTAS into
    ''' DIASR, with the same six-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object
        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X10 As CLS_PERIODO = mPERIODO
            Dim DIASR As Integer = 0
            If X("DIASR").Capturado Then
                X("DIASR").Total = X("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String
                    Dim X9 As Date
                    Dim X11 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        X9 = X10.FechaCorteInicial
                        X11 = X10.FechaCorteFinal
                    Else
                        X9 = X10.FechaInicial
                        X11 = X10.FechaFinal
                    End If
                    If X1.FechaUltimoMov >= X9 And X1.FechaUltimoMov <= X11 Then
                        X9 = X1.FechaUltimoMov
                    End If
                    Filtro = "(cve146='" & X1.Clave.Trim.Replace("'", "''") & "')" & " and " & "(fha194>='" & Format(X9, "dd/MM/yyyy") & "' and " & "fha194<='" & Format(X11, "dd/MM/yyyy") & "')" & " and " _
                               & "(tipo ='R')"
                    DIASR = gdtFALTAS.Select(Filtro).Length
                    If X1.ClaveTipoNomina.Trim = "1" And DIASR > 6 Then
                        DIASR = 6
                    End If
                    X("DIASR").Cap1 = DIASR
                    X("DIASR").Total = DIASR

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same flow as c_DIASP_DiasPermisoSinSueldo, but it counts type 'S' rows in gdtFALTAS into
    ''' DIASS, with the same six-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object
        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X10 As CLS_PERIODO = mPERIODO
            Dim DIASS As Integer = 0
            If X("DIASS").Capturado Then
                X("DIASS").Total = X("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String
                    Dim X9 As Date
                    Dim X11 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        X9 = X10.FechaCorteInicial
                        X11 = X10.FechaCorteFinal
                    Else
                        X9 = X10.FechaInicial
                        X11 = X10.FechaFinal
                    End If
                    If X1.FechaUltimoMov >= X9 And X1.FechaUltimoMov <= X11 Then
                        X9 = X1.FechaUltimoMov
                    End If
                    Filtro = "(cve146='" & X1.Clave.Trim.Replace("'", "''") & "')" & " and " & "(fha194>='" & Format(X9, "dd/MM/yyyy") & "' and " & "fha194<='" & Format(X11, "dd/MM/yyyy") & "')" & " and " _
                               & "(tipo ='S')"
                    DIASS = gdtFALTAS.Select(Filtro).Length
                    If X1.ClaveTipoNomina.Trim = "1" And DIASS > 6 Then
                        DIASS = 6
                    End If
                    X("DIASS").Cap1 = DIASS
                    X("DIASS").Total = DIASS

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Adds the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS. It must run
    ''' after those five are computed, or it sums stale values. When PagoVigencia is not "NO", DAUS
    ''' is not touched.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object
        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X10 As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim X9 As Date
                Dim X11 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    X9 = X10.FechaCorteInicial
                    X11 = X10.FechaCorteFinal
                Else
                    X9 = X10.FechaInicial
                    X11 = X10.FechaFinal
                End If
                If X1.FechaUltimoMov >= X9 And X1.FechaUltimoMov <= X11 Then
                    X9 = X1.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately. A captured concept whose Cap1 differs from
                ' its Total therefore shows up differently in the two sums.
                X("DAUS").Cap1 = X("DIASF").Cap1 + X("DIASO").Cap1 + X("DIASP").Cap1 + X("DIASR").Cap1 + X("DIASS").Cap1
                X("DAUS").Total = X("DIASF").Total + X("DIASO").Total + X("DIASP").Total + X("DIASR").Total + X("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Counts type 'C' rows, but in gdtAUSENTISMOSc rather than gdtFALTAS. Unlike the FALTAS
    ''' counters, only Total is written, Cap1 is left alone, and there is no six-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object

        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X10 As CLS_PERIODO = mPERIODO
            Dim DIASC As Integer = 0
            If X("DIASC").Capturado Then
                X("DIASC").Total = X("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String
                    Dim X9 As Date
                    Dim X11 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        X9 = X10.FechaCorteInicial
                        X11 = X10.FechaCorteFinal
                    Else
                        X9 = X10.FechaInicial
                        X11 = X10.FechaFinal
                    End If
                    If X1.FechaUltimoMov >= X9 And X1.FechaUltimoMov <= X11 Then
                        X9 = X1.FechaUltimoMov
                    End If
                    Filtro = "(cve146='" & X1.Clave.Trim.Replace("'", "''") & "')" & " and " & "(fha194>='" & Format(X9, "dd/MM/yyyy") & "' and " & "fha194<='" & Format(X11, "dd/MM/yyyy") & "')" & " and " _
                               & "(tipo ='C')"
                    DIASC = gdtAUSENTISMOSc.Select(Filtro).Length
                    X("DIASC").Total = DIASC
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Counts type 'D' rows in gdtAUSENTISMOSc into DDESC.Total. It uses the same window and
    ''' capture rules as c_DIASC_DiasPermisoConSueldo and has no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object

        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X10 As CLS_PERIODO = mPERIODO
            Dim DDESC As Integer = 0
            If X("DDESC").Capturado Then
                X("DDESC").Total = X("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String
                    Dim X9 As Date
                    Dim X11 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        X9 = X10.FechaCorteInicial
                        X11 = X10.FechaCorteFinal
                    Else
                        X9 = X10.FechaInicial
                        X11 = X10.FechaFinal
                    End If
                    If X1.FechaUltimoMov >= X9 And X1.FechaUltimoMov <= X11 Then
                        X9 = X1.FechaUltimoMov
                    End If
                    Filtro = "(cve146='" & X1.Clave.Trim.Replace("'", "''") & "')" & " and " & "(fha194>='" & Format(X9, "dd/MM/yyyy") & "' and " & "fha194<='" & Format(X11, "dd/MM/yyyy") & "')" & " and " _
                               & "(tipo ='D')"
                    DDESC = gdtAUSENTISMOSc.Select(Filtro).Length
                    X("DDESC").Total = DDESC
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Counts type 'X' rows in gdtAUSENTISMOSc into DIASX.Total. It uses the same window and
    ''' capture rules as c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object

        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X10 As CLS_PERIODO = mPERIODO
            Dim DIASX As Integer = 0
            If X("DIASX").Capturado Then
                X("DIASX").Total = X("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String
                    Dim X9 As Date
                    Dim X11 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        X9 = X10.FechaCorteInicial
                        X11 = X10.FechaCorteFinal
                    Else
                        X9 = X10.FechaInicial
                        X11 = X10.FechaFinal
                    End If
                    If X1.FechaUltimoMov >= X9 And X1.FechaUltimoMov <= X11 Then
                        X9 = X1.FechaUltimoMov
                    End If
                    Filtro = "(cve146='" & X1.Clave.Trim.Replace("'", "''") & "')" & " and " & "(fha194>='" & Format(X9, "dd/MM/yyyy") & "' and " & "fha194<='" & Format(X11, "dd/MM/yyyy") & "')" & " and " _
                               & "(tipo ='X')"
                    DIASX = gdtAUSENTISMOSc.Select(Filtro).Length
                    X("DIASX").Total = DIASX
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days ('V') in gdtVACACIONES into DVAC.Total. The count runs whatever the
    ''' PagoVigencia setting is. The window follows TipoCorteVacaciones instead of
    ''' TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object

        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim X10 As CLS_PERIODO = mPERIODO
            Dim DVAC As Integer = 0
            If X("DVAC").Capturado Then
                X("DVAC").Total = X("DVAC").Cap1
            Else
                Dim Filtro As String
                Dim X9 As Date
                Dim X11 As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    X9 = X10.FechaCorteInicial
                    X11 = X10.FechaCorteFinal
                Else
                    X9 = X10.FechaInicial
                    X11 = X10.FechaFinal
                End If

                If X1.FechaUltimoMov >= X9 And X1.FechaUltimoMov <= X11 Then
                    X9 = X1.FechaUltimoMov
                End If
                ' This table uses different column names (CLAVE_TRABAJADOR, FECHA,
                ' CLAVE_AUSENTISMO), but the quote doubling and the inclusive dd/MM/yyyy range are
                ' built the same way.
                Filtro = "(CLAVE_TRABAJADOR='" & X1.Clave.Trim.Replace("'", "''") & "')" & " and " & "(FECHA>='" & Format(X9, "dd/MM/yyyy") & "' and " & "FECHA<='" & Format(X11, "dd/MM/yyyy") & "')" _
                          & " and (CLAVE_AUSENTISMO ='V')"
                DVAC = gdtVACACIONES.Select(Filtro).Length
                X("DVAC").Total = DVAC
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) from the worked days minus vacations, paid permissions and
    ''' absences. It reads DVAC, DIASC, SEPD and the eight absence concepts, so those must already
    ''' hold their Totals. In "NO" mode it also rewrites the absence Cap1 values and DAUS.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object
        Dim X1 As CLS_TRABAJADORc
        Dim X As CLS_COLLECTION_CONCEPTOS

        Dim aumento As Double = 0
        Dim Baja As Double = 0
        Dim TotalPeriodo As Double = 0

        Try
            X1 = mTRABAJADOR
            X = mCONCEPTOS
            ' A captured DNOM sets both DNOM and DVIG. If only DVIG is captured, DNOM copies
            ' DVIG's Total, so c_DVIG_DiasTrabajados must have run first.
            If X("DNOM").Capturado Then
                X("DNOM").Total = X("DNOM").Cap1
                X("DVIG").Total = X("DNOM").Cap1

            ElseIf X("DVIG").Capturado Then
                X("DNOM").Total = X("DVIG").Total

            Else
                ' In "SI" mode aumento and Baja are still zero, so DNOM equals DiasTrabajados −
                ' DVAC + SEPD. Example: 15 − 2 + 1 gives 14.
                If gPARAMS02.PagoVigencia = "SI" Then
                    X("DNOM").Total = X1.DiasTrabajados - X("DVAC").Total
                    TotalPeriodo = X("DNOM").Total

                    X("DNOM").Total = TotalPeriodo - (aumento + Baja) + X("SEPD").Total

                Else
                    ' In "NO" mode SEPD is added first, then vacations and paid permissions are
                    ' taken off. Example: 15 worked days, SEPD 0, DVAC 2 and DIASC 1 give 12.
                    TotalPeriodo = X1.DiasTrabajados + X("SEPD").Total
                    aumento = X("DVAC").Total + X("DIASC").Total
                    Baja = X("DIASF").Total + X("DINCAP").Total + X("DIASM").Total + X("DIAST").Total + X("DIASO").Total + X("DIASP").Total + X("DIASR").Total + X("DIASS").Total
                    X("DNOM").Total = TotalPeriodo - aumento

                    ' This clamp keeps the intermediate value at zero or more before the absences
                    ' are subtracted.
                    If X("DNOM").Total < 0 Then
                        X("DNOM").Total = 0
                    End If



                    ' Each absence Total is copied into its Cap1. Afterwards DAUS.Cap1 and
                    ' DAUS.Total come out equal, and later readers of Cap1 see the computed
                    ' values.
                    X("DIASF").Cap1 = X("DIASF").Total
                    X("DINCAP").Cap1 = X("DINCAP").Total
                    X("DIASM").Cap1 = X("DIASM").Total
                    X("DIAST").Cap1 = X("DIAST").Total
                    X("DIASO").Cap1 = X("DIASO").Total
                    X("DIASP").Cap1 = X("DIASP").Total
                    X("DIASR").Cap1 = X("DIASR").Total
                    X("DIASS").Cap1 = X("DIASS").Total

                    ' This DAUS sums eight concepts, including DINCAP, DIASM and DIAST, unlike the
                    ' five-concept sum in c_DAUS_DiasDeAusentismos. Whichever runs last decides
                    ' DAUS.
                    X("DAUS").Cap1 = X("DINCAP").Cap1 + X("DIASM").Cap1 + X("DIAST").Cap1 + X("DIASF").Cap1 + X("DIASO").Cap1 + X("DIASP").Cap1 + X("DIASR").Cap1 + X("DIASS").Cap1
                    X("DAUS").Total = X("DINCAP").Total + X("DIASM").Total + X("DIAST").Total + X("DIASF").Total + X("DIASO").Total + X("DIASP").Total + X("DIASR").Total + X("DIASS").Total
                    X("DAUS").Total = X("DIASF").Total + X("DINCAP").Total + X("DIASM").Total + X("DIAST").Total + X("DIASO").Total + X("DIASP").Total + X("DIASR").Total + X("DIASS").Total
                    ' Continuing the example, absences of DIASF 1 and DIASP 1 give DAUS 2, so DNOM
                    ' becomes 12 − 2 = 10.
                    X("DNOM").Total = X("DNOM").Total - X("DAUS").Total


                End If
            End If
            ' A final clamp for every branch. Example: 3 payroll days against 5 absences would
            ' give −2 and is set to 0.
            If X("DNOM").Total < 0 Then
                X("DNOM").Total = 0
            End If
        Catch ex As Exception

            MessageBox.Show("c_DNOM_DiasDeNomina(" & X1.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Adds the totals of selected perception concepts into concept 49 and mirrors the result into
    ''' EX49. The concepts being added must be computed before this runs.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                ) As Object
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasLaborados As Integer
            ' DNOM and DPEND are Doubles, so putting their sum into an Integer rounds away any
            ' fractional day.
            DiasLaborados = mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total

            Dim PREVISION_ As Double
            PREVISION_ = Decimal.Truncate(CDbl(IIf(mCONCEPTOS_("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasLaborados)
            Dim CLS_CONCEPTO_ As CLS_CONCEPTO
            Dim Clave_ As String
            ' Only perception concepts ("P") whose trimmed key is a whole comma-terminated entry of
            ' ConceptosPrevisionSocial are added. Each key in that list must therefore end with a
            ' comma, including the last one.
            For Each CLS_CONCEPTO_ In mCONCEPTOS
                ' Example: a list "1, 5," becomes ",1,5," once spaces are removed. Key "5" is
                ' searched as ",5," and found. Key "15" is searched as ",15," and not found.
                Clave_ = CLS_CONCEPTO_.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & Clave_) _
                        And CLS_CONCEPTO_.TipoConcepto.Trim = "P" Then
                    ' The totals are added onto whatever 49.Total already holds on entry; the
                    ' total is not reset here first.
                    mCONCEPTOS_("49").Total += CLS_CONCEPTO_.Total
                End If
            Next
            ' EX49 receives the accumulated total of 49.
            mCONCEPTOS_("EX49").Total = mCONCEPTOS_("49").Total

        Catch ex As Exception

            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets DVAC from a captured value or from the worker's vacation days. A captured Cap1 of zero,
    ''' or a non-positive DiasVacaciones, leaves DVAC.Total unchanged. The extra collections passed
    ''' in are not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                        ) As Object

        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DV As Integer
            If X("DVAC").Capturado Then
                If Not X("DVAC").Cap1 = 0 Then
                    X("DVAC").Total = X("DVAC").Cap1
                End If
            Else
                DV = X1.DiasVacaciones
                If DV > 0 Then
                    X("DVAC").Total = DV
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives the vigency days DVIG from the worked days minus vacations, paid permissions and
    ''' DPXP. It reads concepts that the counting functions fill, so it depends on their having run.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object

        Dim X1 As CLS_TRABAJADORc
        Dim X10 As CLS_PERIODO
        Dim X As CLS_COLLECTION_CONCEPTOS
        Dim X5 As Double = 0
        Dim X6 As Double = 0

        Try
            X1 = mTRABAJADOR
            X10 = mPERIODO
            X = mCONCEPTOS
            If X("DVIG").Capturado Then
                X("DVIG").Total = X("DVIG").Cap1
            Else
                ' X5 holds the days taken off DVIG. X6 holds the five absence concepts and is used
                ' only in the category check below.
                X5 = X("DVAC").Total + X("DIASC").Total + X("DPXP").Total
                X6 = X("DIASF").Total + X("DIASO").Total + X("DIASP").Total + X("DIASR").Total + X("DIASS").Total
                ' Example: 15 worked days with DVAC 2, DIASC 0 and DPXP 0 give DVIG 13.
                X("DVIG").Total = X1.DiasTrabajados - X5

                ' In "NO" mode, for a period whose category starts with "Q", absences above the
                ' worked days put DVIG back to the full worked days. Example: 16 absence days
                ' against 15 worked days gives DVIG 15.
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(X10.Categoria, 1, 1) = "Q" And X6 > X1.DiasTrabajados) Then
                    X("DVIG").Total = X1.DiasTrabajados
                End If
                ' Clamps DVIG at zero when deductions exceed the worked days.
                If X("DVIG").Total < 0 Then
                    X("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & X1.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives the seventh-day share as one sixth of the payroll days and also resets DAUS. It
    ''' needs DNOM and DVIG already computed, while c_DNOM_DiasDeNomina in turn reads SEPD.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        ) As Object

        Dim X1 As CLS_TRABAJADORc
        Try
            X1 = mTRABAJADOR
            Dim X10 As CLS_PERIODO = mPERIODO
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aa As Object
            If gPARAMS02.PagoVigencia = "NO" Then
                aa = X("DNOM").Total / 6
            Else
                aa = X("DVIG").Total / 6
            End If
            ' Cap1 takes one sixth of DNOM and Total takes one sixth of DVIG. Example: DVIG 12
            ' gives SEPD.Total 2, and DNOM 9 gives Cap1 1.5.
            X("SEPD").Cap1 = X("DNOM").Total / 6
            X("SEPD").Total = X("DVIG").Total / 6
            ' For a 7-day period no seventh day is added, so both values are set to zero.
            If X10.Dias = 7 Then
                X("SEPD").Cap1 = 0
                X("SEPD").Total = 0
            End If

            ' In "NO" mode DAUS is the eight-concept absence sum. In "SI" mode it is fixed at 7,
            ' overwriting any earlier sum.
            If gPARAMS02.PagoVigencia = "NO" Then
                X("DAUS").Total = X("DIASF").Total + X("DINCAP").Total + X("DIASM").Total + X("DIAST").Total + X("DIASO").Total + X("DIASP").Total + X("DIASR").Total + X("DIASS").Total
            Else
                X("DAUS").Total = 7
            End If

        Catch ex As Exception

            MessageBox.Show("c_SEPD_SeptimoDia (" & X1.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A nonzero Cap1 overrides DAUS even when the concept is not marked as captured. Otherwise
    ''' DAUS takes the worker's DiasAusentismo value. The extra collections passed in are not read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                        ) As Object

        Try
            Dim X1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim X As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (Not X("DAUS").Cap1 = 0) Or (X("DAUS").Capturado) Then
                X("DAUS").Total = X("DAUS").Cap1
            Else

                X("DAUS").Total = X1.DiasAusentismo

            End If
        Catch ex As Exception

            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function


End Class
