' Counts, for one worker and one payroll period, the days recorded for each absence, permit,
' incapacity and rest concept, and stores the counts in that concept's Cap1 and Total in the
' shared concept collection. Each counting function first checks whether the concept was captured
' by hand; if so, it copies Cap1 into Total and counts nothing. Otherwise it builds a date window
' from either the period's cut dates or its normal dates, moves the start forward to the worker's
' last movement date when that date falls inside the window, and counts the matching rows in one
' of the global tables gdtFALTAS, gdtAUSENTISMOSc or gdtINCAPACIDADES. c_DAUS_DiasDeAusentismos
' adds up five of these concepts, so it must run after them. Errors are shown in a message box
' instead of being rethrown, and no function assigns a return value, so each returns Nothing.
#Region "IMPORTS"
Imports LORVAVEX.ESPIRIT.PUBLIC_RECURSOS
Imports MINETRA.NOMINA.BASES
Imports MINETRA.NOMINA.LOGIC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.LOGIC.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.LOGIC.MOD_TABLAS
Imports MINETRA.SERVICIOS.LOGIC
Imports System.Math
#End Region

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

#Region "CONCEPTOS"
    ''' <summary>
    ''' Counts unjustified absence days (type 'F' rows in gdtFALTAS) for the worker within the
    ''' period window and writes the count to the DIASF concept. The result goes only into the
    ''' concept collection, which other formulas such as c_DAUS_DiasDeAusentismos read later.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            ' A manually captured value wins: Total mirrors Cap1 and the tables are not consulted,
            ' so a user's edit is never replaced by the computed count.
            If lConcepto("DIASF").Capturado Then
                lConcepto("DIASF").Total = lConcepto("DIASF").Cap1
            Else
                ' Automatic counting happens only when PagoVigencia is exactly "NO"; for any other
                ' value the function leaves DIASF untouched, keeping whatever Cap1 and Total it
                ' already had.
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S    F A L T A S 
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                ' The absence cut setting selects the window: "A" uses the period's cut dates, and
                ' any other value uses the regular start and end dates of the period.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    ' When the worker's last movement date lies inside the window, counting starts
                    ' on that date, so earlier rows are left out. Example: a window from 01/03 to
                    ' 15/03 with FechaUltimoMov on 10/03 counts rows from 10/03 to 15/03, but a
                    ' movement on 20/02 leaves the start at 01/03.
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                ' The filter matches on the trimmed worker key, an inclusive date range on both
                ' ends with the dates written as dd/MM/yyyy text, and the record type code; the
                ' same shape is reused with a different type code in each absence function below.
                lRes = "(cve146='" & lTrabajador.Clave.Trim & "') and " & _
                       "(fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='F')"
                ' Each matching row counts as one day, so the result is the number of rows the
                ' DataTable filter returns.
                lDias = gdtFALTAS.Select(lRes).Length

                ' For workers whose payroll type key is "1", the count is capped at 6; for
                ' example, 8 matching rows give 6. Other payroll types keep the raw count.
                If lTrabajador.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6 'quincenal

                ' Both Cap1 and Total receive the count, so later sums over Cap1 or over Total see
                ' the same figure for a computed concept.
                lConcepto("DIASF").Cap1 = lDias
                lConcepto("DIASF").Total = lDias

            End If

        Catch ex As Exception
            ' Any exception is reported with the function name and stops processing for this
            ' concept only; values already written before the failure stay in the collection.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity permit days from gdtAUSENTISMOSc using type code 'PP'. Unlike the other
    ''' counting functions, it has no PagoVigencia check, so a value that was not captured by hand
    ''' is recounted whatever that parameter holds.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO

            Dim lDias As Integer = 0

            If lConcepto("DPXP").Capturado Then
                lConcepto("DPXP").Total = lConcepto("DPXP").Cap1
            Else
                '-----------------------------------------------------------------------
                ' C O N T A R     D P X P 
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                ' The same absence cut setting used for the gdtFALTAS concepts selects the window
                ' here.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                lRes = "(cve146='" & lTrabajador.Clave.Trim & "') and " & _
                       "(fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='PP')"
                ' No cap is applied to this count; the raw number of matching rows goes into both
                ' Cap1 and Total.
                lDias = gdtAUSENTISMOSc.Select(lRes).Length
                lConcepto("DPXP").Cap1 = lDias
                lConcepto("DPXP").Total = lDias

            End If

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general illness incapacity days: rows in gdtINCAPACIDADES with type 'I' and
    ''' classification 'E'. This table uses the CLAVE_TRABAJADOR and FECHA column names instead of
    ''' the columns used for absences.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lConcepto("DINCAP").Capturado Then
                lConcepto("DINCAP").Total = lConcepto("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S    I N C A P A C I D A D     
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                ' Incapacities have their own cut setting, TipoCorteIncapacidades, so their window
                ' can differ from the absence window for the same period.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                ' Beyond the worker and date range, the filter requires both the incapacity type
                ' and the classification letter; the other incapacity functions change only that
                ' letter.
                lRes = "(CLAVE_TRABAJADOR='" & lTrabajador.Clave.Trim & "') and " & _
                       "(FECHA>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='I') and " & _
                       "(clasificacion = 'E')"
                lDias = gdtINCAPACIDADES.Select(lRes).Length

                ' When the period category starts with "S", the count is capped at 6; for example,
                ' 9 matching rows become 6. An empty category matches neither this cap nor the
                ' next one.
                If Mid(lPeriodo.Categoria, 1, 1) = "S" And lDias > 6 Then lDias = 6 'semanal
                ' When the category starts with "Q", the cap is 15, but only for workers whose
                ' CategoriaFactor is "C" and only when PagoConfianza is set. For example, 17 rows
                ' become 15 under those conditions and stay 17 for any other worker.
                If Mid(lPeriodo.Categoria, 1, 1) = "Q" And lTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lDias > 15 Then lDias = 15 'Quincenal
                lConcepto("DINCAP").Cap1 = lDias
                lConcepto("DINCAP").Total = lDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity incapacity days, using classification 'M', with the same window, start
    ''' shift and caps as c_DINCAP_DiasIncapacidadEG.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lConcepto("DIASM").Capturado Then
                lConcepto("DIASM").Total = lConcepto("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S    I N C A P A C I D A D     
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                lRes = "(CLAVE_TRABAJADOR='" & lTrabajador.Clave.Trim & "') and " & _
                       "(FECHA>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='I') and " & _
                       "(clasificacion = 'M')"
                lDias = gdtINCAPACIDADES.Select(lRes).Length

                ' Weekly cap: a category starting with "S" limits the count to 6.
                If Mid(lPeriodo.Categoria, 1, 1) = "S" And lDias > 6 Then lDias = 6 'semanal
                ' Fortnightly cap of 15, applied only when the category starts with "Q", the
                ' worker's CategoriaFactor is "C" and PagoConfianza is set.
                If Mid(lPeriodo.Categoria, 1, 1) = "Q" And lTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lDias > 15 Then lDias = 15 'Quincenal
                lConcepto("DIASM").Cap1 = lDias
                lConcepto("DIASM").Total = lDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts work-risk incapacity days, using classification 'T'; the logic is otherwise the same
    ''' as the other two incapacity functions.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lConcepto("DIAST").Capturado Then
                lConcepto("DIAST").Total = lConcepto("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S    I N C A P A C I D A D     
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                ' The incapacity cut setting, not the absence setting, chooses between the cut
                ' dates and the regular period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                lRes = "(CLAVE_TRABAJADOR='" & lTrabajador.Clave.Trim & "') and " & _
                       "(FECHA>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='I') and " & _
                       "(clasificacion = 'T')"
                lDias = gdtINCAPACIDADES.Select(lRes).Length

                ' The same two caps as the other incapacity concepts apply: 6 for weekly
                ' categories, and 15 for fortnightly categories under the same worker and
                ' parameter conditions.
                If Mid(lPeriodo.Categoria, 1, 1) = "S" And lDias > 6 Then lDias = 6 'semanal
                If Mid(lPeriodo.Categoria, 1, 1) = "Q" And lTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lDias > 15 Then lDias = 15 'Quincenal

                lConcepto("DIAST").Cap1 = lDias
                lConcepto("DIAST").Total = lDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts solidarity permit days: type 'O' rows in gdtFALTAS. DIASO is one of the five concepts
    ''' summed by c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lConcepto("DIASO").Capturado Then
                lConcepto("DIASO").Total = lConcepto("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S    S O L I D A R I O S      
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                lRes = "(cve146='" & lTrabajador.Clave.Trim & "') and " & _
                       "(fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='O')"
                ' The count comes from the same table as unjustified absences, and only the type
                ' code tells the two apart.
                lDias = gdtFALTAS.Select(lRes).Length

                ' Same cap as DIASF: payroll type "1" limits the count to 6.
                If lTrabajador.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6 'quincenal

                lConcepto("DIASO").Cap1 = lDias
                lConcepto("DIASO").Total = lDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unpaid permit days: type 'P' rows in gdtFALTAS. The result feeds the DAUS total.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO

            Dim lDias As Integer = 0

            If lConcepto("DIASP").Capturado Then
                lConcepto("DIASP").Total = lConcepto("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S    S I N    S U E L D O      
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                ' Type 'P' is matched exactly, so paternity rows typed 'PP' are not counted here;
                ' those are also stored in a different table.
                lRes = "(cve146='" & lTrabajador.Clave.Trim & "') and " & _
                       "(fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='P')"
                lDias = gdtFALTAS.Select(lRes).Length

                ' Payroll type "1" caps the count at 6, as in the other gdtFALTAS concepts.
                If lTrabajador.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6 'quincenal

                lConcepto("DIASP").Cap1 = lDias
                lConcepto("DIASP").Total = lDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts late-arrival records (type 'R' in gdtFALTAS) as days for DIASR, which is also part of
    ''' the DAUS sum.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO

            Dim lDias As Integer = 0

            If lConcepto("DIASR").Capturado Then
                lConcepto("DIASR").Total = lConcepto("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S    R E T A R D O      
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                lRes = "(cve146='" & lTrabajador.Clave.Trim & "') and " & _
                       "(fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='R')"
                ' Each late-arrival row adds one to the count, whatever time it records.
                lDias = gdtFALTAS.Select(lRes).Length

                If lTrabajador.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6 'quincenal

                lConcepto("DIASR").Cap1 = lDias
                lConcepto("DIASR").Total = lDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts suspension days: type 'S' rows in gdtFALTAS. This is the last of the five concepts
    ''' that DAUS adds up.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO
            Dim lDias As Integer = 0

            If lConcepto("DIASS").Capturado Then
                lConcepto("DIASS").Total = lConcepto("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S    S U S P E N D I D O      
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                lRes = "(cve146='" & lTrabajador.Clave.Trim & "') and " & _
                       "(fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='S')"
                lDias = gdtFALTAS.Select(lRes).Length

                ' The payroll type "1" cap of 6 applies here as well, before the value is stored.
                If lTrabajador.ClaveTipoNomina.Trim = "1" And lDias > 6 Then lDias = 6 'quincenal
                lConcepto("DIASS").Cap1 = lDias
                lConcepto("DIASS").Total = lDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up the five gdtFALTAS-based concepts (DIASF, DIASO, DIASP, DIASR, DIASS) into DAUS. It
    ''' reads their stored values, so it must be called after those five functions for the same
    ''' worker; otherwise it sums stale or default values.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO

            ' The sum is done only when PagoVigencia is "NO", the same condition under which the
            ' five source concepts are counted automatically. For any other value DAUS is left as
            ' it was.
            If gPARAMS02.PagoVigencia = "NO" Then
                '-----------------------------------------------------------------------
                ' S U M A R I Z A    COLUMNAS    DE    AUSENTISMO A TOTALES 
                '-----------------------------------------------------------------------
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                ' Cap1 values are added separately from Total values. Example: DIASF 2, DIASO 0,
                ' DIASP 1, DIASR 3 and DIASS 0 give a DAUS Cap1 of 6. A captured source concept
                ' adds its typed Cap1 here.
                lConcepto("DAUS").Cap1 = lConcepto("DIASF").Cap1 + lConcepto("DIASO").Cap1 + lConcepto("DIASP").Cap1 + lConcepto("DIASR").Cap1 + lConcepto("DIASS").Cap1
                ' Total is summed from the sources' own Totals. For captured sources, Total equals
                ' Cap1 after their copy step, so the two sums match when every source was
                ' processed first.
                lConcepto("DAUS").Total = lConcepto("DIASF").Total + lConcepto("DIASO").Total + lConcepto("DIASP").Total + lConcepto("DIASR").Total + lConcepto("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid permit days: type 'C' rows in gdtAUSENTISMOSc. This concept is not part of the
    ''' DAUS sum.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO

            Dim lDias As Integer = 0

            If lConcepto("DIASC").Capturado Then
                lConcepto("DIASC").Total = lConcepto("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S      P E R M I S O     C O N S U E L D O      
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                lRes = "(cve146='" & lTrabajador.Clave.Trim & "') and " & _
                       "(fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='C')"
                ' Each matching row in gdtAUSENTISMOSc counts as one day, and no cap is applied.
                lDias = gdtAUSENTISMOSc.Select(lRes).Length
                ' Only Total receives the count; Cap1 keeps its previous value, so code that reads
                ' DIASC.Cap1 does not see the computed days.
                lConcepto("DIASC").Total = lDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days: type 'D' rows in gdtAUSENTISMOSc within the window. It uses the same
    ''' capture check and PagoVigencia check as the other counting functions.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPeriodo As CLS_PERIODO = mPERIODO

            Dim lDias As Integer = 0

            If lConcepto("DDESC").Capturado Then
                lConcepto("DDESC").Total = lConcepto("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                '-----------------------------------------------------------------------
                ' C O N T A R     D I A S      D E     D E S C A N S O      
                '-----------------------------------------------------------------------
                Dim lRes As String
                Dim lFechaInicio As Date
                Dim lFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFechaInicio = lPeriodo.FechaCorteInicial
                    lFechaFinal = lPeriodo.FechaCorteFinal
                Else
                    lFechaInicio = lPeriodo.FechaInicial
                    lFechaFinal = lPeriodo.FechaFinal
                End If
                '---------------------------------------

                If lTrabajador.FechaUltimoMov >= lFechaInicio And lTrabajador.FechaUltimoMov <= lFechaFinal Then
                    lFechaInicio = lTrabajador.FechaUltimoMov
                End If

                lRes = "(cve146='" & lTrabajador.Clave.Trim & "') and " & _
                       "(fha194>='" & Format(lFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='D')"
                ' The window, the start shift to FechaUltimoMov and the inclusive date filter work
                ' exactly as in the other absence functions.
                lDias = gdtAUSENTISMOSc.Select(lRes).Length
                ' As with DIASC, only Total is written and no cap is applied, so a count of 2 rows
                ' leaves Total at 2 and Cap1 unchanged.
                lConcepto("DDESC").Total = lDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

#End Region

End Class
