' Computes payroll day-count concepts for one worker in one period by counting rows in shared
' in-memory DataTables held in MOD_TABLAS, and writes the counts into entries of the concepts
' collection keyed by concept code. Each counting method first honours a captured value: when the
' concept is marked Capturado, its Cap1 is copied into Total and nothing is counted. Otherwise the
' method picks a date window from either the period's cut-off dates or its ordinary dates,
' depending on a gPARAMS02 setting. It moves the window start forward to the worker's last
' movement date when that date falls inside the window, then filters rows by worker key, date
' range and a type code. c_DAUS_DiasDeAusentismos only adds up five other concepts, so those
' concepts must be filled before it runs. None of the functions assigns a return value, so each
' returns Nothing, and errors are shown in a message box instead of reaching the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.DAL.FINIQUITO
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports LORVAVEX.DATA

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

#Region "Public Functions"

    ''' <summary>
    ''' Counts paternity-leave rows (tipo 'PP') in gdtAUSENTISMOSc, keyed by cve146 and dated by
    ''' fha194. Unlike most methods here, it does not check PagoVigencia and does not cap the count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            ' A captured concept is kept as entered. Cap1 is copied into Total, and the early exit
            ' skips both the date logic and the table lookup.
            If oCONCEPTOS.Item("DPXP").Capturado Then
                oCONCEPTOS.Item("DPXP").Total = oCONCEPTOS.Item("DPXP").Cap1
                Exit Function
            End If

            ' A TipoCorteAusentismo of "A" makes the window the period's cut-off dates. Any other
            ' value, including an empty one, falls back to the ordinary period dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                FechaInicial = oPERIODO.FechaCorteInicial
                FechaFinal = oPERIODO.FechaCorteFinal
            Else
                FechaInicial = oPERIODO.FechaInicial
                FechaFinal = oPERIODO.FechaFinal
            End If

            ' This narrows the window for a worker whose last movement falls inside it, so rows
            ' dated before that movement are not counted. For example, with a window of
            ' 01/03–15/03 and a last movement on 10/03, the window becomes 10/03–15/03. A movement
            ' on 20/02 lies outside the window and leaves it unchanged. Both bounds are inclusive,
            ' and VB's And evaluates both comparisons.
            If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                FechaInicial = oTRABAJADOR.FechaUltimoMov
            End If

            ' The filter keeps rows that match the trimmed worker key, both inclusive date bounds
            ' formatted as dd/MM/yyyy text, and the type code. Each matching row counts as one
            ' unit in the result.
            strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') " _
                      & "and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                      & "and (tipo ='PP')"
            ' DataTable.Select returns the matching rows as an array. An empty match gives a
            ' zero-length array, so the concept is set to 0 rather than left unchanged.
            Dim FiltroAus = MOD_TABLAS.gdtAUSENTISMOSc.Select(strFiltro)
            liCantidadRegistros = FiltroAus.Length

            ' Cap1 and Total both receive the count, so later readers of either field see the same
            ' value.
            oCONCEPTOS.Item("DPXP").Cap1 = liCantidadRegistros
            oCONCEPTOS.Item("DPXP").Total = liCantidadRegistros
        Catch ex As Exception
            ' A failure anywhere above is only shown to the user, prefixed with the method name.
            ' The concept keeps whatever it held before the failing step.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity rows in gdtINCAPACIDADES, meaning tipo 'I' with
    ''' clasificacion 'E'. Its window is chosen by TipoCorteIncapacidades rather than by the
    ''' absenteeism setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            ' A captured value wins here as well. The early exit comes before the PagoVigencia
            ' check, so a captured concept gets its Total even when PagoVigencia is not "NO".
            If oCONCEPTOS.Item("DINCAP").Capturado Then
                oCONCEPTOS.Item("DINCAP").Total = oCONCEPTOS.Item("DINCAP").Cap1
                Exit Function
            End If

            ' Counting happens only when PagoVigencia is exactly "NO". For any other value, an
            ' uncaptured concept is left untouched, with no Cap1 or Total written.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' The incapacity methods read TipoCorteIncapacidades, so incapacities can use a
                ' different window source from absences. As with the absence setting, only "A"
                ' selects the cut-off dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                ' This table uses the columns CLAVE_TRABAJADOR and FECHA, unlike the cve146/fha194
                ' columns of the absence tables. It also filters on two codes: tipo and
                ' clasificacion.
                strFiltro = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='I') and (clasificacion = 'E')"
                Dim FiltroAus = MOD_TABLAS.gdtINCAPACIDADES.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                ' For payroll type "1" (trimmed), the count is capped at 6, while other payroll
                ' types keep the full count. For example, 8 matching rows become 6 for type "1"
                ' and stay 8 for type "2". ClaveTipoNomina is trimmed before the comparison, so
                ' padded keys still match.
                If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liCantidadRegistros > 6 Then
                    liCantidadRegistros = 6
                End If

                ' The capped value is stored in both Cap1 and Total.
                oCONCEPTOS.Item("DINCAP").Cap1 = liCantidadRegistros
                oCONCEPTOS.Item("DINCAP").Total = liCantidadRegistros
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity incapacity rows, meaning tipo 'I' with clasificacion 'M'. It follows the
    ''' same PagoVigencia gate, window rules and cap as c_DINCAP_DiasIncapacidadEG.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If oCONCEPTOS.Item("DIASM").Capturado Then
                oCONCEPTOS.Item("DIASM").Total = oCONCEPTOS.Item("DIASM").Cap1
                Exit Function
            End If

            ' Outside PagoVigencia "NO", DIASM keeps its previous values unless it was captured.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                strFiltro = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='I') and (clasificacion = 'M')"
                Dim FiltroAus = MOD_TABLAS.gdtINCAPACIDADES.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                ' The cap of 6 for payroll type "1" applies here as well. With 10 rows in the
                ' window, DIASM gets 6.
                If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liCantidadRegistros > 6 Then
                    liCantidadRegistros = 6
                End If

                oCONCEPTOS.Item("DIASM").Cap1 = liCantidadRegistros
                oCONCEPTOS.Item("DIASM").Total = liCantidadRegistros
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts work-risk incapacity rows, meaning tipo 'I' with clasificacion 'T'. It follows the
    ''' same rules as the other two incapacity methods.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If oCONCEPTOS.Item("DIAST").Capturado Then
                oCONCEPTOS.Item("DIAST").Total = oCONCEPTOS.Item("DIAST").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                strFiltro = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='I') and (clasificacion = 'T')"
                Dim FiltroAus = MOD_TABLAS.gdtINCAPACIDADES.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                ' The cap of 6 for payroll type "1" is applied before the count is stored.
                If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liCantidadRegistros > 6 Then
                    liCantidadRegistros = 6
                End If

                oCONCEPTOS.Item("DIAST").Cap1 = liCantidadRegistros
                oCONCEPTOS.Item("DIAST").Total = liCantidadRegistros
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'O' in gdtFALTAS. It is gated by PagoVigencia and uses the absenteeism
    ''' cut-off setting for its window.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If oCONCEPTOS.Item("DIASO").Capturado Then
                oCONCEPTOS.Item("DIASO").Total = oCONCEPTOS.Item("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' This method and the other gdtFALTAS counters use TipoCorteAusentismo, not the
                ' incapacity setting.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='O')"
                ' gdtFALTAS is keyed by cve146 and dated by fha194, the same column names used by
                ' gdtAUSENTISMOSc.
                Dim FiltroAus = MOD_TABLAS.gdtFALTAS.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                ' The cap of 6 for payroll type "1" also applies to the absence counters in
                ' gdtFALTAS.
                If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liCantidadRegistros > 6 Then
                    liCantidadRegistros = 6
                End If

                ' Setting Cap1 as well as Total keeps DIASO consistent for
                ' c_DAUS_DiasDeAusentismos, which sums both fields.
                oCONCEPTOS.Item("DIASO").Cap1 = liCantidadRegistros
                oCONCEPTOS.Item("DIASO").Total = liCantidadRegistros
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'P' in gdtFALTAS, with the same gate, window and cap as
    ''' c_DIASO_DiasPermisoSolidario.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If oCONCEPTOS.Item("DIASP").Capturado Then
                oCONCEPTOS.Item("DIASP").Total = oCONCEPTOS.Item("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='P')"
                ' This method counts the same table as DIASO, DIASR and DIASS, and only the tipo
                ' code differs between them.
                Dim FiltroAus = MOD_TABLAS.gdtFALTAS.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liCantidadRegistros > 6 Then
                    liCantidadRegistros = 6
                End If

                oCONCEPTOS.Item("DIASP").Cap1 = liCantidadRegistros
                oCONCEPTOS.Item("DIASP").Total = liCantidadRegistros
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'R' in gdtFALTAS, with the same gate, window and cap of 6 for payroll
    ''' type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If oCONCEPTOS.Item("DIASR").Capturado Then
                oCONCEPTOS.Item("DIASR").Total = oCONCEPTOS.Item("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='R')"
                Dim FiltroAus = MOD_TABLAS.gdtFALTAS.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liCantidadRegistros > 6 Then
                    liCantidadRegistros = 6
                End If

                ' DIASR's Cap1 and Total both feed the DAUS sums.
                oCONCEPTOS.Item("DIASR").Cap1 = liCantidadRegistros
                oCONCEPTOS.Item("DIASR").Total = liCantidadRegistros
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'S' in gdtFALTAS, with the same gate, window and cap of 6 for payroll
    ''' type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If oCONCEPTOS.Item("DIASS").Capturado Then
                oCONCEPTOS.Item("DIASS").Total = oCONCEPTOS.Item("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='S')"
                Dim FiltroAus = MOD_TABLAS.gdtFALTAS.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liCantidadRegistros > 6 Then
                    liCantidadRegistros = 6
                End If

                ' DIASS is the last of the five concepts that c_DAUS_DiasDeAusentismos adds
                ' together.
                oCONCEPTOS.Item("DIASS").Cap1 = liCantidadRegistros
                oCONCEPTOS.Item("DIASS").Total = liCantidadRegistros
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals absence days by adding the Cap1 and Total fields of DIASF, DIASO, DIASP, DIASR and
    ''' DIASS. It performs no table lookup and has no Capturado short-circuit, so a captured DAUS is
    ''' overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            ' The sums are written only under PagoVigencia "NO"; otherwise DAUS keeps its previous
            ' values.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                ' The Cap1 fields are added separately from the Total fields. For a captured
                ' concept, Total already equals Cap1, and each of the four counters shown here
                ' stores the same value in both. For example, DIASF 3, DIASO 1, DIASP 2, DIASR 0
                ' and DIASS 1 give a DAUS Cap1 of 7.
                oCONCEPTOS.Item("DAUS").Cap1 = oCONCEPTOS.Item("DIASF").Cap1 + oCONCEPTOS.Item("DIASO").Cap1 + oCONCEPTOS.Item("DIASP").Cap1 + oCONCEPTOS.Item("DIASR").Cap1 + oCONCEPTOS.Item("DIASS").Cap1
                ' The sum only reflects the current period when the five concepts were computed
                ' before this call; otherwise their earlier values are added.
                oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'C' in gdtAUSENTISMOSc. It has the PagoVigencia gate and the absenteeism
    ''' window but no cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If oCONCEPTOS.Item("DIASC").Capturado Then
                oCONCEPTOS.Item("DIASC").Total = oCONCEPTOS.Item("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='C')"
                Dim FiltroAus = MOD_TABLAS.gdtAUSENTISMOSc.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                ' Only Total is written here, so Cap1 keeps whatever value it held before.
                oCONCEPTOS.Item("DIASC").Total = liCantidadRegistros
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'D' in gdtAUSENTISMOSc, with the same gate and window as
    ''' c_DIASC_DiasPermisoConSueldo and no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If oCONCEPTOS.Item("DDESC").Capturado Then
                oCONCEPTOS.Item("DDESC").Total = oCONCEPTOS.Item("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='D')"
                Dim FiltroAus = MOD_TABLAS.gdtAUSENTISMOSc.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                ' As with DIASC, only Total receives the count and Cap1 is left as it was.
                oCONCEPTOS.Item("DDESC").Total = liCantidadRegistros
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'X' in gdtAUSENTISMOSc, with the same gate and window and no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If oCONCEPTOS.Item("DIASX").Capturado Then
                oCONCEPTOS.Item("DIASX").Total = oCONCEPTOS.Item("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                strFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') " _
                          & "and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') " _
                          & "and (tipo ='X')"
                Dim FiltroAus = MOD_TABLAS.gdtAUSENTISMOSc.Select(strFiltro)
                liCantidadRegistros = FiltroAus.Length

                ' Only Total is set, so a later read of DIASX.Cap1 does not reflect this count.
                oCONCEPTOS.Item("DIASX").Total = liCantidadRegistros

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows from two tables: dated rows inside the window from gdtVACACIONES, and
    ''' every 'V' row for the worker in gdtVACACIONESANTI. It has neither a Capturado check nor a
    ''' PagoVigencia gate, so it always recomputes DVAC.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' As Object
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim strFiltro As String
            Dim liCantidadRegistros As Integer = 0
            Dim liCantidadRegistros2 As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            ' The vacation window follows TipoCorteVacaciones, a setting separate from the absence
            ' and incapacity settings, and only "A" selects the cut-off dates.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaInicial = oPERIODO.FechaCorteInicial
                FechaFinal = oPERIODO.FechaCorteFinal
            Else
                FechaInicial = oPERIODO.FechaInicial
                FechaFinal = oPERIODO.FechaFinal
            End If

            If oTRABAJADOR.FechaUltimoMov >= FechaInicial And oTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                FechaInicial = oTRABAJADOR.FechaUltimoMov
            End If

            ' Here the date column is fecha and the type is read from CLAVE_AUSENTISMO rather than
            ' tipo.
            strFiltro = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim() _
                            & "') and (fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaFinal, "dd/MM/yyyy") _
                            & "') and (CLAVE_AUSENTISMO ='V')"
            Dim FiltroAus = MOD_TABLAS.gdtVACACIONES.Select(strFiltro)
            liCantidadRegistros = FiltroAus.Length

            ' The second filter has no date condition, so every 'V' row for the worker in
            ' gdtVACACIONESANTI is counted, whatever the period.
            strFiltro = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim() _
                            & "') and (CLAVE_AUSENTISMO ='V')"
            Dim FiltroAusA = MOD_TABLAS.gdtVACACIONESANTI.Select(strFiltro)
            liCantidadRegistros2 = FiltroAusA.Length

            ' Both counts are taken before any field is written, so a failure in either Select
            ' leaves DVAC entirely unchanged. For example, 3 windowed rows and 2 rows from the
            ' second table give Cap1 3, Cap2 2 and Total 5.
            oCONCEPTOS.Item("DVAC").Cap1 = liCantidadRegistros
            oCONCEPTOS.Item("DVAC").Cap2 = liCantidadRegistros2
            oCONCEPTOS.Item("DVAC").Total = liCantidadRegistros + liCantidadRegistros2

        Catch ex As Exception
            ' The message names the method, and since nothing was written before the failure, DVAC
            ' keeps its earlier values.
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

#End Region

End Class
