' Computes a worker's day totals for a payroll run and uses them for the payroll-days and
' social-welfare exemption figures, all stored on items of the CLS_COLLECTION_CONCEPTOS passed in.
' Each absence counter selects the worker's rows from a shared global DataTable inside a date
' window taken from the period. It counts those rows as days and writes the count to the concept's
' Total, and in some counters to Cap1 as well; a captured Cap1 takes the place of the count.
' c_DNOM_DiasDeNomina then reads those totals to derive DNOM and DAUS, and c_49_PREVISION_SOCIAL_
' reads DNOM, so the counters must run first and the social-welfare calculation last. Each method
' catches its own exceptions, shows them in a MessageBox and returns Nothing.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.LOGICA

Imports System.Math
Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts work-risk incapacity days, which are rows in gdtINCAPACIDADES with tipo 'I' and
    ''' clasificacion 'T' for this worker inside the window. When PagoVigencia is anything other
    ''' than "NO" and DIAST is not captured, neither Cap1 nor Total is touched, so both keep
    ''' whatever they held before.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIASs As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured value is copied to Total as is, and the window, the table lookup
                    ' and the caps below are all skipped for it.
                    If .Item("DIAST").Capturado = True Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFi As Date, mFf As Date
                            ' TipoCorteIncapacidades "A" selects the period's cut dates, and any
                            ' other value uses the full period dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFi = mPERIODO.FechaCorteInicial
                                mFf = mPERIODO.FechaCorteFinal
                            Else ''completo
                                mFi = mPERIODO.FechaInicial
                                mFf = mPERIODO.FechaFinal
                            End If
                            ' A last movement date that falls inside the window moves the window's
                            ' start up to it, so earlier rows are not counted. For example, with a
                            ' window of days 1 to 15 and a movement on day 10, only rows dated 10
                            ' to 15 count. A movement date outside the window leaves the window
                            ' unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                            ' Apostrophes in the worker key are doubled so that the key stays a
                            ' valid string literal in the DataTable.Select expression. Both ends
                            ' of the date range are inclusive.
                            Dim mFILTRO As String = "(CLAVE_TRABAJADOR='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" & Format(mFi, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFf, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            Dim mFALTASd() As DataRow = gdtINCAPACIDADES.Select(mFILTRO)
                            ' Each matching row counts as one day, so two rows on the same date
                            ' count as two, and no rows give 0.
                            mDIASs = mFALTASd.Length

                            ' For periods whose Categoria starts with "S", the count is capped at
                            ' 6: 8 matching rows give 6, while 4 give 4.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASs > 6 Then mDIASs = 6
                            'empleado de C9nfianza de quincena solo se pagan 15 dias de incap por RT
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And _
                               mTRABAJADOR.CategoriaFactor = "C" And _
                               gPARAMS02.PagoConfianza And mDIASs > 15 Then mDIASs = 15

                            ' Cap1 receives the computed count as well as Total, so both hold the
                            ' same number after the calculation.
                            .Item("DIAST").Cap1 = mDIASs
                            .Item("DIAST").Total = mDIASs
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error is only displayed. Concepts keep whatever was written before the failure,
            ' and the caller carries on.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'O' in gdtFALTAS, matching the worker on cve146 and the date on
    ''' fha194. The capture and PagoVigencia rules are the same as in c_DIAST_DiasIncapacidadRT.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIASs As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASO").Capturado = True Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFi As Date, mFf As Date
                            ' Absence counters pick their window from TipoCorteAusentismo, so it
                            ' can differ from the incapacity window.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFi = mPERIODO.FechaCorteInicial
                                mFf = mPERIODO.FechaCorteFinal
                            Else ''completo
                                mFi = mPERIODO.FechaInicial
                                mFf = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                            Dim mFILTRO As String = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(mFi, "dd/MM/yyyy") & "' and fha194<='" & Format(mFf, "dd/MM/yyyy") & "') and (tipo ='O')"
                            Dim mFALTASd() As DataRow = gdtFALTAS.Select(mFILTRO)
                            mDIASs = mFALTASd.Length

                            ' A trimmed ClaveTipoNomina of "1" caps the count at 6, and other
                            ' payroll types are not capped.
                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mDIASs > 6 Then mDIASs = 6

                            .Item("DIASO").Cap1 = mDIASs
                            .Item("DIASO").Total = mDIASs
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'P' in gdtFALTAS, using the same window, capture rule and cap of 6 for
    ''' payroll type "1" as c_DIASO_DiasPermisoSolidario.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIASs As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASP").Capturado = True Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFi As Date, mFf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFi = mPERIODO.FechaCorteInicial
                                mFf = mPERIODO.FechaCorteFinal
                            Else ''completo
                                mFi = mPERIODO.FechaInicial
                                mFf = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                            Dim mFILTRO As String = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(mFi, "dd/MM/yyyy") & "' and fha194<='" & Format(mFf, "dd/MM/yyyy") & "') and (tipo ='P')"
                            Dim mFALTASd() As DataRow = gdtFALTAS.Select(mFILTRO)
                            mDIASs = mFALTASd.Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mDIASs > 6 Then mDIASs = 6

                            .Item("DIASP").Cap1 = mDIASs
                            .Item("DIASP").Total = mDIASs
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'R' in gdtFALTAS. The rules match c_DIASO_DiasPermisoSolidario,
    ''' including writing the count to both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIASs As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASR").Capturado = True Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFi As Date, mFf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFi = mPERIODO.FechaCorteInicial
                                mFf = mPERIODO.FechaCorteFinal
                            Else ''completo
                                mFi = mPERIODO.FechaInicial
                                mFf = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                            Dim mFILTRO As String = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(mFi, "dd/MM/yyyy") & "' and fha194<='" & Format(mFf, "dd/MM/yyyy") & "') and (tipo ='R')"
                            Dim mFALTASd() As DataRow = gdtFALTAS.Select(mFILTRO)
                            mDIASs = mFALTASd.Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mDIASs > 6 Then mDIASs = 6

                            .Item("DIASR").Cap1 = mDIASs
                            .Item("DIASR").Total = mDIASs
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'S' in gdtFALTAS, following the same window, capture and cap rules as
    ''' the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIASs As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASS").Capturado = True Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFi As Date, mFf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFi = mPERIODO.FechaCorteInicial
                                mFf = mPERIODO.FechaCorteFinal
                            Else ''completo
                                mFi = mPERIODO.FechaInicial
                                mFf = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                            Dim mFILTRO As String = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(mFi, "dd/MM/yyyy") & "' and fha194<='" & Format(mFf, "dd/MM/yyyy") & "') and (tipo ='S')"
                            Dim mFALTASd() As DataRow = gdtFALTAS.Select(mFILTRO)
                            mDIASs = mFALTASd.Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And mDIASs > 6 Then mDIASs = 6

                            .Item("DIASS").Cap1 = mDIASs
                            .Item("DIASS").Total = mDIASs
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, adding Cap1 to Cap1 and Total to Total.
    ''' It reads whatever those concepts hold at the moment it runs, so it must follow their
    ''' calculations. DAUS has no capture check of its own, and when PagoVigencia is not "NO" it is
    ''' left as is.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim mFi As Date, mFf As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFi = mPERIODO.FechaCorteInicial
                            mFf = mPERIODO.FechaCorteFinal
                        Else ''completo
                            mFi = mPERIODO.FechaInicial
                            mFf = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                        ' For example, totals of 1, 0, 2, 0 and 1 give DAUS.Total = 4. The Cap1
                        ' and Total sums are computed independently of each other.
                        .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-leave rows with tipo 'C'. Unlike the unpaid absence counters, it writes only
    ''' Total and applies no cap, so Cap1 keeps its previous value.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIASs As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASC").Capturado = True Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFi As Date, mFf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFi = mPERIODO.FechaCorteInicial
                                mFf = mPERIODO.FechaCorteFinal
                            Else ''completo
                                mFi = mPERIODO.FechaInicial
                                mFf = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                            Dim mFILTRO As String = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(mFi, "dd/MM/yyyy") & "' and fha194<='" & Format(mFf, "dd/MM/yyyy") & "') and (tipo ='C')"

                            ' The source is gdtAUSENTISMOSc rather than gdtFALTAS, although the
                            ' filter uses the same column names.
                            Dim mFALTASd() As DataRow = gdtAUSENTISMOSc.Select(mFILTRO)
                            mDIASs = mFALTASd.Length

                            .Item("DIASC").Total = mDIASs
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows with tipo 'D' in gdtAUSENTISMOSc inside the absence window. Only Total is set,
    ''' and the count is not capped.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIASs As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DDESC").Capturado = True Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFi As Date, mFf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFi = mPERIODO.FechaCorteInicial
                                mFf = mPERIODO.FechaCorteFinal
                            Else ''completo
                                mFi = mPERIODO.FechaInicial
                                mFf = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                            Dim mFILTRO As String = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(mFi, "dd/MM/yyyy") & "' and fha194<='" & Format(mFf, "dd/MM/yyyy") & "') and (tipo ='D')"

                            Dim mFALTASd() As DataRow = gdtAUSENTISMOSc.Select(mFILTRO)
                            mDIASs = mFALTASd.Length

                            .Item("DDESC").Total = mDIASs
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'X' in gdtAUSENTISMOSc, following the same rules as
    ''' c_DDESC_DiasDeDescanso: only Total is written and there is no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIASs As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DIASX").Capturado = True Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFi As Date, mFf As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFi = mPERIODO.FechaCorteInicial
                                mFf = mPERIODO.FechaCorteFinal
                            Else ''completo
                                mFi = mPERIODO.FechaInicial
                                mFf = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                            Dim mFILTRO As String = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (fha194>='" & Format(mFi, "dd/MM/yyyy") & "' and fha194<='" & Format(mFf, "dd/MM/yyyy") & "') and (tipo ='X')"

                            Dim mFALTASd() As DataRow = gdtAUSENTISMOSc.Select(mFILTRO)
                            mDIASs = mFALTASd.Length

                            .Item("DIASX").Total = mDIASs
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days as rows in gdtVACACIONES with CLAVE_AUSENTISMO 'V'. It runs whatever
    ''' PagoVigencia holds and writes only Total. c_DIAS_DiasVacaciones also writes DVAC.Total, so
    ''' when both run, the later one decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIAS As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado = True Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        Dim mFi As Date, mFf As Date
                        ' TipoCorteVacaciones chooses this window independently of the absence and
                        ' incapacity settings.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            mFi = mPERIODO.FechaCorteInicial
                            mFf = mPERIODO.FechaCorteFinal
                        Else ''completo
                            mFi = mPERIODO.FechaInicial
                            mFf = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFi And mTRABAJADOR.FechaUltimoMov <= mFf Then mFi = mTRABAJADOR.FechaUltimoMov

                        Dim mFILTRO As String = "(CLAVE_TRABAJADOR='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "') and (FECHA>='" & Format(mFi, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFf, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        Dim mFALTASd() As DataRow = gdtVACACIONES.Select(mFILTRO)
                        mDIAS = mFALTASd.Length

                        .Item("DVAC").Total = mDIAS
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) from the worker's worked days and from the vacation, leave and
    ''' absence totals already stored on the concepts. A captured DNOM wins and is copied into DVIG.
    ''' Otherwise a captured DVIG supplies DNOM. Otherwise PagoVigencia chooses one of two
    ''' calculations.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRab As CLS_TRABAJADORc
            mTRab = mTRABAJADOR

            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSx = mCONCEPTOS


            Dim mTMP As Double = 0
            Dim mFALTAS As Double = 0
            Dim mVACACIONEs As Double = 0

            With mCONCEPTOSx

                'INCLUIDO LOS DIAS PARA LA DEVOLUCION DE VIGENCIAS
                If .Item("DNOM").Capturado = True Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    ' DVIG.Total mirrors the captured days so that both concepts agree.
                    .Item("DVIG").Total = .Item("DNOM").Cap1

                ElseIf .Item("DVIG").Capturado = True Then
                    ' This reads DVIG.Total, not its Cap1, so DVIG's Total must already be set
                    ' before this method runs.
                    .Item("DNOM").Total = .Item("DVIG").Total

                Else 'CALCULAR DIAS

                    If gPARAMS02.PagoVigencia = "SI" Then

                        ' In this branch mVACACIONEs and mFALTAS are still 0, so the result is
                        ' DiasTrabajados - DVAC + SEPD. For example, 15 worked days, 2 vacation
                        ' days and 1 SEPD day give 14. Absence concepts are not subtracted here,
                        ' and DAUS is not touched.
                        .Item("DNOM").Total = mTRab.DiasTrabajados - .Item("DVAC").Total

                        mTMP = .Item("DNOM").Total
                        .Item("DNOM").Total = mTMP - (mVACACIONEs + mFALTAS) + .Item("SEPD").Total

                    Else  ' GRAL...
                        mTMP = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total

                        ' DIASC is grouped with vacations and taken off together with DVAC, before
                        ' the absences are subtracted.
                        mVACACIONEs = .Item("DVAC").Total + .Item("DIASC").Total
                        mFALTAS = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DNOM").Total = mTMP - mVACACIONEs    'DIAS TRABAJAODS X EL TRABJADOR - LO QUE HAYA DE FALTAS PERSONAL X EL TRABAJADOR

                        ' The clamp here happens before absences are subtracted. For example, 5
                        ' worked days with 7 vacation days give 0 here, then 2 absence days make
                        ' -2, and the final check brings that back to 0.
                        If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
                        'APLICAR CAPTURA DE PARTDAS TOTALES
                        .Item("DIASF").Cap1 = .Item("DIASF").Total

                        ' Each absence concept's Cap1 is overwritten with its Total. After this
                        ' branch, Cap1 and Total match for all eight concepts, including those
                        ' that were captured.
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total

                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total

                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total

                        ' DAUS here covers eight concepts, adding DINCAP, DIASM and DIAST to the
                        ' five summed in c_DAUS_DiasDeAusentismos, so this result replaces that
                        ' method's DAUS.
                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + _
                                                 .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + _
                                                 .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + _
                                                 .Item("DIASR").Cap1 + .Item("DIASS").Cap1

                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + _
                                                  .Item("DIAST").Total + .Item("DIASF").Total + _
                                                  .Item("DIASO").Total + .Item("DIASP").Total + _
                                                  .Item("DIASR").Total + .Item("DIASS").Total

                        ' These Totals have not changed since the sum above, so DAUS.Total keeps
                        ' that value, and DNOM then loses it. For example, 15 worked days, 0 SEPD
                        ' and 1 vacation day give 14, and 3 absence days bring it to 11.
                        mFALTAS = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + _
                                      .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + _
                                      .Item("DIASR").Total + .Item("DIASS").Total


                        'ACUMULADOR Y LAS FALTAS MANUALES
                        .Item("DAUS").Total = mFALTAS

                        '-Q4063
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total

                    End If
                End If

                ' This final guard applies on every path, including a captured DNOM or DVIG that
                ' is negative.
                If .Item("DNOM").Total < 0 Then
                    .Item("DNOM").Total = 0
                End If

            End With
        Catch ex As Exception
            ' The worker key is included in the message, and DNOM stays as it was when the error
            ' occurred.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the listed perception concepts into concept 49 and caps its exempt part, EX49, at a
    ''' daily base multiplied by the payroll days. It reads DNOM, so it must run after
    ''' c_DNOM_DiasDeNomina.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSx = mCONCEPTOS

            Dim mDIAS As Integer
            ' The Double sum of DNOM and DPEND is assigned to an Integer, which rounds it to the
            ' nearest whole number, with halves going to the even number.
            mDIAS = mCONCEPTOSx.Item("DNOM").Total + mCONCEPTOSx.Item("DPEND").Total

            ' The daily base is UMA_Diario when concept 49's AplicaUma is "SI", and
            ' SalarioMinimoDf otherwise. The product is truncated toward zero: a base of 100.37
            ' and 14 days give 1405.
            Dim mMONTO As Double = Truncate(CDec(CDbl(IIf(mCONCEPTOSx.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDIAS))
            Dim mConcepto As CLS_CONCEPTO
            ' Concept 49's Total is added to, not reset, so anything it held beforehand stays in
            ' the sum.
            For Each mConcepto In mCONCEPTOS
                Dim mConceptoIn As String = mConcepto.Clave.Trim + ","
                ' Spaces are removed from the list and a comma is put in front of it, and the key
                ' gets a trailing comma, so only whole entries match. For example, with the list
                ' "A1, B2," the key B2 finds ",B2,", while the key B does not match. Only concepts
                ' with TipoConcepto "P" are added.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mConceptoIn) And mConcepto.TipoConcepto.Trim() = "P") Then
                    mCONCEPTOSx.Item("49").Total += mConcepto.Total
                End If
            Next
            ' EX49 receives the accumulated amount of 49, up to the exempt limit mMONTO.
            mCONCEPTOSx.Item("EX49").Total = Min(CDbl(mCONCEPTOSx.Item("49").Total), mMONTO)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC.Total from the worker's vacation days. A captured DVAC replaces Total only when
    ''' its Cap1 is nonzero, and an uncaptured one only when DiasVacaciones is positive. In every
    ''' other case Total keeps its earlier value, such as the count written by
    ''' c_DVAC_DiasDeVacaciones.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                            )


        Try

            Dim mTRABAJADOR1 As CLS_TRABAJADORc
            mTRABAJADOR1 = mTRABAJADOR

            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOS1 = mCONCEPTOS
            With mCONCEPTOS1

                If .Item("DVAC").Capturado = True Then
                    If CDbl(.Item("DVAC").Cap1) <> 0 Then .Item("DVAC").Total = .Item("DVAC").Cap1
                Else

                    Dim mDIAS1 As Integer = mTRABAJADOR1.DiasVacaciones
                    If mDIAS1 > 0 Then
                        .Item("DVAC").Total = mDIAS1

                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
