' Computes day-count concepts for one worker in one payroll period and stores them in the worker's
' concept collection. Most counting methods first honour a captured value by copying Cap1 into
' Total. Otherwise, when the global PagoVigencia parameter is "NO", they pick a date window from
' the period and move its start to the worker's last movement date if that date falls inside. They
' then count matching rows in a shared in-memory table, filtered by worker key, date range and a
' one-letter type. c_DAUS and c_DNOM combine those per-concept totals, so the counters must run
' before them, and c_49 reads DNOM, so it runs after c_DNOM. Each method catches its own errors
' and shows them in a message box, leaving the concept with whatever it already held.
Imports CONCEPTOS_CLS
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

#Region "Secciones Advance"
    ''' <summary>
    ''' Counts gdtINCAPACIDADES rows for this worker inside the window with tipo 'I' and
    ''' clasificacion 'T', and stores the count in both Cap1 and Total of DIAST. Its window follows
    ''' TipoCorteIncapacidades, not the TipoCorteAusentismo setting used by the other absence
    ''' counters. No value is returned; the concept collection is the only output.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The nested With blocks only shorten member access: inside the innermost block, an
            ' unqualified dot such as .FechaCorteInicial refers to mPERIODO.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        Dim Laux As String
                        Dim ctos As Integer = 0
                        ' A captured concept keeps the user's figure: Cap1 is copied to Total and
                        ' no counting happens, so the caps applied below never touch captured
                        ' values.
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            ' When PagoVigencia is anything other than "NO", neither Cap1 nor
                            ' Total is written here, so DIAST keeps whatever the collection
                            ' already held.
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                ' The value "A" selects the period's cut-off dates; any other
                                ' value uses the period's own start and end dates.
                                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicialAus = .FechaCorteInicial
                                    FechaFinalAuS = .FechaCorteFinal
                                Else
                                    FechaInicialAus = .FechaInicial
                                    FechaFinalAuS = .FechaFinal
                                End If
                                ' If the last movement falls inside the window, counting starts
                                ' from it instead. Example: with a window from the 1st to the 15th
                                ' and FechaUltimoMov on the 10th, days 10 to 15 are counted; a
                                ' movement on the 20th leaves the window from the 1st to the 15th.
                                ' Both ends are inclusive.
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                    FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Builds a DataTable filter expression from the trimmed worker
                                ' key, both window dates written as dd/MM/yyyy text, the tipo and
                                ' the clasificacion.
                                Laux = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                          "(FECHA>='" & Format(FechaInicialAus, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinalAuS, "dd/MM/yyyy") & "')  and " &
                                          "(tipo ='I') and (clasificacion = 'T')"
                                ' Collapses the double space after the date clause to a single
                                ' one; DataTable expressions ignore extra whitespace, so the same
                                ' rows match either way.
                                Laux = Laux.Replace("')  and ", "') and ")
                                ' Select returns the matching rows and only their number is kept,
                                ' so two rows on the same date add 2 to the count.
                                ctos = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtINCAPACIDADES.Select(Laux).Length

                                ' A period whose Categoria starts with "S" caps the count at 6: 8
                                ' matching rows become 6, while 5 stay 5.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And ctos > 6 Then
                                    ctos = 6
                                End If
                                ' A period starting with "Q" caps at 15 only when the worker's
                                ' CategoriaFactor is "C" and PagoConfianza is on; a Q period for
                                ' any other worker is not capped at all.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                                    If ctos > 15 Then ctos = 15
                                End If

                                ' Cap1 is written as well as Total, so c_DAUS, which sums Cap1
                                ' values, sees the computed count.
                                mCONCEPTOS.Item("DIAST").Cap1 = ctos
                                mCONCEPTOS.Item("DIAST").Total = ctos
                            End If
                        End If




                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and not rethrown, so control returns normally to the caller;
            ' anything written to the concepts before the failure stays in place.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as c_DIAST, but it counts gdtFALTAS rows with tipo 'O', matched on cve146 and
    ''' fha194, and takes its window from TipoCorteAusentismo. The result goes to both Cap1 and
    ''' Total of DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        Dim Laux As String
                        Dim ctos As Integer = 0

                        ' A captured DIASO skips the table count entirely; only its Total is
                        ' refreshed from Cap1.
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialAus = .FechaCorteInicial
                                    FechaFinalAuS = .FechaCorteFinal
                                Else
                                    FechaInicialAus = .FechaInicial
                                    FechaFinalAuS = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                    FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Columns cve146 and fha194 hold the worker key and the date in
                                ' gdtFALTAS; the dates are written as dd/MM/yyyy text, as in the
                                ' other filters.
                                Laux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                          "(fha194>='" & Format(FechaInicialAus, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinalAuS, "dd/MM/yyyy") & "') and " & _
                                          "(tipo ='O')"
                                ctos = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtFALTAS.Select(Laux).Length
                                ' For workers whose ClaveTipoNomina trims to "1", the count is
                                ' capped at 6. Unlike DIAST, the period category is not consulted.
                                ' Example: 7 rows for such a worker give 6, while any other nomina
                                ' type keeps 7.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And ctos > 6 Then
                                    ctos = 6
                                End If
                                mCONCEPTOS.Item("DIASO").Cap1 = ctos
                                mCONCEPTOS.Item("DIASO").Total = ctos
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Identical to c_DIASO except that the tipo is 'P' and the result goes to DIASP. Any change to
    ''' the shared window or cap rules has to be repeated in each of these parallel counters to keep
    ''' them consistent.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        Dim Laux As String
                        Dim ctos As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialAus = .FechaCorteInicial
                                    FechaFinalAuS = .FechaCorteFinal
                                Else
                                    FechaInicialAus = .FechaInicial
                                    FechaFinalAuS = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                    FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Only the tipo letter distinguishes this filter from the other
                                ' gdtFALTAS counters.
                                Laux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                          "(fha194>='" & Format(FechaInicialAus, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinalAuS, "dd/MM/yyyy") & "') and " & _
                                          "(tipo ='P')"
                                ctos = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtFALTAS.Select(Laux).Length
                                ' The same cap of 6 for nomina type "1" applies here.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And ctos > 6 Then
                                    ctos = 6
                                End If
                                mCONCEPTOS.Item("DIASP").Cap1 = ctos
                                mCONCEPTOS.Item("DIASP").Total = ctos
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as c_DIASO, counting gdtFALTAS rows with tipo 'R' into both Cap1 and Total of
    ''' DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        Dim Laux As String
                        Dim ctos As Integer = 0
                        If mCONCEPTOS.Item("DIASR").Capturado = True Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialAus = .FechaCorteInicial
                                    FechaFinalAuS = .FechaCorteFinal
                                Else
                                    FechaInicialAus = .FechaInicial
                                    FechaFinalAuS = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                    FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Filter on worker key, inclusive date range and tipo 'R'.
                                Laux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                          "(fha194>='" & Format(FechaInicialAus, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinalAuS, "dd/MM/yyyy") & "') and " & _
                                          "(tipo ='R')"
                                ctos = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtFALTAS.Select(Laux).Length
                                ' Capped at 6 for nomina type "1", as in the other gdtFALTAS
                                ' counters.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And ctos > 6 Then
                                    ctos = 6
                                End If
                                mCONCEPTOS.Item("DIASR").Cap1 = ctos
                                mCONCEPTOS.Item("DIASR").Total = ctos
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as c_DIASO, counting gdtFALTAS rows with tipo 'S' into both Cap1 and Total of
    ''' DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        Dim Laux As String
                        Dim ctos As Integer = 0
                        If mCONCEPTOS.Item("DIASS").Capturado = True Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialAus = .FechaCorteInicial
                                    FechaFinalAuS = .FechaCorteFinal
                                Else
                                    FechaInicialAus = .FechaInicial
                                    FechaFinalAuS = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                    FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Filter on worker key, inclusive date range and tipo 'S'.
                                Laux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                          "(fha194>='" & Format(FechaInicialAus, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinalAuS, "dd/MM/yyyy") & "') and " & _
                                          "(tipo ='S')"
                                ctos = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtFALTAS.Select(Laux).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And ctos > 6 Then
                                    ctos = 6
                                End If
                                mCONCEPTOS.Item("DIASS").Cap1 = ctos
                                mCONCEPTOS.Item("DIASS").Total = ctos
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, adding Cap1 values and Total values
    ''' separately, and only when PagoVigencia is "NO". It does not check whether DAUS is captured,
    ''' so a captured DAUS is overwritten. DIASF is only read here, so it must already be filled
    ''' when this runs.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicialAus = .FechaCorteInicial
                                FechaFinalAuS = .FechaCorteFinal
                            Else
                                FechaInicialAus = .FechaInicial
                                FechaFinalAuS = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 1 and DIASS 0 give a DAUS
                            ' of 4.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 +
                                                    mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1

                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total +
                                                    mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'C'. Unlike the gdtFALTAS counters, it writes only
    ''' Total and applies no cap, so Cap1 keeps its prior value. c_DNOM subtracts this Total from
    ''' the base days.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        Dim Laux As String
                        Dim ctos As Integer = 0
                        If mCONCEPTOS.Item("DIASC").Capturado = True Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        Else
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialAus = .FechaCorteInicial
                                    FechaFinalAuS = .FechaCorteFinal
                                Else
                                    FechaInicialAus = .FechaInicial
                                    FechaFinalAuS = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                    FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                                End If
                                Laux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                          "(fha194>='" & Format(FechaInicialAus, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinalAuS, "dd/MM/yyyy") & "') and " & _
                                          "(tipo ='C')"
                                ' Every matching row in the window counts, whatever the worker's
                                ' nomina type or period category.
                                ctos = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtAUSENTISMOSc.Select(Laux).Length
                                mCONCEPTOS.Item("DIASC").Total = ctos
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as c_DIASC, counting gdtAUSENTISMOSc rows with tipo 'D' into DDESC.Total only. It
    ''' applies no cap and leaves Cap1 untouched. DDESC is not among the concepts c_DNOM reads.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        Dim Laux As String
                        Dim ctos As Integer = 0
                        If mCONCEPTOS.Item("DDESC").Capturado = True Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        Else
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialAus = .FechaCorteInicial
                                    FechaFinalAuS = .FechaCorteFinal
                                Else
                                    FechaInicialAus = .FechaInicial
                                    FechaFinalAuS = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                    FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                                End If
                                Laux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                          "(fha194>='" & Format(FechaInicialAus, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinalAuS, "dd/MM/yyyy") & "') and " & _
                                          "(tipo ='D')"
                                ' Only the row count is stored, written straight to Total.
                                ctos = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtAUSENTISMOSc.Select(Laux).Length
                                mCONCEPTOS.Item("DDESC").Total = ctos
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as c_DIASC, counting gdtAUSENTISMOSc rows with tipo 'X' into DIASX.Total only,
    ''' with no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        Dim Laux As String
                        Dim ctos As Integer = 0
                        If mCONCEPTOS.Item("DIASX").Capturado = True Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        Else
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicialAus = .FechaCorteInicial
                                    FechaFinalAuS = .FechaCorteFinal
                                Else
                                    FechaInicialAus = .FechaInicial
                                    FechaFinalAuS = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                    FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                                End If
                                Laux = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                          "(fha194>='" & Format(FechaInicialAus, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinalAuS, "dd/MM/yyyy") & "') and " & _
                                          "(tipo ='X')"
                                ' Only the row count is stored; Cap1 keeps its prior value.
                                ctos = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtAUSENTISMOSc.Select(Laux).Length
                                mCONCEPTOS.Item("DIASX").Total = ctos
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' inside a window chosen by
    ''' TipoCorteVacaciones. Unlike the other counters it does not test PagoVigencia, so it runs
    ''' under both settings, and it writes only DVAC.Total. c_DIAS_DiasVacaciones also writes
    ''' DVAC.Total, so the value is decided by whichever of the two runs later.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim FechaInicialAus, FechaFinalAuS As Date
                        Dim Laux As String
                        Dim ctos As Integer = 0
                        If mCONCEPTOS.Item("DVAC").Capturado = True Then
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                        Else
                            ' Vacations have their own cut-off setting, so their window can differ
                            ' from the absence window within the same period.
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteVacaciones = "A" Then
                                FechaInicialAus = .FechaCorteInicial
                                FechaFinalAuS = .FechaCorteFinal
                            Else
                                FechaInicialAus = .FechaInicial
                                FechaFinalAuS = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicialAus And mTRABAJADOR.FechaUltimoMov <= FechaFinalAuS Then
                                FechaInicialAus = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' This table uses CLAVE_TRABAJADOR and FECHA rather than the cve146
                            ' and fha194 columns.
                            Laux = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                      "(FECHA>='" & Format(FechaInicialAus, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinalAuS, "dd/MM/yyyy") & "') and " & _
                                      "(CLAVE_AUSENTISMO ='V')"
                            ctos = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtVACACIONES.Select(Laux).Length
                            mCONCEPTOS.Item("DVAC").Total = ctos
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DNOM.Total with three levels of precedence. A captured DNOM wins and is mirrored
    ''' into DVIG, a captured DVIG comes next, and otherwise the calculation chosen by PagoVigencia
    ''' applies. It reads Totals of DVAC, DIASC, SEPD and the absence concepts, so their methods
    ''' must run first.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORx As CLS_TRABAJADORc
        Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
        Dim dto As Double = 0
        Dim dtox As Double = 0
        Dim dtop As Double = 0

        Try
            mTRABAJADORx = mTRABAJADOR
            mCONCEPTOSx = mCONCEPTOS

            ' A captured DNOM sets both DNOM.Total and DVIG.Total to DNOM.Cap1, so the two stay
            ' equal before the final clamp.
            If mCONCEPTOSx.Item("DNOM").Capturado = True Then
                mCONCEPTOSx.Item("DNOM").Total = mCONCEPTOSx.Item("DNOM").Cap1
                mCONCEPTOSx.Item("DVIG").Total = mCONCEPTOSx.Item("DNOM").Cap1
            Else
                ' For a captured DVIG, its Total is read rather than its Cap1.
                If mCONCEPTOSx.Item("DVIG").Capturado = True Then
                    mCONCEPTOSx.Item("DNOM").Total = mCONCEPTOSx.Item("DVIG").Total
                Else

                    ' Under "SI", the result is DiasTrabajados minus DVAC plus SEPD. dto and dtox
                    ' are still 0 at this point, so the bracketed subtraction removes nothing.
                    ' Example: 15 - 3 + 1 = 13. Absence concepts are not subtracted on this path.
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "SI" Then
                        mCONCEPTOSx.Item("DNOM").Total = mTRABAJADORx.DiasTrabajados - mCONCEPTOSx.Item("DVAC").Total
                        dtop = mCONCEPTOSx.Item("DNOM").Total
                        mCONCEPTOSx.Item("DNOM").Total = dtop - (dto + dtox) + mCONCEPTOSx.Item("SEPD").Total
                    Else
                        ' Under any other setting, the base is DiasTrabajados plus SEPD, and DVAC
                        ' and DIASC are subtracted from it. Example: 15 + 0 - (2 + 1) = 12.
                        dtop = mTRABAJADORx.DiasTrabajados + mCONCEPTOSx.Item("SEPD").Total
                        dto = mCONCEPTOSx.Item("DVAC").Total + mCONCEPTOSx.Item("DIASC").Total
                        dtox = mCONCEPTOSx.Item("DIASF").Total + mCONCEPTOSx.Item("DINCAP").Total + mCONCEPTOSx.Item("DIASM").Total +
                                mCONCEPTOSx.Item("DIAST").Total + mCONCEPTOSx.Item("DIASO").Total + mCONCEPTOSx.Item("DIASP").Total +
                                mCONCEPTOSx.Item("DIASR").Total + mCONCEPTOSx.Item("DIASS").Total
                        mCONCEPTOSx.Item("DNOM").Total = dtop - dto
                        ' This intermediate clamp raises a negative base to 0 before absences are
                        ' removed. The clamp after the If handles the result going negative again.
                        If mCONCEPTOSx.Item("DNOM").Total < 0 Then mCONCEPTOSx.Item("DNOM").Total = 0

                        ' Copying each Total into Cap1 overwrites any different Cap1, so the Cap1
                        ' side of these eight concepts agrees with their totals. As a result,
                        ' DAUS.Cap1 below equals DAUS.Total.
                        mCONCEPTOSx.Item("DIASF").Cap1 = mCONCEPTOSx.Item("DIASF").Total
                        mCONCEPTOSx.Item("DINCAP").Cap1 = mCONCEPTOSx.Item("DINCAP").Total
                        mCONCEPTOSx.Item("DIASM").Cap1 = mCONCEPTOSx.Item("DIASM").Total

                        mCONCEPTOSx.Item("DIAST").Cap1 = mCONCEPTOSx.Item("DIAST").Total
                        mCONCEPTOSx.Item("DIASO").Cap1 = mCONCEPTOSx.Item("DIASO").Total
                        mCONCEPTOSx.Item("DIASP").Cap1 = mCONCEPTOSx.Item("DIASP").Total
                        mCONCEPTOSx.Item("DIASR").Cap1 = mCONCEPTOSx.Item("DIASR").Total
                        mCONCEPTOSx.Item("DIASS").Cap1 = mCONCEPTOSx.Item("DIASS").Total

                        ' DAUS here covers eight concepts, adding DINCAP and DIASM to the five
                        ' summed by c_DAUS, and replaces whatever c_DAUS stored.
                        mCONCEPTOSx.Item("DAUS").Cap1 = mCONCEPTOSx.Item("DINCAP").Cap1 + mCONCEPTOSx.Item("DIASM").Cap1 + mCONCEPTOSx.Item("DIAST").Cap1 +
                                                        mCONCEPTOSx.Item("DIASF").Cap1 + mCONCEPTOSx.Item("DIASO").Cap1 + mCONCEPTOSx.Item("DIASP").Cap1 +
                                                        mCONCEPTOSx.Item("DIASR").Cap1 + mCONCEPTOSx.Item("DIASS").Cap1

                        mCONCEPTOSx.Item("DAUS").Total = mCONCEPTOSx.Item("DINCAP").Total + mCONCEPTOSx.Item("DIASM").Total + mCONCEPTOSx.Item("DIAST").Total +
                                                        mCONCEPTOSx.Item("DIASF").Total + mCONCEPTOSx.Item("DIASO").Total + mCONCEPTOSx.Item("DIASP").Total +
                                                        mCONCEPTOSx.Item("DIASR").Total + mCONCEPTOSx.Item("DIASS").Total

                        mCONCEPTOSx.Item("DAUS").Total = mCONCEPTOSx.Item("DIASF").Total + mCONCEPTOSx.Item("DINCAP").Total + mCONCEPTOSx.Item("DIASM").Total +
                                                        mCONCEPTOSx.Item("DIAST").Total + mCONCEPTOSx.Item("DIASO").Total + mCONCEPTOSx.Item("DIASP").Total +
                                                        mCONCEPTOSx.Item("DIASR").Total + mCONCEPTOSx.Item("DIASS").Total


                        ' Continuing the example, a base of 12 with DIASF 1 and DIAST 2 gives DAUS
                        ' 3 and DNOM 9. If absences exceed the base, such as 12 - 14, the result
                        ' is -2 until the next clamp.
                        mCONCEPTOSx.Item("DNOM").Total = mCONCEPTOSx.Item("DNOM").Total - mCONCEPTOSx.Item("DAUS").Total
                    End If

                End If


            End If
            ' Applies on every path, including the captured ones: a captured DNOM of -2 ends as 0
            ' in DNOM.Total, while DVIG.Total keeps -2.
            If mCONCEPTOSx.Item("DNOM").Total < 0 Then mCONCEPTOSx.Item("DNOM").Total = 0
        Catch ex As Exception
            ' The worker key is added to the message so that a failure can be traced to one
            ' worker.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADORx.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the Total of every perception concept listed in the ConceptosPrevisionSocial parameter
    ''' onto concept 49, then copies the result into EX49. It reads DNOM, so it must run after
    ''' c_DNOM.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS
            Dim cad2 As Integer
            mCONCEPTOSx = mCONCEPTOS
            cad2 = CInt(mCONCEPTOSx.Item("DNOM").Total + mCONCEPTOSx.Item("DPEND").Total)
            Dim Supera25De As Double = CDbl(Decimal.Truncate(CDbl(IIf(mCONCEPTOSx.Item("49").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * cad2))
            Dim Lprev As String
            ' A concept counts when it is a perception ("P") and its key appears as a whole
            ' comma-terminated entry in ConceptosPrevisionSocial. The list therefore needs a comma after every
            ' key, including the last.
            For Each cto As CLS_CONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas, and prefixing the list with one, makes the test
                ' match whole entries only. Example: the list "01, 05,49," becomes ",01,05,49,",
                ' so key "05" finds ",05," while key "5" finds nothing.
                Lprev = "," & cto.Clave.Trim & ","
                ' InStr returns 0 when the text is absent and a position otherwise. Combined
                ' through And with the Boolean test, the condition holds only for a nonzero
                ' position on a concept whose TipoConcepto is "P".
                If InStr("," & LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosPrevisionSocial.Replace(" ", ""), Lprev) And cto.TipoConcepto.Trim = "P" Then
                    ' Totals are added onto whatever concept 49 already holds, and nothing resets
                    ' it here. Running the method a second time on the same collection therefore
                    ' adds each listed concept again.
                    mCONCEPTOSx("49").Total += cto.Total
                End If
            Next
            ' EX49 is assigned after the loop, so it receives the complete accumulated total of
            ' concept 49.
            mCONCEPTOSx("EX49").Total = mCONCEPTOSx("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC.Total from a captured nonzero Cap1 or, when DVAC is not captured, from the
    ''' worker's DiasVacaciones if that is positive. In every other case DVAC.Total is left as it
    ''' was, so a count written earlier by c_DVAC survives. Only mTRABAJADOR and mCONCEPTOS are
    ''' read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim diasvac As Integer

                    If .Item("DVAC").Capturado = True Then
                        ' A captured DVAC whose Cap1 is 0 does not zero the Total; the previous
                        ' value stays.
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        ' The value comes from the worker record itself, not from a count of
                        ' gdtVACACIONES rows.
                        diasvac = mTRABAJADOR.DiasVacaciones
                        ' Zero or negative vacation days leave DVAC.Total unchanged rather than
                        ' writing 0.
                        If diasvac > 0 Then
                            .Item("DVAC").Total = diasvac
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
