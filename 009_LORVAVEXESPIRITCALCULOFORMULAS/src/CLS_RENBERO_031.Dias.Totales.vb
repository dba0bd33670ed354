' Computes day-count payroll concepts for one worker and one period, writing each result into the
' shared concept collection by key (DIAST, DIASO, DIASP, DIASR, DIASS, DIASC, DDESC, DIASX, DVAC,
' DAUS, DNOM, 49). A concept flagged Capturado keeps its manually captured Cap1 as its Total.
' Otherwise most methods build a date window from the period and the worker's last movement, count
' matching rows in a global absence table, and store that count. c_DAUS and c_DNOM only read
' Totals that other methods wrote, so they must run after the individual day counts. c_49 must run
' after DNOM. None of the methods returns a value; every result lives in the concept collection,
' and any exception is shown in a message box and swallowed.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.MODELOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_XML

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismo As Integer = 0

            ' A captured concept always wins: Total mirrors Cap1 and no table lookup happens.
            If Co("DIAST").Capturado Then
                Co("DIAST").Total = Co("DIAST").Cap1
            Else
                ' Any PagoVigencia other than "NO" leaves both Cap1 and Total at whatever they
                ' held before.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strSQL As String
                    Dim fechaIni As Date
                    Dim fechaFin As Date

                    ' With "A" the period's cut-off dates form the window; any other value uses
                    ' the period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fechaIni = Pe.FechaCorteInicial
                        fechaFin = Pe.FechaCorteFinal
                    Else
                        fechaIni = Pe.FechaInicial
                        fechaFin = Pe.FechaFinal
                    End If

                    ' The window start moves to the worker's last movement date only when that
                    ' date falls inside the window, inclusive at both ends. For example, with a
                    ' window from 1 to 15 and a movement on the 10th, only days 10 through 15 are
                    ' counted.
                    If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                        fechaIni = Tr.FechaUltimoMov
                    End If

                    ' The worker key is trimmed and both dates are written as dd/MM/yyyy into a
                    ' DataTable filter expression; the bounds are inclusive.
                    strSQL = "(CLAVE_TRABAJADOR='" & Tr.Clave.Trim & "') and (FECHA>='" & Format(fechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    ' Each matching row counts as one day, so the day count is the length of the
                    ' array returned by Select.
                    intDiasAusentismo = gdtINCAPACIDADES.Select(strSQL).Length

                    ' Periods whose category starts with "S" are capped at 6 days. For example, 8
                    ' matching rows become 6.
                    If Mid(Pe.Categoria, 1, 1) = "S" And intDiasAusentismo > 6 Then
                        intDiasAusentismo = 6
                    End If

                    ' Periods whose category starts with "Q" are capped at 15 days, but only for
                    ' factor category "C" when PagoConfianza is set. For example, 18 rows become
                    ' 15, while a worker in another category keeps 18.
                    If Mid(Pe.Categoria, 1, 1) = "Q" And Tr.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And intDiasAusentismo > 15 Then
                        intDiasAusentismo = 15
                    End If

                    ' Cap1 is written as well as Total, so c_DNOM and c_DAUS can read the computed
                    ' count from either field.
                    Co("DIAST").Cap1 = intDiasAusentismo
                    Co("DIAST").Total = intDiasAusentismo
                End If
            End If
        Catch ex As Exception
            ' After a failure the concept keeps its earlier values and the calculation carries on
            ' with the next method.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts days of tipo O in gdtFALTAS inside the absence window; it follows the same captured /
    ''' PagoVigencia / window pattern as c_DIAST.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismo As Integer = 0

            If Co("DIASO").Capturado Then
                Co("DIASO").Total = Co("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strSQL As String
                    Dim fechaIni As Date
                    Dim fechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaIni = Pe.FechaCorteInicial
                        fechaFin = Pe.FechaCorteFinal
                    Else
                        fechaIni = Pe.FechaInicial
                        fechaFin = Pe.FechaFinal
                    End If

                    If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                        fechaIni = Tr.FechaUltimoMov
                    End If

                    ' This filter uses the columns cve146 and fha194 of gdtFALTAS in place of the
                    ' worker-key and date columns used for incapacities.
                    strSQL = "(cve146='" & Tr.Clave.Trim & "') and (fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='O')"
                    intDiasAusentismo = gdtFALTAS.Select(strSQL).Length

                    ' This cap depends on the payroll-type key "1" rather than on the period
                    ' category. For example, 7 rows become 6 for type "1" and stay 7 for any other
                    ' type.
                    If Tr.ClaveTipoNomina.Trim = "1" And intDiasAusentismo > 6 Then
                        intDiasAusentismo = 6
                    End If

                    Co("DIASO").Cap1 = intDiasAusentismo
                    Co("DIASO").Total = intDiasAusentismo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as c_DIASO, but counts gdtFALTAS rows with tipo P into DIASP, capped at 6 for
    ''' payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismo As Integer = 0

            If Co("DIASP").Capturado Then
                Co("DIASP").Total = Co("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strSQL As String
                    Dim fechaIni As Date
                    Dim fechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaIni = Pe.FechaCorteInicial
                        fechaFin = Pe.FechaCorteFinal
                    Else
                        fechaIni = Pe.FechaInicial
                        fechaFin = Pe.FechaFinal
                    End If

                    If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                        fechaIni = Tr.FechaUltimoMov
                    End If

                    ' Only the tipo letter differs from the DIASO filter, so a row is counted by
                    ' exactly one of these methods according to its tipo.
                    strSQL = "(cve146='" & Tr.Clave.Trim & "') and (fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='P')"
                    intDiasAusentismo = gdtFALTAS.Select(strSQL).Length

                    If Tr.ClaveTipoNomina.Trim = "1" And intDiasAusentismo > 6 Then
                        intDiasAusentismo = 6
                    End If
                    Co("DIASP").Cap1 = intDiasAusentismo
                    Co("DIASP").Total = intDiasAusentismo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as c_DIASO, but counts gdtFALTAS rows with tipo R into DIASR, again capped at 6
    ''' for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismo As Integer = 0

            If Co("DIASR").Capturado Then
                Co("DIASR").Total = Co("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strSQL As String
                    Dim fechaIni As Date
                    Dim fechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaIni = Pe.FechaCorteInicial
                        fechaFin = Pe.FechaCorteFinal
                    Else
                        fechaIni = Pe.FechaInicial
                        fechaFin = Pe.FechaFinal
                    End If

                    If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                        fechaIni = Tr.FechaUltimoMov
                    End If

                    ' The window and trimmed key are built the same way as in the other gdtFALTAS
                    ' lookups.
                    strSQL = "(cve146='" & Tr.Clave.Trim & "') and (fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='R')"
                    intDiasAusentismo = gdtFALTAS.Select(strSQL).Length

                    If Tr.ClaveTipoNomina.Trim = "1" And intDiasAusentismo > 6 Then
                        intDiasAusentismo = 6
                    End If

                    Co("DIASR").Cap1 = intDiasAusentismo
                    Co("DIASR").Total = intDiasAusentismo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as c_DIASO, but counts gdtFALTAS rows with tipo S into DIASS, capped at 6 for
    ''' payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismo As Integer = 0

            If Co("DIASS").Capturado Then
                Co("DIASS").Total = Co("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strSQL As String
                    Dim fechaIni As Date
                    Dim fechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaIni = Pe.FechaCorteInicial
                        fechaFin = Pe.FechaCorteFinal
                    Else
                        fechaIni = Pe.FechaInicial
                        fechaFin = Pe.FechaFinal
                    End If

                    If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                        fechaIni = Tr.FechaUltimoMov
                    End If

                    ' The row count becomes the raw suspension days before the cap below is
                    ' applied.
                    strSQL = "(cve146='" & Tr.Clave.Trim & "') and (fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='S')"
                    intDiasAusentismo = gdtFALTAS.Select(strSQL).Length
                    If Tr.ClaveTipoNomina.Trim = "1" And intDiasAusentismo > 6 Then
                        intDiasAusentismo = 6
                    End If
                    Co("DIASS").Cap1 = intDiasAusentismo
                    Co("DIASS").Total = intDiasAusentismo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums five absence concepts into DAUS, keeping captured amounts (Cap1) and effective amounts
    ''' (Total) as separate sums. It must run after DIASF, DIASO, DIASP, DIASR and DIASS are filled,
    ''' and does nothing unless PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim fechaIni As Date
                Dim fechaFin As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaIni = Pe.FechaCorteInicial
                    fechaFin = Pe.FechaCorteFinal
                Else
                    fechaIni = Pe.FechaInicial
                    fechaFin = Pe.FechaFinal
                End If
                If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                    fechaIni = Tr.FechaUltimoMov
                End If
                ' For example, DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give a DAUS of 4.
                ' When c_DNOM takes its "NO" branch it later overwrites both DAUS fields with a
                ' wider eight-concept sum.
                Co("DAUS").Cap1 = Co("DIASF").Cap1 + Co("DIASO").Cap1 + Co("DIASP").Cap1 + Co("DIASR").Cap1 + Co("DIASS").Cap1
                Co("DAUS").Total = Co("DIASF").Total + Co("DIASO").Total + Co("DIASP").Total + Co("DIASR").Total + Co("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-leave days (tipo C) from gdtAUSENTISMOSc rather than gdtFALTAS, and has no 6-day
    ''' cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismo As Integer = 0

            If Co("DIASC").Capturado Then
                Co("DIASC").Total = Co("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strSQL As String
                    Dim fechaIni As Date
                    Dim fechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaIni = Pe.FechaCorteInicial
                        fechaFin = Pe.FechaCorteFinal
                    Else
                        fechaIni = Pe.FechaInicial
                        fechaFin = Pe.FechaFinal
                    End If

                    If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                        fechaIni = Tr.FechaUltimoMov
                    End If

                    strSQL = "(cve146='" & Tr.Clave.Trim & "') and (fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='C')"
                    intDiasAusentismo = gdtAUSENTISMOSc.Select(strSQL).Length

                    ' Only Total is written and Cap1 is left as it was. c_DNOM reads DIASC.Total,
                    ' subtracting it as a non-worked day rather than as an absence.
                    Co("DIASC").Total = intDiasAusentismo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days (tipo D) from gdtAUSENTISMOSc into DDESC.Total, with no cap; Cap1 is
    ''' untouched.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismo As Integer = 0

            If Co("DDESC").Capturado Then
                Co("DDESC").Total = Co("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strSQL As String
                    Dim fechaIni As Date
                    Dim fechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaIni = Pe.FechaCorteInicial
                        fechaFin = Pe.FechaCorteFinal
                    Else
                        fechaIni = Pe.FechaInicial
                        fechaFin = Pe.FechaFinal
                    End If

                    If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                        fechaIni = Tr.FechaUltimoMov
                    End If

                    strSQL = "(cve146='" & Tr.Clave.Trim & "') and (fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='D')"
                    ' Same filter as the DIASC lookup with tipo D, so the two counts never share a
                    ' row.
                    intDiasAusentismo = gdtAUSENTISMOSc.Select(strSQL).Length

                    Co("DDESC").Total = intDiasAusentismo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest-for-vacation days (tipo X) from gdtAUSENTISMOSc into DIASX.Total, uncapped and
    ''' Total only.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismo As Integer = 0

            If Co("DIASX").Capturado Then
                Co("DIASX").Total = Co("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strSQL As String
                    Dim fechaIni As Date
                    Dim fechaFin As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaIni = Pe.FechaCorteInicial
                        fechaFin = Pe.FechaCorteFinal
                    Else
                        fechaIni = Pe.FechaInicial
                        fechaFin = Pe.FechaFinal
                    End If

                    If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                        fechaIni = Tr.FechaUltimoMov
                    End If

                    strSQL = "(cve146='" & Tr.Clave.Trim & "') and (fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='X')"
                    intDiasAusentismo = gdtAUSENTISMOSc.Select(strSQL).Length
                    ' c_DNOM does not read DIASX, so this count has no effect on the payroll days
                    ' computed in c_DNOM.
                    Co("DIASX").Total = intDiasAusentismo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES. Unlike the other counters, it runs whatever
    ''' PagoVigencia holds, and its window follows TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Pe As CLS_PERIODO = mPERIODO
            Dim intDiasAusentismo As Integer = 0

            If Co("DVAC").Capturado Then
                Co("DVAC").Total = Co("DVAC").Cap1
            Else
                Dim strSQL As String
                Dim fechaIni As Date
                Dim fechaFin As Date

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fechaIni = Pe.FechaCorteInicial
                    fechaFin = Pe.FechaCorteFinal
                Else
                    fechaIni = Pe.FechaInicial
                    fechaFin = Pe.FechaFinal
                End If

                If Tr.FechaUltimoMov >= fechaIni And Tr.FechaUltimoMov <= fechaFin Then
                    fechaIni = Tr.FechaUltimoMov
                End If

                ' Rows are selected by CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO = 'V', the
                ' same column style as the incapacity table.
                strSQL = "(CLAVE_TRABAJADOR='" & Tr.Clave.Trim & "') and (FECHA>='" & Format(fechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                intDiasAusentismo = gdtVACACIONES.Select(strSQL).Length

                ' c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever of the two methods
                ' runs later decides the value.
                Co("DVAC").Total = intDiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM), checking three cases in order: DNOM captured, then DVIG
    ''' captured, then a computed value whose formula depends on PagoVigencia. The computed value
    ''' reads the Totals of DVAC, DIASC, SEPD and the eight absence concepts, so they must already
    ''' be set. The result is never below zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Tr As CLS_TRABAJADORc = Nothing
        Dim Co As CLS_COLLECTION_CONCEPTOS
        Dim DiasNoLaborados As Double = 0
        Dim Ausentismos As Double = 0
        Dim DiasTrabajados As Double = 0
        Try
            Tr = mTRABAJADOR
            Co = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG.Total, so both concepts report the same day
            ' count.
            If Co("DNOM").Capturado Then
                Co("DNOM").Total = Co("DNOM").Cap1
                Co("DVIG").Total = Co("DNOM").Cap1
            Else
                ' A captured DVIG is copied into DNOM through its Total, not its Cap1.
                If Co("DVIG").Capturado Then
                    Co("DNOM").Total = Co("DVIG").Total
                Else
                    ' Under "SI", absences are not subtracted. DiasNoLaborados and Ausentismos are
                    ' still 0 here, so DNOM = worker days - DVAC + SEPD. For example, 15 - 3 + 1 =
                    ' 13.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        'Dias de Vigencia
                        Co("DNOM").Total = Tr.DiasTrabajados - Co("DVAC").Total
                        DiasTrabajados = Co("DNOM").Total

                        'Dias de nomina
                        Co("DNOM").Total = DiasTrabajados - (DiasNoLaborados + Ausentismos) + Co("SEPD").Total
                    Else
                        'Dias de vigencia
                        DiasTrabajados = Tr.DiasTrabajados + Co("SEPD").Total
                        ' Under any other PagoVigencia, vacation and paid-leave days are removed
                        ' first. For example, 15 worked days with SEPD 0, DVAC 2 and DIASC 1 give
                        ' 12.
                        DiasNoLaborados = Co("DVAC").Total + Co("DIASC").Total
                        Ausentismos = Co("DIASF").Total + Co("DINCAP").Total + Co("DIASM").Total + Co("DIAST").Total + Co("DIASO").Total + Co("DIASP").Total + Co("DIASR").Total + Co("DIASS").Total
                        'Dias de nomina
                        Co("DNOM").Total = DiasTrabajados - DiasNoLaborados
                        ' This intermediate clamp keeps the later absence subtraction starting
                        ' from zero or more.
                        If Co("DNOM").Total < 0 Then
                            Co("DNOM").Total = 0
                        End If
                        ' Copying each Total into Cap1 makes both fields of the eight absence
                        ' concepts agree before DAUS is rebuilt from them.
                        Co("DIASF").Cap1 = Co("DIASF").Total
                        Co("DINCAP").Cap1 = Co("DINCAP").Total
                        Co("DIASM").Cap1 = Co("DIASM").Total
                        Co("DIAST").Cap1 = Co("DIAST").Total
                        Co("DIASO").Cap1 = Co("DIASO").Total
                        Co("DIASP").Cap1 = Co("DIASP").Total
                        Co("DIASR").Cap1 = Co("DIASR").Total
                        Co("DIASS").Cap1 = Co("DIASS").Total

                        ' DAUS is rebuilt here from eight concepts, replacing the five-concept sum
                        ' from c_DAUS.
                        Co("DAUS").Cap1 = Co("DINCAP").Cap1 + Co("DIASM").Cap1 + Co("DIAST").Cap1 + Co("DIASF").Cap1 + Co("DIASO").Cap1 + Co("DIASP").Cap1 + Co("DIASR").Cap1 + Co("DIASS").Cap1
                        Co("DAUS").Total = Co("DINCAP").Total + Co("DIASM").Total + Co("DIAST").Total + Co("DIASF").Total + Co("DIASO").Total + Co("DIASP").Total + Co("DIASR").Total + Co("DIASS").Total
                        Co("DAUS").Total = Co("DIASF").Total + Co("DINCAP").Total + Co("DIASM").Total + Co("DIAST").Total + Co("DIASO").Total + Co("DIASP").Total + Co("DIASR").Total + Co("DIASS").Total
                        ' Continuing the example, absences DIASF 1 and DIAST 2 give a DAUS of 3,
                        ' so DNOM becomes 12 - 3 = 9.
                        Co("DNOM").Total = Co("DNOM").Total - Co("DAUS").Total
                    End If
                End If
            End If
            ' The final clamp covers every branch. For example, a captured DVIG of -2 or absences
            ' larger than the remaining days end as 0.
            If Co("DNOM").Total < 0 Then
                Co("DNOM").Total = 0
            End If
        Catch ex As Exception
            ' The message includes the worker's trimmed key so a failure can be traced to one
            ' worker.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & Tr.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds into concept 49 the Totals of every perception concept listed in
    ''' ConceptosPrevisionSocial, then adds the result of 49 into EX49. Both use +=, so the method
    ''' adds to whatever the two concepts already hold.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' CInt rounds to the nearest integer, with halves going to the even number. For
            ' example, DNOM 14 plus DPEND 0.5 gives 14.
            Dim intCantidad As Integer = CInt(Co("DNOM").Total + Co("DPEND").Total)
            ' The daily UMA is used when concept 49 has AplicaUma "SI", otherwise the daily
            ' minimum wage; the rate is multiplied by the day count and truncated toward zero.
            Dim SalEditado As Double = Decimal.Truncate(CDbl(IIf(Co("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * intCantidad)

            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' With the list "P01, P02," the search text is ",P01,P02,". Concept P02 looks for
                ' ",P02," and matches, while a concept P0 looks for ",P0," and does not.
                Dim Q As String = oConcepto.Clave.Trim & ","
                ' A code matches only as a whole entry of ConceptosPrevisionSocial, spaces aside,
                ' so the last code in the list needs a trailing comma too. Only perception
                ' concepts, type "P", are added.
                If InStr("," & gPARAMS02.ConceptosPrevisionSocial.Replace(" ", ""), "," & Q) And (oConcepto.TipoConcepto.Trim = "P") Then
                    ' InStr returns a match position, which is nonzero when found, and combined
                    ' with True (-1) the result stays nonzero, so the If passes only when both
                    ' conditions hold.
                    Co("49").Total += oConcepto.Total
                End If
            Next
            ' EX49 gains the full accumulated Total of 49, including anything 49 held before this
            ' call.
            Co("EX49").Total += Co("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a captured value or from the worker's vacation days, and only ever
    ''' overwrites it with a nonzero or positive number.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DiasVacaciones As Integer
            Dim Tr As CLS_TRABAJADORc = mTRABAJADOR
            Dim Co As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Co("DVAC").Capturado Then
                ' A captured Cap1 of 0 leaves DVAC.Total unchanged instead of clearing it.
                If Co("DVAC").Cap1 <> 0 Then
                    Co("DVAC").Total = Co("DVAC").Cap1
                End If
            Else
                ' An uncaptured DVAC takes the worker's DiasVacaciones only when it is positive; 0
                ' or a negative value leaves the previous Total in place.
                DiasVacaciones = Tr.DiasVacaciones
                If DiasVacaciones > 0 Then
                    Co("DVAC").Total = DiasVacaciones
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
