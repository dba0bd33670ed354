' Computes one worker's payroll day-count concepts by reading and writing the Cap1 and Total of
' concepts in the shared mCONCEPTOS collection. The counting methods select rows for the worker
' inside a date window from the global tables gdtFALTAS, gdtAUSENTISMOSc or gdtVACACIONES, with
' the window chosen by the global gPARAMS02 settings. The combining methods (DVIG, DNOM, SEPD,
' DAUS, concept 49) then add and subtract the Totals those counts left behind, so the values they
' produce depend on the order in which the caller runs them. A concept marked Capturado keeps its
' captured Cap1 instead of being recounted. Every method catches its own exceptions and only shows
' them in a message box, so a failure leaves whatever values were already written.
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts permission-without-pay days (tipo 'P' rows in gdtFALTAS) for this worker and stores
    ''' the count in both Cap1 and Total of DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO


                        Dim mDIAS As Integer = 0

                        ' A captured value wins: Total is copied from Cap1 and the method returns
                        ' before any counting, so the table is not consulted.
                        If mCONCEPTOS("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                            Exit Function
                        End If

                        ' When PagoVigencia is anything other than "NO", nothing is recounted and
                        ' DIASP keeps the Cap1 and Total it already had.
                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim nFiltro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date

                            ' TipoCorteAusentismo "A" counts over the period's cut-off dates; any
                            ' other value counts over the period's own start and end dates.
                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If

                            ' If the worker's last movement date falls inside the window, bounds
                            ' included, counting starts there instead. Example: window 1–15,
                            ' FechaUltimoMov on the 10th, so only rows dated 10 through 15 are
                            ' counted; a date outside the window leaves the start unchanged.
                            If Not (mTRABAJADOR.FechaUltimoMov < mFechaInicial) And Not (mTRABAJADOR.FechaUltimoMov > mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The filter matches the trimmed worker key, a date range written as
                            ' dd/MM/yyyy text with both ends inclusive, and the row type letter.
                            nFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                " and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='P')"

                            ' Each matching row counts as one day, so the day count is simply the
                            ' number of rows the filter returns; no matches gives 0.
                            mDIAS = MOD_TABLAS.gdtFALTAS.Select(nFiltro).Length

                            ' For payroll type "1" the count is capped at 6. Example: 8 matching
                            ' rows become 6, and 5 rows stay 5.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            ' Cap1 is written as well as Total, so c_DAUS_DiasDeAusentismos, which
                            ' sums Cap1 values, sees the computed count too.
                            mCONCEPTOS.Item("DIASP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASP").Total = mDIAS

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as c_DIASP_DiasPermisoSinSueldo but counts tipo 'R' rows into DIASR, with the
    ''' same capture, window, last-movement and cap-of-6 rules.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                            Exit Function
                        End If

                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim nFiltro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If

                            If Not (mTRABAJADOR.FechaUltimoMov < mFechaInicial) And Not (mTRABAJADOR.FechaUltimoMov > mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            nFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                " and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='R')"

                            mDIAS = MOD_TABLAS.gdtFALTAS.Select(nFiltro).Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASR").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASR").Total = mDIAS

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as c_DIASP_DiasPermisoSinSueldo but counts tipo 'S' rows into DIASS, with the
    ''' same capture, window, last-movement and cap-of-6 rules.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                            Exit Function
                        End If

                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim nFiltro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If

                            If Not (mTRABAJADOR.FechaUltimoMov < mFechaInicial) And Not (mTRABAJADOR.FechaUltimoMov > mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            nFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                " and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='S')"

                            mDIAS = MOD_TABLAS.gdtFALTAS.Select(nFiltro).Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASS").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASS").Total = mDIAS

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS; it has no
    ''' Capturado check and does nothing unless PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If

                            If Not (mTRABAJADOR.FechaUltimoMov < mFechaInicial) And Not (mTRABAJADOR.FechaUltimoMov > mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Cap1 and Total are summed separately, so DAUS.Cap1 is the sum of the
                            ' parts' Cap1 and DAUS.Total the sum of their Totals. DINCAP, DIASM
                            ' and DIAST are not included here, unlike the DAUS sums in
                            ' c_DNOM_DiasDeNomina and c_SEPD_SeptimoDia, which can later overwrite
                            ' this Total.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts permission-with-pay days (tipo 'C') for the worker. Unlike the gdtFALTAS counters, it
    ''' reads gdtAUSENTISMOSc, has no cap of 6, and writes only Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                            Exit Function
                        End If

                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim nFiltro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If

                            If Not (mTRABAJADOR.FechaUltimoMov < mFechaInicial) And Not (mTRABAJADOR.FechaUltimoMov > mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            nFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                " and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='C')"

                            ' Each matching row is one day; Cap1 is left as it was, so only Total
                            ' reflects the count.
                            mDIAS = MOD_TABLAS.gdtAUSENTISMOSc.Select(nFiltro).Length

                            mCONCEPTOS.Item("DIASC").Total = mDIAS
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days (tipo 'D') in gdtAUSENTISMOSc using the same capture, PagoVigencia and
    ''' window rules as c_DIASC_DiasPermisoConSueldo, writing only Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                            Exit Function
                        End If

                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim nFiltro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If

                            If Not (mTRABAJADOR.FechaUltimoMov < mFechaInicial) And Not (mTRABAJADOR.FechaUltimoMov > mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            nFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                " and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='D')"

                            mDIAS = MOD_TABLAS.gdtAUSENTISMOSc.Select(nFiltro).Length

                            mCONCEPTOS.Item("DDESC").Total = mDIAS
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'X' rows in gdtAUSENTISMOSc into DIASX.Total, following the same capture,
    ''' PagoVigencia and window rules as c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS("DIASX").Capturado Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                            Exit Function
                        End If

                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim nFiltro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date

                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If

                            If Not (mTRABAJADOR.FechaUltimoMov < mFechaInicial) And Not (mTRABAJADOR.FechaUltimoMov > mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            nFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                " and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='X')"

                            mDIAS = MOD_TABLAS.gdtAUSENTISMOSc.Select(nFiltro).Length

                            mCONCEPTOS.Item("DIASX").Total = mDIAS
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES into DVAC.Total. Unlike the absence counters, it
    ''' runs whatever PagoVigencia is set to.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS("DVAC").Capturado Then
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                            Exit Function
                        End If

                        Dim nFiltro As String
                        Dim mFechaInicial As Date
                        Dim mFechaFinal As Date

                        ' The window is chosen by TipoCorteVacaciones rather than
                        ' TipoCorteAusentismo, so vacations and absences can be counted over
                        ' different date ranges.
                        If MOD_GLOBAL.gPARAMS02.TipoCorteVacaciones = "A" Then
                            mFechaInicial = .FechaCorteInicial
                            mFechaFinal = .FechaCorteFinal
                        Else
                            mFechaInicial = .FechaInicial
                            mFechaFinal = .FechaFinal
                        End If

                        If Not (mTRABAJADOR.FechaUltimoMov < mFechaInicial) And Not (mTRABAJADOR.FechaUltimoMov > mFechaFinal) Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' This table uses its own column names (CLAVE_TRABAJADOR, FECHA,
                        ' CLAVE_AUSENTISMO), with the same inclusive dd/MM/yyyy range and the type
                        ' letter 'V'.
                        nFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                        " and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" & _
                        " and (CLAVE_AUSENTISMO ='V')"

                        mDIAS = MOD_TABLAS.gdtVACACIONES.Select(nFiltro).Length

                        mCONCEPTOS.Item("DVAC").Total = mDIAS
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the payable payroll days DNOM. The first rule that applies wins: captured DNOM, then
    ''' captured DVIG, then PagoVigencia "SI", then the detailed calculation from worked days,
    ''' seventh day, vacations and absences. The result is clamped at zero at the end.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mVACACIONES As Double = 0
        Dim mDFALT As Double = 0
        Dim mDNOM As Double = 0

        Try
            mTRAB = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS

            ' A captured DNOM is copied into both DNOM and DVIG, so the captured figure also
            ' overrides the vigencia days.
            If mCONCEPTO("DNOM").Capturado Then
                mCONCEPTO.Item("DNOM").Total = mCONCEPTO.Item("DNOM").Cap1
                mCONCEPTO.Item("DVIG").Total = mCONCEPTO.Item("DNOM").Cap1
            ElseIf mCONCEPTO.Item("DVIG").Capturado Then
                ' With DVIG captured, DNOM takes DVIG's Total, which c_DVIG_DiasTrabajados has set
                ' from its Cap1 if it ran first.
                mCONCEPTO.Item("DNOM").Total = mCONCEPTO.Item("DVIG").Total
            ElseIf MOD_GLOBAL.gPARAMS02.PagoVigencia = "SI" Then
                ' In this branch mVACACIONES and mDFALT are both still 0, so the result is
                ' DiasTrabajados − DVAC + SEPD. Example: 15 − 2 + 2.5 = 15.5.
                mCONCEPTO.Item("DNOM").Total = mTRAB.DiasTrabajados - mCONCEPTO.Item("DVAC").Total
                mDNOM = mCONCEPTO.Item("DNOM").Total
                mCONCEPTO.Item("DNOM").Total = (mDNOM - (mVACACIONES + mDFALT)) + mCONCEPTO.Item("SEPD").Total
            Else
                ' SEPD.Total is read here, while c_SEPD_SeptimoDia reads DNOM.Total, so each sees
                ' whatever the other last wrote; the result depends on which of the two the caller
                ' runs first.
                mDNOM = mTRAB.DiasTrabajados + mCONCEPTO.Item("SEPD").Total
                ' Paid-leave days (vacations plus permission with pay) are subtracted before
                ' absences are.
                mVACACIONES = mCONCEPTO.Item("DVAC").Total + mCONCEPTO.Item("DIASC").Total

                mDFALT = mCONCEPTO.Item("DIASF").Total + mCONCEPTO.Item("DINCAP").Total + mCONCEPTO.Item("DIASM").Total + mCONCEPTO.Item("DIAST").Total + mCONCEPTO.Item("DIASO").Total + mCONCEPTO.Item("DIASP").Total + mCONCEPTO.Item("DIASR").Total + mCONCEPTO.Item("DIASS").Total

                ' Example: DiasTrabajados 15, SEPD 2.5, DVAC 3, DIASC 0 gives 14.5.
                mCONCEPTO.Item("DNOM").Total = mDNOM - mVACACIONES
                ' This first clamp only stops the vacation step from going negative; subtracting
                ' DAUS below can push DNOM negative again, which the final clamp handles.
                If mCONCEPTO.Item("DNOM").Total < 0 Then
                    mCONCEPTO.Item("DNOM").Total = 0
                End If

                ' Each absence concept's Cap1 is overwritten with its Total, so later code that
                ' sums Cap1 values sees the same figures as code that sums Totals.
                mCONCEPTO.Item("DIASF").Cap1 = mCONCEPTO.Item("DIASF").Total
                mCONCEPTO.Item("DINCAP").Cap1 = mCONCEPTO.Item("DINCAP").Total
                mCONCEPTO.Item("DIASM").Cap1 = mCONCEPTO.Item("DIASM").Total
                mCONCEPTO.Item("DIAST").Cap1 = mCONCEPTO.Item("DIAST").Total
                mCONCEPTO.Item("DIASO").Cap1 = mCONCEPTO.Item("DIASO").Total
                mCONCEPTO.Item("DIASP").Cap1 = mCONCEPTO.Item("DIASP").Total
                mCONCEPTO.Item("DIASR").Cap1 = mCONCEPTO.Item("DIASR").Total
                mCONCEPTO.Item("DIASS").Cap1 = mCONCEPTO.Item("DIASS").Total


                ' DAUS here covers eight concepts, three more than c_DAUS_DiasDeAusentismos adds
                ' up (DINCAP, DIASM and DIAST).
                mCONCEPTO.Item("DAUS").Cap1 = mCONCEPTO.Item("DINCAP").Cap1 + mCONCEPTO.Item("DIASM").Cap1 + mCONCEPTO.Item("DIAST").Cap1 + mCONCEPTO.Item("DIASF").Cap1 + mCONCEPTO.Item("DIASO").Cap1 + mCONCEPTO.Item("DIASP").Cap1 + mCONCEPTO.Item("DIASR").Cap1 + mCONCEPTO.Item("DIASS").Cap1


                mCONCEPTO.Item("DAUS").Total = mCONCEPTO.Item("DINCAP").Total + mCONCEPTO.Item("DIASM").Total + mCONCEPTO.Item("DIAST").Total + mCONCEPTO.Item("DIASF").Total + mCONCEPTO.Item("DIASO").Total + mCONCEPTO.Item("DIASP").Total + mCONCEPTO.Item("DIASR").Total + mCONCEPTO.Item("DIASS").Total
                mCONCEPTO.Item("DAUS").Total = mCONCEPTO.Item("DIASF").Total + mCONCEPTO.Item("DINCAP").Total + mCONCEPTO.Item("DIASM").Total + mCONCEPTO.Item("DIAST").Total + mCONCEPTO.Item("DIASO").Total + mCONCEPTO.Item("DIASP").Total + mCONCEPTO.Item("DIASR").Total + mCONCEPTO.Item("DIASS").Total
                ' Continuing the example, DIASF 2 and DIASP 1 give DAUS 3, so DNOM becomes 14.5 −
                ' 3 = 11.5.
                mCONCEPTO.Item("DNOM").Total = mCONCEPTO.Item("DNOM").Total - mCONCEPTO.Item("DAUS").Total
            End If

            ' Applies to every branch: a negative result, for example when absences exceed worked
            ' days, ends as 0.
            If mCONCEPTO.Item("DNOM").Total < 0 Then
                mCONCEPTO.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the social-welfare concept 49 into an exempt and a taxable part. The exempt part is
    ''' capped at the minimum wage times the payable days; the split is also added into the running
    ''' EXEN and PGR1 totals.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim nConcepto As Object
                        Dim mLimite As Double

                        Dim mVecesMin As Double


                        Dim mDias As Integer
                        ' Payable days are DNOM plus DPEND, stored as an Integer, so any
                        ' fractional day total is converted to a whole number before it is used.
                        mDias = .Item("DNOM").Total + .Item("DPEND").Total
                        ' Example: a minimum wage of 100 and 15 days give a cap of 1500.
                        mVecesMin = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * mDias

                        ' The fractional part of the cap is dropped, so 1234.56 becomes 1234.
                        mVecesMin = Decimal.Truncate(CDec(mVecesMin))

                        ' Each concept listed in ConceptosPrevisionSocial is added onto the
                        ' current 49 Total, so that Total must start at zero for each run; running
                        ' this method twice double-counts. EXEN and PGR1 are incremented the same
                        ' way.
                        For Each nConcepto In MOD_GLOBAL.gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += mCONCEPTOS.Item(nConcepto).Total
                        Next

                        ' The exempt amount is the smaller of the concept total and the cap.
                        ' Example: total 2000 with cap 1500 gives 1500 exempt and 500 taxable;
                        ' total 900 gives 900 exempt and 0 taxable.
                        mLimite = IIf(.Item("49").Total <= mVecesMin, .Item("49").Total, mVecesMin)
                        .Item("EX49").Total = mLimite

                        ' Only the excess over the cap goes into PGR1; the exempt part goes into
                        ' EXEN.
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                        ' Exento and Gravado on concept 49 always add back up to its Total.
                        .Item("49").Exento = mLimite
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC.Total from the captured Cap1 or from the worker's DiasVacaciones. A zero captured
    ''' value, or a worker value of zero or less, leaves the existing Total untouched.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mVALOR As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured zero is ignored rather than written, so it cannot clear a DVAC
                    ' Total set elsewhere.
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        ' Only a positive DiasVacaciones overwrites DVAC; otherwise, for example,
                        ' the count from c_DVAC_DiasDeVacaciones stands.
                        mVALOR = mTRABAJADOR.DiasVacaciones
                        If mVALOR > 0 Then
                            .Item("DVAC").Total = mVALOR
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes vigencia days DVIG as worked days minus paid-leave days, with a fixed value for "Q"
    ''' periods with many absences, clamped at zero; a captured DVIG short-circuits everything.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim nDIASVACACIONES As Double = 0
        Dim nDIASFALTAS As Double = 0

        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCONC = mCONCEPTOS

            ' A captured DVIG takes its Cap1 and the method returns, so neither the leave
            ' subtraction nor the clamp applies to it.
            If mCONC("DVIG").Capturado Then
                mCONC("DVIG").Total = mCONC("DVIG").Cap1
                Exit Function
            End If
            ' Paid leave here is DVAC + DIASC + DPXP; the absence sum is used only by the "Q" rule
            ' below and is never subtracted.
            nDIASVACACIONES = mCONC("DVAC").Total + mCONC("DIASC").Total + mCONC("DPXP").Total
            nDIASFALTAS = mCONC("DIASF").Total + mCONC("DIASO").Total + mCONC("DIASP").Total + mCONC("DIASR").Total + mCONC("DIASS").Total
            ' Example: 15 worked days with DVAC 2, DIASC 1 and DPXP 0 give DVIG 12.
            mCONC("DVIG").Total = mTRAB.DiasTrabajados - nDIASVACACIONES

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                ' Only when PagoVigencia is "NO", the period's Categoria starts with "Q" and the
                ' absences total at least 15, DVIG is forced to 15, replacing the subtraction
                ' result.
                If Mid(mPER.Categoria, 1, 1) = "Q" And nDIASFALTAS >= 15 Then
                    mCONC("DVIG").Total = 15
                End If
            End If

            ' The clamp covers cases where leave exceeds worked days, for example 10 worked and 12
            ' leave giving 0.
            If mCONC("DVIG").Total < 0 Then
                mCONC("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seventh-day concept SEPD as one sixth of the payable days and recomputes
    ''' DAUS.Total. It reads DNOM and DVIG, so it must run after whatever has set those values.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim nDIAS As Object
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        nDIAS = .Item("DNOM").Total / 6
                    Else
                        nDIAS = .Item("DVIG").Total / 6
                    End If

                    ' Cap1 is based on DNOM and Total on DVIG, whatever PagoVigencia is. Example:
                    ' DNOM 12 and DVIG 15 give Cap1 2 and Total 2.5.
                    .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                    .Item("SEPD").Total = .Item("DVIG").Total / 6

                    ' For periods of exactly 7 days both SEPD values are reset to 0.
                    If mPERIODO.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0
                    End If

                    ' Under PagoVigencia "NO", DAUS.Total becomes the same eight-concept absence
                    ' sum used in c_DNOM_DiasDeNomina; otherwise it is set to a fixed 7.
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    Else
                        .Item("DAUS").Total = 7
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS.Total from the captured Cap1 or from the worker's DiasAusentismo, overwriting any
    ''' DAUS Total written by the other methods here.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A nonzero Cap1 is used even when Capturado is false, and a captured zero is
                    ' written as 0; only an uncaptured zero falls back to the worker's value.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

End Class
