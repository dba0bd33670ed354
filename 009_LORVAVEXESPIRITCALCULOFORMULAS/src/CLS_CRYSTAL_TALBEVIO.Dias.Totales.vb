' Computes day-count payroll concepts for one worker and one period, such as incapacity,
' permission, delay, suspension, rest, vacation and payroll days, and writes each into the entry
' of the concept collection with the matching key rather than returning it. Most methods follow
' one pattern: a captured entry copies its Cap1 into Total; otherwise, when PagoVigencia is "NO",
' they choose a date window, move its start up to the worker's last movement date if that date
' falls inside, and count matching rows in a shared global DataTable. c_DAUS_DiasDeAusentismos and
' c_DNOM_DiasDeNomina only read the Totals and Cap1 values the counting methods store, so those
' counts must be set before they run for the sums to include them. c_49_PREVISION_SOCIAL_ in turn
' reads DNOM and DPEND. Any exception is caught and shown in a message box, and the concepts keep
' whatever was written before the failure.
Imports System.Windows.Forms
Imports Engineering.EN.NE
Imports LORVAVEX.ESPIRIT.TABLAS

Partial Public Class CLS_CRYSTAL_TALBEVIO
#Region "Formulas Resolver Ausentismo"
    ''' <summary>
    ''' Counts incapacity days as rows of gdtINCAPACIDADES with tipo 'I' and clasificacion 'T', so
    ''' each matching row adds one day and two rows on the same date count twice. It uses
    ''' TipoCorteIncapacidades to choose the window, not TipoCorteAusentismo, and writes the count
    ''' to both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                'Incapacidades
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    Dim DiasIncapasidades As Integer
                    mPeriodo1 = mPERIODO
                    DiasIncapasidades = 0

                    ' A captured value wins, and no rows are counted. Total takes Cap1 as entered.
                    If (.Item("DIAST").Capturado) Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                    Else
                        ' For any PagoVigencia other than "NO", including "SI", neither Cap1 nor
                        ' Total is touched here, so both keep their earlier values.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' "A" selects the period's cut-off dates. Any other value, including
                            ' an empty one, selects the period's regular start and end.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = mPeriodo1.FechaCorteInicial
                                mFechaFinal = mPeriodo1.FechaCorteFinal
                            Else
                                mFechaInicial = mPeriodo1.FechaInicial
                                mFechaFinal = mPeriodo1.FechaFinal
                            End If
                            ' The start moves only when the last movement lies inside the window,
                            ' both ends included. Example: a window from day 1 to day 15 with a
                            ' movement on day 10 becomes day 10 to day 15. A movement before day 1
                            ' or after day 15 leaves the window as it was.
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            ' Both date bounds are inclusive and are written as dd/MM/yyyy text
                            ' inside the filter expression. The worker key is trimmed before it is
                            ' compared.
                            Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            DiasIncapasidades = gdtINCAPACIDADES.Select(Filtro).Length
                            ' Only the first character of the period category is tested. VB's And
                            ' evaluates both sides, so DiasIncapasidades is compared even when the
                            ' category does not match. Example: 8 matching rows in an "S" period
                            ' are stored as 6.
                            If Mid(mPeriodo1.Categoria, 1, 1) = "S" And DiasIncapasidades > 6 Then
                                DiasIncapasidades = 6
                            End If
                            ' The cap of 15 applies only when all three conditions hold together
                            ' with a count above 15. Example: 18 rows in a "Q" period for a "C"
                            ' worker with PagoConfianza set give 15. Any other combination keeps
                            ' 18.
                            If Mid(mPeriodo1.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And DiasIncapasidades > 15 Then
                                DiasIncapasidades = 15
                            End If
                            ' Cap1 is written as well as Total so that c_DAUS_DiasDeAusentismos
                            ' and c_DNOM_DiasDeNomina, which sum Cap1 values, see the computed
                            ' count.
                            .Item("DIAST").Cap1 = DiasIncapasidades
                            .Item("DIAST").Total = .Item("DIAST").Cap1
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so the calculation run goes on with the concept
            ' values as they stood at the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'O' in gdtFALTAS for the worker, using the cve146 key column and the
    ''' fha194 date column. The window is chosen with TipoCorteAusentismo. Unlike the incapacity
    ''' count, the cap of 6 depends on the worker's payroll type, not on the period category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                'Permisos
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    Dim DiasFaltas As Integer
                    mPeriodo1 = mPERIODO
                    DiasFaltas = 0

                    ' A captured entry bypasses counting. Total copies Cap1 unchanged.
                    If (.Item("DIASO").Capturado) Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPeriodo1.FechaCorteInicial
                                mFechaFinal = mPeriodo1.FechaCorteFinal
                            Else
                                mFechaInicial = mPeriodo1.FechaInicial
                                mFechaFinal = mPeriodo1.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            ' Inclusive date range, trimmed key and the single tipo letter 'O'
                            ' select the rows. Each matching row counts as one day.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                            DiasFaltas = gdtFALTAS.Select(Filtro).Length
                            ' The cap applies only when the trimmed payroll type is exactly "1".
                            ' Example: 9 rows become 6 for type "1" and stay 9 for any other type.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                                DiasFaltas = 6
                            End If
                            ' Cap1 and Total end up equal whether the value was captured or
                            ' counted, which keeps the Cap1 and Total sums in
                            ' c_DAUS_DiasDeAusentismos in step for this concept.
                            .Item("DIASO").Cap1 = DiasFaltas
                            .Item("DIASO").Total = .Item("DIASO").Cap1
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same window, filter columns and payroll-type cap of 6 as
    ''' c_DIASO_DiasPermisoSolidario, but counts rows of type 'P' and stores the result under DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                'Permisos
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    Dim DiasFaltas As Integer
                    mPeriodo1 = mPERIODO
                    DiasFaltas = 0

                    If (.Item("DIASP").Capturado) Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPeriodo1.FechaCorteInicial
                                mFechaFinal = mPeriodo1.FechaCorteFinal
                            Else
                                mFechaInicial = mPeriodo1.FechaInicial
                                mFechaFinal = mPeriodo1.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            ' Only the tipo letter differs from the DIASO filter. Each matching
                            ' row is one day.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                            DiasFaltas = gdtFALTAS.Select(Filtro).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                                DiasFaltas = 6
                            End If
                            ' Storing the count in both fields lets the later Cap1 and Total sums
                            ' agree.
                            .Item("DIASP").Cap1 = DiasFaltas
                            .Item("DIASP").Total = .Item("DIASP").Cap1
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same window, filter columns and payroll-type cap of 6 as the permission counts,
    ''' with rows of type 'R', and stores the result under DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                'Permisos
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    Dim DiasFaltas As Integer
                    mPeriodo1 = mPERIODO
                    DiasFaltas = 0

                    If (.Item("DIASR").Capturado) Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPeriodo1.FechaCorteInicial
                                mFechaFinal = mPeriodo1.FechaCorteFinal
                            Else
                                mFechaInicial = mPeriodo1.FechaInicial
                                mFechaFinal = mPeriodo1.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            ' Each row of type 'R' in the window counts as one, with no weighting
                            ' by duration.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            DiasFaltas = gdtFALTAS.Select(Filtro).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                                DiasFaltas = 6
                            End If
                            .Item("DIASR").Cap1 = DiasFaltas
                            .Item("DIASR").Total = .Item("DIASR").Cap1
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same window, filter columns and payroll-type cap of 6 as the permission counts,
    ''' with rows of type 'S', and stores the result under DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                'Suspendido
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    Dim DiasFaltas As Integer
                    mPeriodo1 = mPERIODO
                    DiasFaltas = 0

                    If (.Item("DIASS").Capturado) Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPeriodo1.FechaCorteInicial
                                mFechaFinal = mPeriodo1.FechaCorteFinal
                            Else
                                mFechaInicial = mPeriodo1.FechaInicial
                                mFechaFinal = mPeriodo1.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            ' Each row of type 'S' in the window counts as one day.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                            DiasFaltas = gdtFALTAS.Select(Filtro).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                                DiasFaltas = 6
                            End If
                            .Item("DIASS").Cap1 = DiasFaltas
                            .Item("DIASS").Total = .Item("DIASS").Cap1
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds five day concepts into DAUS, keeping separate sums for Cap1 and for Total. Whether DAUS
    ''' is captured is never checked, so any DAUS value is overwritten whenever PagoVigencia is
    ''' "NO". c_DNOM_DiasDeNomina later replaces DAUS with an eight-concept sum in its computed "NO"
    ''' branch.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    mPeriodo1 = mPERIODO

                    If (gPARAMS02.PagoVigencia = "NO") Then
                        Dim mFechaInicial As Date
                        Dim mFechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPeriodo1.FechaCorteInicial
                            mFechaFinal = mPeriodo1.FechaCorteFinal
                        Else
                            mFechaInicial = mPeriodo1.FechaInicial
                            mFechaFinal = mPeriodo1.FechaFinal
                        End If
                        If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        ' Cap1 and Total are summed separately. For DIASO, DIASP, DIASR and DIASS
                        ' the two fields match once their methods have run, and DIASF is read as
                        ' stored. Example: DIASF 1, DIASO 0, DIASP 2, DIASR 1 and DIASS 0 give a
                        ' DAUS of 4.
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
    ''' Counts paid-permission rows of type 'C' in gdtAUSENTISMOSc, without any cap. Only Total is
    ''' written, so Cap1 keeps its previous value when the count is computed.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                'Permisos
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    Dim nDias As Integer
                    mPeriodo1 = mPERIODO
                    nDias = 0

                    If (.Item("DIASC").Capturado) Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPeriodo1.FechaCorteInicial
                                mFechaFinal = mPeriodo1.FechaCorteFinal
                            Else
                                mFechaInicial = mPeriodo1.FechaInicial
                                mFechaFinal = mPeriodo1.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                            ' Each row of type 'C' for the worker in the inclusive window counts
                            ' as one day.
                            nDias = gdtAUSENTISMOSc.Select(Filtro).Length
                            .Item("DIASC").Total = nDias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days as rows of type 'D' in gdtAUSENTISMOSc, without any cap. Only Total is set.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                'Descansos
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    Dim nDias As Integer
                    mPeriodo1 = mPERIODO
                    nDias = 0

                    If (.Item("DDESC").Capturado) Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPeriodo1.FechaCorteInicial
                                mFechaFinal = mPeriodo1.FechaCorteFinal
                            Else
                                mFechaInicial = mPeriodo1.FechaInicial
                                mFechaFinal = mPeriodo1.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            ' Same filter shape as the other gdtAUSENTISMOSc counts, with tipo
                            ' 'D'.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                            nDias = gdtAUSENTISMOSc.Select(Filtro).Length
                            .Item("DDESC").Total = nDias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'X' in gdtAUSENTISMOSc into DIASX Total, using the same window rule and
    ''' no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                'Permisos
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    Dim nDias As Integer
                    mPeriodo1 = mPERIODO
                    nDias = 0

                    If (.Item("DIASX").Capturado) Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPeriodo1.FechaCorteInicial
                                mFechaFinal = mPeriodo1.FechaCorteFinal
                            Else
                                mFechaInicial = mPeriodo1.FechaInicial
                                mFechaFinal = mPeriodo1.FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            ' Each row of type 'X' in the window adds one to the Total.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                            nDias = gdtAUSENTISMOSc.Select(Filtro).Length
                            .Item("DIASX").Total = nDias
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows in gdtVACACIONES whose CLAVE_AUSENTISMO is 'V', with the window chosen
    ''' by TipoCorteVacaciones. It writes DVAC Total, which c_DNOM_DiasDeNomina subtracts from the
    ''' payroll days.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                'Vacaciones
                With mCONCEPTOS
                    Dim mPeriodo1 As CLS_PERIODO
                    Dim nDias As Integer
                    mPeriodo1 = mPERIODO
                    nDias = 0

                    If (.Item("DVAC").Capturado) Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        ' This branch runs whatever PagoVigencia is, so vacation days are counted
                        ' even under "SI", unlike the absence counts above.
                        Dim Filtro As String
                        Dim mFechaInicial As Date
                        Dim mFechaFinal As Date
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            mFechaInicial = mPeriodo1.FechaCorteInicial
                            mFechaFinal = mPeriodo1.FechaCorteFinal
                        Else
                            mFechaInicial = mPeriodo1.FechaInicial
                            mFechaFinal = mPeriodo1.FechaFinal
                        End If
                        If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        ' Each matching vacation row counts as one day.
                        nDias = gdtVACACIONES.Select(Filtro).Length

                        .Item("DVAC").Total = nDias
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DNOM Total, the payroll days, in this order of precedence: a captured DNOM, then a
    ''' captured DVIG, then a value computed from the worker's DiasTrabajados. A final clamp keeps
    ''' the result from going below zero. The computed "NO" branch also copies the absence Totals
    ''' into Cap1 and rebuilds DAUS.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrabajados As Double = 0
        Dim TotalFallasDias As Double = 0
        Dim TotalPendientes As Double = 0

        Try
            mTRABAJADOR1 = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS

            ' A captured DNOM also sets DVIG Total, so both concepts carry the same day count.
            If (mCONCEPTOS1.Item("DNOM").Capturado) Then
                mCONCEPTOS1.Item("DNOM").Total = mCONCEPTOS1.Item("DNOM").Cap1
                mCONCEPTOS1.Item("DVIG").Total = mCONCEPTOS1.Item("DNOM").Cap1
            ElseIf mCONCEPTOS1.Item("DVIG").Capturado Then
                ' DNOM copies DVIG's Total, not its Cap1, so DVIG Total must already hold the
                ' intended value.
                mCONCEPTOS1.Item("DNOM").Total = mCONCEPTOS1.Item("DVIG").Total
            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' Under "SI" the payroll days start from the worker's DiasTrabajados less the
                    ' vacation Total.
                    mCONCEPTOS1.Item("DNOM").Total = mTRABAJADOR1.DiasTrabajados - mCONCEPTOS1.Item("DVAC").Total
                    TotalPendientes = mCONCEPTOS1.Item("DNOM").Total
                    ' Both locals are still zero at this point, so the result is the worker's days
                    ' minus DVAC plus SEPD. Example: 15 − 2 + 1 gives 14.
                    mCONCEPTOS1.Item("DNOM").Total = TotalPendientes - (DiasTrabajados + TotalFallasDias) + mCONCEPTOS1("SEPD").Total
                Else
                    ' Pending days are the worker's DiasTrabajados plus the SEPD Total.
                    TotalPendientes = mTRABAJADOR1.DiasTrabajados + mCONCEPTOS1("SEPD").Total
                    ' This local holds vacation days plus paid-permission days, which are taken
                    ' off the pending days next.
                    DiasTrabajados = mCONCEPTOS1.Item("DVAC").Total + mCONCEPTOS1.Item("DIASC").Total
                    TotalFallasDias = mCONCEPTOS1.Item("DIASF").Total + mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS1.Item("DIASM").Total + mCONCEPTOS1.Item("DIAST").Total +
                                        mCONCEPTOS1("DIASO").Total + mCONCEPTOS1("DIASP").Total + mCONCEPTOS1("DIASR").Total + mCONCEPTOS1("DIASS").Total
                    ' Example: 15 pending days with 2 vacation days and 1 paid-permission day give
                    ' 12.
                    mCONCEPTOS1.Item("DNOM").Total = TotalPendientes - DiasTrabajados
                    ' The clamp comes before absences are subtracted. If vacation and paid
                    ' permission exceed the pending days, the subtraction below starts from 0
                    ' instead of a negative number.
                    If mCONCEPTOS1.Item("DNOM").Total < 0 Then mCONCEPTOS1.Item("DNOM").Total = 0


                    ' The eight absence Totals are copied into Cap1, which replaces any earlier
                    ' Cap1 values. After this the two fields agree for each of them.
                    mCONCEPTOS1.Item("DIASF").Cap1 = mCONCEPTOS1.Item("DIASF").Total
                    mCONCEPTOS1.Item("DINCAP").Cap1 = mCONCEPTOS1.Item("DINCAP").Total
                    mCONCEPTOS1.Item("DIASM").Cap1 = mCONCEPTOS1.Item("DIASM").Total
                    mCONCEPTOS1.Item("DIAST").Cap1 = mCONCEPTOS1.Item("DIAST").Total
                    mCONCEPTOS1.Item("DIASO").Cap1 = mCONCEPTOS1.Item("DIASO").Total
                    mCONCEPTOS1.Item("DIASP").Cap1 = mCONCEPTOS1.Item("DIASP").Total
                    mCONCEPTOS1.Item("DIASR").Cap1 = mCONCEPTOS1.Item("DIASR").Total
                    mCONCEPTOS1.Item("DIASS").Cap1 = mCONCEPTOS1.Item("DIASS").Total

                    ' DAUS here covers eight concepts, DINCAP, DIASM and DIAST among them. This
                    ' replaces the five-concept sum that c_DAUS_DiasDeAusentismos stores.
                    mCONCEPTOS1.Item("DAUS").Cap1 = mCONCEPTOS1.Item("DINCAP").Cap1 + mCONCEPTOS.Item("DIASM").Cap1 + mCONCEPTOS1.Item("DIAST").Cap1 +
                                                     mCONCEPTOS1.Item("DIASF").Cap1 + mCONCEPTOS1.Item("DIASO").Cap1 + mCONCEPTOS1.Item("DIASP").Cap1 +
                                                     mCONCEPTOS1.Item("DIASR").Cap1 + mCONCEPTOS1.Item("DIASS").Cap1

                    mCONCEPTOS1.Item("DAUS").Total = mCONCEPTOS1.Item("DINCAP").Total + mCONCEPTOS1.Item("DIASM").Total + mCONCEPTOS1.Item("DIAST").Total +
                                                     mCONCEPTOS1.Item("DIASF").Total + mCONCEPTOS1.Item("DIASO").Total + mCONCEPTOS1.Item("DIASP").Total +
                                                     mCONCEPTOS1.Item("DIASR").Total + mCONCEPTOS1.Item("DIASS").Total

                    mCONCEPTOS1.Item("DAUS").Total = mCONCEPTOS1.Item("DIASF").Total + mCONCEPTOS1.Item("DINCAP").Total + mCONCEPTOS1.Item("DIASM").Total + mCONCEPTOS1.Item("DIAST").Total +
                                         mCONCEPTOS1("DIASO").Total + mCONCEPTOS1("DIASP").Total + mCONCEPTOS1("DIASR").Total + mCONCEPTOS1("DIASS").Total

                    'Quitair Ausentismos
                    mCONCEPTOS1.Item("DNOM").Total = mCONCEPTOS1.Item("DNOM").Total - mCONCEPTOS1.Item("DAUS").Total
                End If
            End If

            ' The clamp runs after every branch, captured ones included. A negative captured DNOM
            ' therefore has Total 0 while its Cap1 stays as entered. Example: 12 days minus 14
            ' absence days gives −2, stored as 0.
            If mCONCEPTOS1.Item("DNOM").Total < 0 Then mCONCEPTOS1.Item("DNOM").Total = 0
        Catch ex As Exception
            ' The worker key in the message identifies which worker's calculation failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR1.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds into concept 49 the Total of every concept of type "P" whose key, followed by a comma,
    ''' appears as a whole entry in ConceptosPrevisionSocial. The list must therefore end each key with a comma.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim DiasAfectados As Integer
        Dim TopePrevision As Double
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCONCEPTO_1 As String
        Try

            mCONCEPTOS1 = mCONCEPTOS
            ' The sum of two Double Totals is stored in an Integer. VB rounds to the nearest whole
            ' number and sends halves to the even one, so 14.5 becomes 14 and 15.5 becomes 16.
            DiasAfectados = mCONCEPTOS1.Item("DNOM").Total + mCONCEPTOS1.Item("DPEND").Total

            ' The daily rate is UMA_Diario when concept 49 has AplicaUma set to "SI", and
            ' SalarioMinimoDf otherwise. It is multiplied by the day count and the fraction is cut
            ' off. Example: a rate of 100.5 over 7 days gives 703.5, truncated to 703.
            TopePrevision = Decimal.Truncate(CDbl(IIf(mCONCEPTOS1.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasAfectados)

            ' mCONCEPTOS and mCONCEPTOS1 point to the same collection, so concept 49 itself is
            ' visited by this loop too.
            For Each mCONCEPTO In mCONCEPTOS
                mCONCEPTO_1 = mCONCEPTO.Clave.Trim & ","
                ' Spaces are removed from the list and a leading comma is added, so only whole
                ' keys match. Example: with a list of "A1, B2," the key B2 matches ",B2," in
                ' ",A1,B2,", while the key 2 matches nothing. InStr returns a position, and
                ' And-ing it with the type test keeps only nonzero positions for concepts of type
                ' "P".
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mCONCEPTO_1) And mCONCEPTO.TipoConcepto.Trim = "P" Then
                    ' This adds onto whatever 49.Total already holds, because nothing resets it
                    ' here. EX49 then receives that amount, limited to TopePrevision.
                    mCONCEPTOS1.Item("49").Total += mCONCEPTO.Total
                End If
            Next

            ' Only EX49 is capped. Example: with 49 Total at 900 and a limit of 703, EX49 becomes
            ' 703 and 49 Total stays 900.
            mCONCEPTOS1("EX49").Total = mCONCEPTOS1.Item("49").Total
            If mCONCEPTOS1("EX49").Total > TopePrevision Then mCONCEPTOS1("EX49").Total = TopePrevision

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC Total from a captured Cap1 or from the worker's DiasVacaciones, and writes only
    ''' nonzero or positive values. It writes the same concept as c_DVAC_DiasDeVacaciones, so
    ''' whichever of the two runs later decides DVAC.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DiasVacaciones As Integer
            With mTRABAJADOR
                'Vacaciones
                With mCONCEPTOS
                    If (.Item("DVAC").Capturado) Then
                        ' A captured DVAC whose Cap1 is 0 leaves Total untouched, so an earlier
                        ' count is not wiped by an empty capture.
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        DiasVacaciones = mTRABAJADOR.DiasVacaciones
                        ' Zero or negative vacation days on the worker leave DVAC Total as it was.
                        If DiasVacaciones > 0 Then
                            .Item("DVAC").Total = DiasVacaciones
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
