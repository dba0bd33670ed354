' Computes day-count payroll concepts for one worker and one period. Each function reads and
' writes entries of the shared concept collection, keyed by codes such as DIAST, DVAC or DNOM. The
' absence functions either keep a hand-captured value (when Capturado is set, Total takes Cap1)
' or, when the global PagoVigencia is "NO", count the worker's rows in a global DataTable within a
' date window and store that count. The aggregates read those entries, so call order matters:
' c_DAUS and c_DNOM read the individual absence totals, and c_49 reads DNOM. Errors are shown in a
' message box and not rethrown, so the run continues with whatever was already written.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_CUN_CV : Implements I_FORMULARIO

    ''' <summary>
    ''' Counts work-risk incapacity rows (tipo I, clasificacion T) in gdtINCAPACIDADES for the
    ''' worker and caps the count by period category. The cap is 6 when the category starts with S,
    ''' and 15 when it starts with Q for a worker whose CategoriaFactor is C while PagoConfianza is
    ''' on. If nothing was captured and PagoVigencia is not "NO", DIAST is left untouched.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim lINCs As Integer = 0
            ' A captured value wins over any lookup: Total simply takes Cap1 and the table is not
            ' queried.
            If mC("DIAST").Capturado Then
                mC("DIAST").Total = mC("DIAST").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim strWhere As String
                Dim mFechaI As Date
                Dim mFechaF As Date
                ' Mode A takes the period's cut-off dates instead of its calendar dates, so
                ' incapacities can be counted over a window that differs from the pay dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                ' When the worker's last movement falls inside the window, counting starts from
                ' that date and earlier days are ignored. For example, a window of 01/03 to 15/03
                ' with a last movement on 10/03 becomes 10/03 to 15/03. Both bounds are inclusive.
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                ' The key is trimmed and both dates are written day/month/year into the filter
                ' text. Each matching row counts as one day, so the result is a row count, not a
                ' sum of any days column.
                strWhere = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim & "') and (FECHA>='" & Format(mFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                lINCs = gdtINCAPACIDADES.Select(strWhere).Length
                ' Only the first character of the category is tested; eight matching rows in a
                ' category starting with S are stored as 6.
                If Mid(mP.Categoria, 1, 1) = "S" And lINCs > 6 Then
                    lINCs = 6
                End If
                ' Example: 20 rows for a Q-category worker with CategoriaFactor C while
                ' PagoConfianza is set are stored as 15. Any other Q worker keeps the full count.
                If Mid(mP.Categoria, 1, 1) = "Q" And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    If lINCs > 15 Then lINCs = 15
                End If
                ' Cap1 is written as well, so later readers of Cap1 such as c_DAUS see the
                ' computed count.
                mC("DIAST").Cap1 = lINCs
                mC("DIAST").Total = lINCs
            End If

        Catch ex As Exception
            ' The exception is only displayed; DIAST keeps whatever had been written before the
            ' failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as c_DIAST, but counts tipo O rows in gdtFALTAS. The window follows
    ''' TipoCorteAusentismo, and the table uses different column names for the worker key and the
    ''' date.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim lINCs As Integer = 0
            If mC("DIASO").Capturado Then
                mC("DIASO").Total = mC("DIASO").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim strWhere As String
                Dim mFechaI As Date
                Dim mFechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                strWhere = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='O')"
                lINCs = gdtFALTAS.Select(strWhere).Length
                ' Workers whose trimmed ClaveTipoNomina is "1" are capped at 6 days; every other
                ' payroll type keeps the full count.
                If mT.ClaveTipoNomina.Trim = "1" And lINCs > 6 Then
                    lINCs = 6
                End If
                mC("DIASO").Cap1 = lINCs
                mC("DIASO").Total = lINCs
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo P rows in gdtFALTAS with the same window rules and the same 6-day cap for
    ''' payroll type "1" as c_DIASO, writing both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim lINCs As Integer = 0
            If mC("DIASP").Capturado Then
                mC("DIASP").Total = mC("DIASP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim strWhere As String
                Dim mFechaI As Date
                Dim mFechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                strWhere = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='P')"
                lINCs = gdtFALTAS.Select(strWhere).Length
                If mT.ClaveTipoNomina.Trim = "1" And lINCs > 6 Then
                    lINCs = 6
                End If
                mC("DIASP").Cap1 = lINCs
                mC("DIASP").Total = lINCs
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo R rows in gdtFALTAS with the same window rules and the same 6-day cap for
    ''' payroll type "1" as c_DIASO.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim lINCs As Integer = 0
            If mC("DIASR").Capturado Then
                mC("DIASR").Total = mC("DIASR").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim strWhere As String
                Dim mFechaI As Date
                Dim mFechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                strWhere = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='R')"
                lINCs = gdtFALTAS.Select(strWhere).Length
                If mT.ClaveTipoNomina.Trim = "1" And lINCs > 6 Then
                    lINCs = 6
                End If
                mC("DIASR").Cap1 = lINCs
                mC("DIASR").Total = lINCs
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo S rows in gdtFALTAS with the same window rules and the same 6-day cap for
    ''' payroll type "1" as c_DIASO.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim lINCs As Integer = 0
            If mC("DIASS").Capturado Then
                mC("DIASS").Total = mC("DIASS").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim strWhere As String
                Dim mFechaI As Date
                Dim mFechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                strWhere = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='S')"
                lINCs = gdtFALTAS.Select(strWhere).Length
                If mT.ClaveTipoNomina.Trim = "1" And lINCs > 6 Then
                    lINCs = 6
                End If
                mC("DIASS").Cap1 = lINCs
                mC("DIASS").Total = lINCs
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, once for Cap1
    ''' and once for Total, so it must run after those have been filled. DIASF is only read here,
    ''' not computed. The function acts only when PagoVigencia is "NO" and has no captured-value
    ''' branch.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFechaI As Date
                Dim mFechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give a DAUS of 4.
                mC("DAUS").Cap1 = mC("DIASF").Cap1 + _
                                  mC("DIASO").Cap1 + _
                                  mC("DIASP").Cap1 + _
                                  mC("DIASR").Cap1 + _
                                  mC("DIASS").Cap1

                mC("DAUS").Total = mC("DIASF").Total + _
                                   mC("DIASO").Total + _
                                   mC("DIASP").Total + _
                                   mC("DIASR").Total + _
                                   mC("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo C rows in gdtAUSENTISMOSc. Unlike the faltas functions, it writes only Total,
    ''' leaves Cap1 as it was and applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim lINCs As Integer = 0
            If mC("DIASC").Capturado Then
                mC("DIASC").Total = mC("DIASC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim strWhere As String
                Dim mFechaI As Date
                Dim mFechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                strWhere = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='C')"
                lINCs = gdtAUSENTISMOSc.Select(strWhere).Length
                mC("DIASC").Total = lINCs
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo D rows in gdtAUSENTISMOSc with the same window rules as c_DIASC, writing only
    ''' Total and applying no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim lINCs As Integer = 0
            If mC("DDESC").Capturado Then
                mC("DDESC").Total = mC("DDESC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim strWhere As String
                Dim mFechaI As Date
                Dim mFechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                strWhere = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='D')"
                lINCs = gdtAUSENTISMOSc.Select(strWhere).Length
                mC("DDESC").Total = lINCs
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo X rows in gdtAUSENTISMOSc with the same window rules as c_DIASC, writing only
    ''' Total and applying no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim lINCs As Integer = 0
            If mC("DIASX").Capturado Then
                mC("DIASX").Total = mC("DIASX").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim strWhere As String
                Dim mFechaI As Date
                Dim mFechaF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                strWhere = "(cve146='" & mT.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='X')"
                lINCs = gdtAUSENTISMOSc.Select(strWhere).Length
                mC("DIASX").Total = lINCs
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation rows (CLAVE_AUSENTISMO V) in gdtVACACIONES. Unlike the absence functions,
    ''' this lookup runs whatever the value of PagoVigencia, and its window follows
    ''' TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim lINCs As Integer = 0
            If mC("DVAC").Capturado Then
                mC("DVAC").Total = mC("DVAC").Cap1
            Else
                Dim strWhere As String
                Dim mFechaI As Date
                Dim mFechaF As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFechaI = mP.FechaCorteInicial
                    mFechaF = mP.FechaCorteFinal
                Else
                    mFechaI = mP.FechaInicial
                    mFechaF = mP.FechaFinal
                End If
                If mT.FechaUltimoMov >= mFechaI And mT.FechaUltimoMov <= mFechaF Then
                    mFechaI = mT.FechaUltimoMov
                End If
                strWhere = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim & "') and (FECHA>='" & Format(mFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                lINCs = gdtVACACIONES.Select(strWhere).Length
                ' Total is overwritten even when the count is zero, so running this after
                ' c_DIAS_DiasVacaciones replaces the value that function set.
                mC("DVAC").Total = lINCs
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payable days DNOM in priority order: a captured DNOM (also copied into DVIG),
    ''' then a captured DVIG, then a computed value whose formula depends on PagoVigencia. It reads
    ''' DVAC, DIASC, SEPD and the absence concepts, so those must be computed first. The final
    ''' result is never negative.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mT As CLS_TRABAJADORc
        Dim mC As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_NO_LABORADOS As Double = 0
        Dim DIAS_PAGADOS_NORMALES As Double = 0
        Dim DIAS_A_PAGAR As Double = 0
        Try
            mT = mTRABAJADOR
            mC = mCONCEPTOS
            If mC("DNOM").Capturado Then
                mC("DNOM").Total = mC("DNOM").Cap1
                mC("DVIG").Total = mC("DNOM").Cap1
            ElseIf mC("DVIG").Capturado Then
                mC("DNOM").Total = mC("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                mC("DNOM").Total = mT.DiasTrabajados - mC("DVAC").Total
                DIAS_A_PAGAR = mC("DNOM").Total
                mC("DNOM").Total = DIAS_A_PAGAR - (DIAS_NO_LABORADOS + DIAS_PAGADOS_NORMALES) + mC("SEPD").Total
            Else
                ' SEPD days are added to the worked days before anything is subtracted.
                DIAS_A_PAGAR = (mT.DiasTrabajados + mC("SEPD").Total)
                DIAS_NO_LABORADOS = mC("DVAC").Total + mC("DIASC").Total
                DIAS_PAGADOS_NORMALES = mC("DIASF").Total + mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + _
                                        mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total

                ' Vacation and paid-leave days (DVAC and DIASC) come off first, and this interim
                ' figure is clamped at zero.
                mC("DNOM").Total = DIAS_A_PAGAR - DIAS_NO_LABORADOS
                If mC("DNOM").Total < 0 Then mC("DNOM").Total = 0

                ' Copying each Total into Cap1 makes both fields of every absence concept equal,
                ' so the DAUS Cap1 sum below matches its Total sum.
                mC("DIASF").Cap1 = mC("DIASF").Total
                mC("DINCAP").Cap1 = mC("DINCAP").Total
                mC("DIASM").Cap1 = mC("DIASM").Total
                mC("DIAST").Cap1 = mC("DIAST").Total
                mC("DIASO").Cap1 = mC("DIASO").Total
                mC("DIASP").Cap1 = mC("DIASP").Total
                mC("DIASR").Cap1 = mC("DIASR").Total
                mC("DIASS").Cap1 = mC("DIASS").Total

                ' Unlike c_DAUS, this sum also includes DINCAP, DIASM and DIAST, so DAUS here
                ' covers eight concepts rather than five.
                mC("DAUS").Cap1 = mC("DINCAP").Cap1 + mC("DIASM").Cap1 + mC("DIAST").Cap1 + mC("DIASF").Cap1 + _
                                  mC("DIASO").Cap1 + mC("DIASP").Cap1 + mC("DIASR").Cap1 + mC("DIASS").Cap1

                mC("DAUS").Total = mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + mC("DIASF").Total + _
                                       mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total
                mC("DAUS").Total = mC("DIASF").Total + mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + _
                                       mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total

                ' Worked example: 15 worked days with SEPD 0, DVAC 2 and DIASC 1 give 12. Absences
                ' totalling 3 then leave DNOM at 9. If the absences exceed the remaining days, the
                ' final clamp below sets DNOM to 0.
                mC("DNOM").Total = mC("DNOM").Total - mC("DAUS").Total
            End If

            ' This clamp applies to every branch, including captured values, so a negative
            ' captured DNOM ends up as 0.
            If mC("DNOM").Total < 0 Then mC("DNOM").Total = 0

        Catch ex As Exception
            ' The worker key is put into the message so the failing worker can be identified; the
            ' error is not rethrown.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the perception concepts listed in ConceptosPrevisionSocial into concept 49. It then
    ''' sets the exempt part EX49 to no more than a limit equal to a daily base times the paid days
    ''' (DNOM plus DPEND). Because it reads other concepts' totals, it must run after DNOM and after
    ''' those perceptions are computed.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' DIAS is an Integer, so a fractional sum of DNOM and DPEND is rounded when it is
            ' assigned.
            Dim DIAS As Integer = mC("DNOM").Total + mC("DPEND").Total
            ' The daily base is the UMA when concept 49 has AplicaUma set to "SI", and the minimum
            ' wage otherwise. The product is truncated: a base of 100.7 over 15 days gives 1510.5,
            ' kept as 1510.
            Dim PS As Double = Decimal.Truncate(CDbl(IIf(mC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DIAS)

            ' Only concepts whose TipoConcepto is P are considered, and each match adds its Total
            ' onto concept 49's existing Total.
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS

                Dim myConcepto As String = Concepto.Clave.Trim + ","
                If Concepto.TipoConcepto.Trim = "P" Then
                    ' Spaces are stripped from the list and a comma is put in front of it, while
                    ' the key is searched with a comma on both sides, so key 2 cannot match 20.
                    ' For example, the list "10, 20," becomes ",10,20," and key 20 is found as
                    ' ",20,".
                    If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & myConcepto)) Then
                        mC("49").Total += Concepto.Total
                    End If
                End If
            Next

            ' The exempt amount is the total, capped at the limit computed from the daily base
            ' times the days.
            mC("EX49").Total = Math.Min(mC("49").Total, PS)


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC's Total either from a captured Cap1 that is non-zero or from the worker's
    ''' DiasVacaciones when that is positive. In every other case DVAC keeps the Total it already
    ''' had.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DIAS_VAC As Integer

            ' A captured DVAC whose Cap1 is zero does not reset Total to zero; the previous Total
            ' stays.
            If (mC.Item("DVAC").Capturado) Then

                If mC.Item("DVAC").Cap1 <> 0 Then
                    mC.Item("DVAC").Total = mC.Item("DVAC").Cap1
                End If

            Else

                DIAS_VAC = mT.DiasVacaciones

                ' Zero or negative vacation days leave Total unchanged instead of writing 0,
                ' unlike c_DVAC, which always writes its count.
                If DIAS_VAC > 0 Then
                    mC.Item("DVAC").Total = DIAS_VAC
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function
End Class
