' Computes the day-count concepts of one payroll run for one worker: incapacity, absence, leave,
' tardiness, suspension, rest and vacation days, then payroll days (DNOM) and the social-welfare
' exempt amount (EX49). Each counting method picks a date window from the period, narrows it to
' the worker's last movement date when that falls inside, and counts matching rows in a shared
' global table (gdtINCAPACIDADES, gdtFALTAS, gdtAUSENTISMOSc or gdtVACACIONES). Results are
' written into the shared concept collection, where later methods read them. So the day counters
' must run before c_DAUS and c_DNOM, and c_DNOM must run before c_49_PREVISION_SOCIAL_.
Imports MINETRA
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.BUSINESSLOGIC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SFO_504
Implements I_FORMULARIO

#Region "Conceptos Formula"

    ''' <summary>
    ''' Counts incapacity days of classification "T" in gdtINCAPACIDADES for the worker and stores
    ''' the count in both Cap1 and Total of DIAST, capped by the period category.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            Dim vFinal As Integer = 0

            ' A captured value wins over any calculation: Total simply takes Cap1 and no table is
            ' read.
            If iCONCEPTOS("DIAST").Capturado Then
                iCONCEPTOS("DIAST").Total = iCONCEPTOS("DIAST").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", DIAST is left untouched and keeps
                ' whatever Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Obtenemos los dias de incapacidad parcial
                    Dim sSQL_Cadena As String
                    Dim vFechaInicial As Date
                    Dim vFechaFinal As Date

                    ' Cut type "A" uses the period's cut-off dates, any other value uses the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        vFechaInicial = iPERIODO.FechaCorteInicial
                        vFechaFinal = iPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = iPERIODO.FechaInicial
                        vFechaFinal = iPERIODO.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the window, counting starts at
                    ' that date. Example: window 01..15, last movement on day 10, so only days
                    ' 10..15 are counted.
                    If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        '-- Fecha de ultima inicidencia del trabajador
                        vFechaInicial = iTRABAJADOR.FechaUltimoMov
                    End If

                    ' Apostrophes in the worker key are doubled so the key cannot close the quoted
                    ' literal early and break the filter expression.
                    sSQL_Cadena = "(CLAVE_TRABAJADOR='" & Replace(iTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    ' Each matching row counts as one day; the result is the number of rows, not a
                    ' sum of any day field.
                    vFinal = gdtINCAPACIDADES.Select(sSQL_Cadena).Length

                    '-- Si es categoria "S" maximo 6 dias de incapacidad Parcial
                    If Mid(iPERIODO.Categoria, 1, 1) = "S" And vFinal > 6 Then vFinal = 6

                    ' Category starting with "Q", factor "C" and PagoConfianza all hold: the count
                    ' is capped at 15. Example: 18 rows become 15, while with a category starting
                    ' with "S" the cap above would give 6.
                    If Mid(iPERIODO.Categoria, 1, 1) = "Q" And iTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vFinal > 15 Then vFinal = 15

                    ' Cap1 is overwritten as well as Total, so a later run sees the calculated
                    ' value in Cap1; c_DNOM and c_DAUS read it from there.
                    iCONCEPTOS("DIAST").Cap1 = vFinal
                    iCONCEPTOS("DIAST").Total = vFinal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of type "O" in gdtFALTAS inside the absence window and stores the count
    ''' in Cap1 and Total of DIASO, with no cap.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            Dim vFinal As Integer = 0

            If iCONCEPTOS("DIASO").Capturado Then
                iCONCEPTOS("DIASO").Total = iCONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Obtenemos los dias de ausentismo
                    Dim sSQL_Cadena As String
                    Dim vFechaInicial As Date
                    Dim vFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = iPERIODO.FechaCorteInicial
                        vFechaFinal = iPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = iPERIODO.FechaInicial
                        vFechaFinal = iPERIODO.FechaFinal
                    End If

                    If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        '-- Fecha de ultima inicidencia del trabajador
                        vFechaInicial = iTRABAJADOR.FechaUltimoMov
                    End If

                    ' gdtFALTAS uses column cve146 for the worker key and fha194 for the date,
                    ' unlike the incapacity table.
                    sSQL_Cadena = "(cve146='" & Replace(iTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"

                    ' No upper limit is applied here, unlike DIASP, DIASR and DIASS.
                    vFinal = gdtFALTAS.Select(sSQL_Cadena).Length

                    iCONCEPTOS("DIASO").Cap1 = vFinal
                    iCONCEPTOS("DIASO").Total = vFinal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "P" rows in gdtFALTAS for the worker inside the absence window into DIASP,
    ''' limited to 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            Dim vFinal As Integer = 0

            If iCONCEPTOS("DIASP").Capturado Then
                iCONCEPTOS("DIASP").Total = iCONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Obtenemos los dias de ausentismo
                    Dim sSQL_Cadena As String
                    Dim vFechaInicial As Date
                    Dim vFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = iPERIODO.FechaCorteInicial
                        vFechaFinal = iPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = iPERIODO.FechaInicial
                        vFechaFinal = iPERIODO.FechaFinal
                    End If

                    If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        '-- Fecha de ultima inicidencia del trabajador
                        vFechaInicial = iTRABAJADOR.FechaUltimoMov
                    End If

                    ' Only the tipo letter separates this filter from the DIASO, DIASR and DIASS
                    ' filters; the window logic is the same.
                    sSQL_Cadena = "(cve146='" & Replace(iTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"

                    ' With payroll type "1", a count of 8 is cut to 6 by the next check; other
                    ' payroll types keep the raw count.
                    vFinal = gdtFALTAS.Select(sSQL_Cadena).Length

                    '-- Semanal maximo 6 dias a la semana
                    If iTRABAJADOR.ClaveTipoNomina.Trim = "1" And vFinal > 6 Then vFinal = 6

                    iCONCEPTOS("DIASP").Cap1 = vFinal
                    iCONCEPTOS("DIASP").Total = vFinal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "R" rows in gdtFALTAS into DIASR, using the same window and the same 6-day cap
    ''' for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            Dim vFinal As Integer = 0

            If iCONCEPTOS("DIASR").Capturado Then
                iCONCEPTOS("DIASR").Total = iCONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Obtenemos los dias de ausentismo
                    Dim sSQL_Cadena As String
                    Dim vFechaInicial As Date
                    Dim vFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = iPERIODO.FechaCorteInicial
                        vFechaFinal = iPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = iPERIODO.FechaInicial
                        vFechaFinal = iPERIODO.FechaFinal
                    End If

                    If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        '-- Fecha de ultima inicidencia del trabajador
                        vFechaInicial = iTRABAJADOR.FechaUltimoMov
                    End If

                    ' Rows outside the window or for other workers are excluded, so an empty table
                    ' or no match gives zero.
                    sSQL_Cadena = "(cve146='" & Replace(iTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"

                    vFinal = gdtFALTAS.Select(sSQL_Cadena).Length

                    '-- Semanal maximo 6 dias a la semana
                    If iTRABAJADOR.ClaveTipoNomina.Trim = "1" And vFinal > 6 Then vFinal = 6

                    iCONCEPTOS("DIASR").Cap1 = vFinal
                    iCONCEPTOS("DIASR").Total = vFinal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "S" rows in gdtFALTAS into DIASS, with the same window rules and the same 6-day
    ''' cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            Dim vFinal As Integer = 0

            If iCONCEPTOS("DIASS").Capturado Then
                iCONCEPTOS("DIASS").Total = iCONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Obtenemos los dias de ausentismo
                    Dim sSQL_Cadena As String
                    Dim vFechaInicial As Date
                    Dim vFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = iPERIODO.FechaCorteInicial
                        vFechaFinal = iPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = iPERIODO.FechaInicial
                        vFechaFinal = iPERIODO.FechaFinal
                    End If

                    If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        '-- Fecha de ultima inicidencia del trabajador
                        vFechaInicial = iTRABAJADOR.FechaUltimoMov
                    End If

                    ' A count of zero is still written, replacing any earlier calculated value.
                    sSQL_Cadena = "(cve146='" & Replace(iTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"

                    vFinal = gdtFALTAS.Select(sSQL_Cadena).Length

                    '-- Semanal maximo 6 dias a la semana
                    If iTRABAJADOR.ClaveTipoNomina.Trim = "1" And vFinal > 6 Then vFinal = 6

                    iCONCEPTOS("DIASS").Cap1 = vFinal
                    iCONCEPTOS("DIASS").Total = vFinal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums the five absence concepts into DAUS; it reads Cap1 and Total of DIASF, DIASO, DIASP,
    ''' DIASR and DIASS, so they must already be computed.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            ' Outside PagoVigencia "NO" DAUS is not changed.
            If gPARAMS02.PagoVigencia = "NO" Then
                '-- Obtenemos los dias de ausentismo
                Dim vFechaInicial As Date
                Dim vFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFechaInicial = iPERIODO.FechaCorteInicial
                    vFechaFinal = iPERIODO.FechaCorteFinal
                Else
                    vFechaInicial = iPERIODO.FechaInicial
                    vFechaFinal = iPERIODO.FechaFinal
                End If

                If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                    '-- Fecha de ultima inicidencia del trabajador
                    vFechaInicial = iTRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately, so a captured concept contributes its
                ' captured value to both. Example: DIASF 1, DIASO 0, DIASP 2, DIASR 0, DIASS 1
                ' gives 4.
                iCONCEPTOS("DAUS").Cap1 = iCONCEPTOS("DIASF").Cap1 + iCONCEPTOS("DIASO").Cap1 + iCONCEPTOS("DIASP").Cap1 + iCONCEPTOS("DIASR").Cap1 + iCONCEPTOS("DIASS").Cap1
                iCONCEPTOS("DAUS").Total = iCONCEPTOS("DIASF").Total + iCONCEPTOS("DIASO").Total + iCONCEPTOS("DIASP").Total + iCONCEPTOS("DIASR").Total + iCONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "C" rows in gdtAUSENTISMOSc into DIASC; these days are subtracted from base days
    ''' in c_DNOM.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            Dim vTotal As Integer = 0
            If iCONCEPTOS("DIASC").Capturado Then
                iCONCEPTOS("DIASC").Total = iCONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Obtenemos los dias de ausentismo
                    Dim sSQL_Cadena As String
                    Dim vFechaInicial As Date
                    Dim vFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = iPERIODO.FechaCorteInicial
                        vFechaFinal = iPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = iPERIODO.FechaInicial
                        vFechaFinal = iPERIODO.FechaFinal
                    End If

                    If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        '-- Fecha de ultima inicidencia del trabajador
                        vFechaInicial = iTRABAJADOR.FechaUltimoMov
                    End If

                    ' This filter runs on gdtAUSENTISMOSc, which uses the same column names as
                    ' gdtFALTAS.
                    sSQL_Cadena = "(cve146='" & Replace(iTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"

                    vTotal = gdtAUSENTISMOSc.Select(sSQL_Cadena).Length

                    ' Only Total is written here; Cap1 keeps its previous value, unlike the DIAS*
                    ' absence counters.
                    iCONCEPTOS("DIASC").Total = vTotal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "D" rows in gdtAUSENTISMOSc into DDESC.Total with the absence window; Cap1 is
    ''' not written.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            Dim vTotal As Integer = 0

            If iCONCEPTOS("DDESC").Capturado Then
                iCONCEPTOS("DDESC").Total = iCONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Obtenemos los dias de ausentismo
                    Dim sSQL_Cadena As String
                    Dim vFechaInicial As Date
                    Dim vFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = iPERIODO.FechaCorteInicial
                        vFechaFinal = iPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = iPERIODO.FechaInicial
                        vFechaFinal = iPERIODO.FechaFinal
                    End If

                    If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        '-- Fecha de ultima inicidencia del trabajador
                        vFechaInicial = iTRABAJADOR.FechaUltimoMov
                    End If

                    ' Rows of type "D" only; a worker with no rows in the window gets zero.
                    sSQL_Cadena = "(cve146='" & Replace(iTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"

                    vTotal = gdtAUSENTISMOSc.Select(sSQL_Cadena).Length

                    iCONCEPTOS("DDESC").Total = vTotal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "X" rows in gdtAUSENTISMOSc into DIASX.Total using the absence window; Cap1 is
    ''' not written.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            Dim vTotal As Integer = 0

            If iCONCEPTOS("DIASX").Capturado Then
                iCONCEPTOS("DIASX").Total = iCONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    '-- Obtenemos los dias de ausentismo
                    Dim sSQL_Cadena As String
                    Dim vFechaInicial As Date
                    Dim vFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = iPERIODO.FechaCorteInicial
                        vFechaFinal = iPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = iPERIODO.FechaInicial
                        vFechaFinal = iPERIODO.FechaFinal
                    End If

                    If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        '-- Fecha de ultima inicidencia del trabajador
                        vFechaInicial = iTRABAJADOR.FechaUltimoMov
                    End If

                    ' Same shape as the DIASC and DDESC filters, differing only in the tipo
                    ' letter.
                    sSQL_Cadena = "(cve146='" & Replace(iTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"

                    vTotal = gdtAUSENTISMOSc.Select(sSQL_Cadena).Length

                    iCONCEPTOS("DIASX").Total = vTotal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows with CLAVE_AUSENTISMO "V" in gdtVACACIONES into DVAC.Total.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            Dim vTotal As Integer = 0

            If iCONCEPTOS("DVAC").Capturado Then
                iCONCEPTOS("DVAC").Total = iCONCEPTOS("DVAC").Cap1
            Else

                Dim vFechaInicial As Date
                Dim vFechaFinal As Date

                ' Unlike the other counters there is no PagoVigencia check, and the window follows
                ' TipoCorteVacaciones instead of the absence cut type.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    vFechaInicial = iPERIODO.FechaCorteInicial
                    vFechaFinal = iPERIODO.FechaCorteFinal
                Else
                    vFechaInicial = iPERIODO.FechaInicial
                    vFechaFinal = iPERIODO.FechaFinal
                End If

                If iTRABAJADOR.FechaUltimoMov >= vFechaInicial And iTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = iTRABAJADOR.FechaUltimoMov
                End If

                Dim sSQL_Cadena As String
                '-- Obtenemos los dias de Vacaciones
                sSQL_Cadena = "(CLAVE_TRABAJADOR='" & Replace(iTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                ' Each vacation row is one day; c_DNOM subtracts this Total from the base days.
                vTotal = gdtVACACIONES.Select(sSQL_Cadena).Length
                iCONCEPTOS("DVAC").Total = vTotal
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days DNOM from days worked, seventh days (SEPD), vacations, paid leave and
    ''' every absence concept, and records the absence sum in DAUS.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iTRABAJADOR As CLS_TRABAJADORc
        Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim DiasBaseRestar As Double = 0
        Dim DiasAusentismos As Double = 0
        Dim DiasTrabajadosMasDiasSeptimos As Double = 0
        Try
            iTRABAJADOR = mTRABAJADOR
            iCONCEPTOS = mCONCEPTOS

            '--Si existe el concepto de DNOM
            If iCONCEPTOS("DNOM").Capturado Then
                ' A captured DNOM also drives DVIG, so both concepts carry the same captured
                ' figure.
                iCONCEPTOS("DNOM").Total = iCONCEPTOS("DNOM").Cap1
                '-- Si existe el concepto de vigencia (DVIG)
                iCONCEPTOS("DVIG").Total = iCONCEPTOS("DNOM").Cap1
            ElseIf iCONCEPTOS("DVIG").Capturado Then
                ' When only DVIG is captured, DNOM copies DVIG's Total, not its Cap1.
                iCONCEPTOS("DNOM").Total = iCONCEPTOS("DVIG").Total
            Else
                'Se toma en cuenta a partir de la reforma de Noviembre para que los trabajadores segun la LFT 87 tengan sus dias de descanso
                'a partir de la segunda quincena de la reforma
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' DiasBaseRestar and DiasAusentismos are still zero in this branch, so DNOM
                    ' ends as DiasTrabajados minus DVAC plus SEPD. Example: 15 − 2 + 2 = 15.
                    iCONCEPTOS("DNOM").Total = iTRABAJADOR.DiasTrabajados - iCONCEPTOS("DVAC").Total
                    DiasTrabajadosMasDiasSeptimos = iCONCEPTOS("DNOM").Total

                    ' Paid leave and absences are not taken away in this branch.
                    iCONCEPTOS("DNOM").Total = DiasTrabajadosMasDiasSeptimos - (DiasBaseRestar + DiasAusentismos) + iCONCEPTOS("SEPD").Total
                Else
                    ' Base days are days worked plus seventh days. Example: 13 worked + 2 SEPD =
                    ' 15.
                    DiasTrabajadosMasDiasSeptimos = iTRABAJADOR.DiasTrabajados + iCONCEPTOS("SEPD").Total
                    DiasBaseRestar = iCONCEPTOS("DVAC").Total + iCONCEPTOS("DIASC").Total
                    DiasAusentismos = iCONCEPTOS("DIASF").Total + iCONCEPTOS("DINCAP").Total + iCONCEPTOS("DIASM").Total + iCONCEPTOS("DIAST").Total + iCONCEPTOS("DIASO").Total + iCONCEPTOS("DIASP").Total + iCONCEPTOS("DIASR").Total + iCONCEPTOS("DIASS").Total

                    ' Vacations and paid-leave days are removed first. Example: 15 − (2 DVAC + 1
                    ' DIASC) = 12.
                    iCONCEPTOS("DNOM").Total = DiasTrabajadosMasDiasSeptimos - DiasBaseRestar

                    ' A negative base is cut to zero before absences are taken away, so absences
                    ' can never push DNOM below zero from a negative start.
                    If iCONCEPTOS("DNOM").Total < 0 Then iCONCEPTOS("DNOM").Total = 0

                    '-- Estableces los dias de Ausentismos
                    iCONCEPTOS("DIASF").Cap1 = iCONCEPTOS("DIASF").Total
                    ' Cap1 of each absence concept is set from its Total so the captured view
                    ' matches the calculated one before DAUS is rebuilt.
                    iCONCEPTOS("DINCAP").Cap1 = iCONCEPTOS("DINCAP").Total

                    iCONCEPTOS("DIASM").Cap1 = iCONCEPTOS("DIASM").Total
                    iCONCEPTOS("DIAST").Cap1 = iCONCEPTOS("DIAST").Total
                    iCONCEPTOS("DIASO").Cap1 = iCONCEPTOS("DIASO").Total
                    iCONCEPTOS("DIASP").Cap1 = iCONCEPTOS("DIASP").Total
                    iCONCEPTOS("DIASR").Cap1 = iCONCEPTOS("DIASR").Total
                    iCONCEPTOS("DIASS").Cap1 = iCONCEPTOS("DIASS").Total

                    ' DAUS covers eight concepts here (adding DINCAP and DIASM), more than the
                    ' five summed in c_DAUS, and overwrites that result.
                    iCONCEPTOS("DAUS").Cap1 = iCONCEPTOS("DINCAP").Cap1 + iCONCEPTOS("DIASM").Cap1 + iCONCEPTOS("DIAST").Cap1 + iCONCEPTOS("DIASF").Cap1 + iCONCEPTOS("DIASO").Cap1 + iCONCEPTOS("DIASP").Cap1 + iCONCEPTOS("DIASR").Cap1 + iCONCEPTOS("DIASS").Cap1
                    iCONCEPTOS("DAUS").Total = iCONCEPTOS("DINCAP").Total + iCONCEPTOS("DIASM").Total + iCONCEPTOS("DIAST").Total + iCONCEPTOS("DIASF").Total + iCONCEPTOS("DIASO").Total + iCONCEPTOS("DIASP").Total + iCONCEPTOS("DIASR").Total + iCONCEPTOS("DIASS").Total
                    iCONCEPTOS("DAUS").Total = iCONCEPTOS("DIASF").Total + iCONCEPTOS("DINCAP").Total + iCONCEPTOS("DIASM").Total + iCONCEPTOS("DIAST").Total + iCONCEPTOS("DIASO").Total + iCONCEPTOS("DIASP").Total + iCONCEPTOS("DIASR").Total + iCONCEPTOS("DIASS").Total

                    ' Absences are subtracted last. Example: 12 − 4 absence days = 8 payroll days.
                    iCONCEPTOS("DNOM").Total = iCONCEPTOS("DNOM").Total - iCONCEPTOS("DAUS").Total
                End If
            End If

            ' The zero floor applies to every branch, including captured values. Example: a
            ' captured DNOM of −1 becomes 0.
            If iCONCEPTOS("DNOM").Total < 0 Then iCONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & iTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the perceptions listed in ConceptosPrevisionSocial onto concept 49 and sets EX49 to
    ''' that sum, limited by a daily amount times payroll days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iPERIODO As CLS_PERIODO = mPERIODO

            ' Payroll days include pending days DPEND, so c_DNOM must already have set DNOM.Total.
            Dim vDiasDeNomina As Integer = iCONCEPTOS("DNOM").Total + iCONCEPTOS("DPEND").Total

            ' With AplicaUma "SI" the daily base is UMA_Diario, otherwise SalarioMinimoDf.
            Dim Diario As Double = CType(IIf(iCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
            Dim ImporteProyectado As Double
            ' The limit drops cents by truncation. Example: daily 100.5 × 15 days = 1507.5, giving
            ' 1507.
            ImporteProyectado = Decimal.Truncate(Diario * vDiasDeNomina)
            Dim ConceptoPrevision As String

            ' Adds the Total of every perception ("P") whose whole key is an entry of
            ' ConceptosPrevisionSocial, spaces stripped; a list "12, 15," picks keys 12 and 15.
            ' The sum goes onto the Total that 49 already holds, which is not reset first, so a
            ' second call adds again.
            For Each oItem As CLS_CONCEPTO In mCONCEPTOS
                ConceptoPrevision = oItem.Clave.Trim & ","
                ' The last list entry is matched only if the list ends with a comma. Example: with
                ' "12,15" the key 15 searches for ",15," in ",12,15" and finds nothing.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & ConceptoPrevision) > 0 And oItem.TipoConcepto.Trim = "P" Then iCONCEPTOS("49").Total += oItem.Total
            Next
            ' EX49 receives the amount of 49, up to the projected amount.
            If iCONCEPTOS("49").Total > ImporteProyectado Then
                ' Example: 49 totals 2000 against a limit of 1507, so EX49 is 1507; with a total
                ' of 900 EX49 would be 900.
                iCONCEPTOS("EX49").Total = ImporteProyectado
            Else
                iCONCEPTOS("EX49").Total = iCONCEPTOS("49").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC.Total from a nonzero captured value or from the worker's own DiasVacaciones; the
    ''' extra collection parameters are not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim v As Integer

            Dim iTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim iCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured Cap1 of zero leaves DVAC.Total unchanged rather than clearing it.
            If iCONCEPTOS("DVAC").Capturado Then
                If iCONCEPTOS("DVAC").Cap1 <> 0 Then iCONCEPTOS("DVAC").Total = iCONCEPTOS("DVAC").Cap1
            Else
                ' Only a positive DiasVacaciones replaces DVAC.Total, which may already hold the
                ' table count from c_DVAC; whichever of the two runs later decides DVAC.
                v = iTRABAJADOR.DiasVacaciones
                If v > 0 Then iCONCEPTOS("DVAC").Total = v
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
