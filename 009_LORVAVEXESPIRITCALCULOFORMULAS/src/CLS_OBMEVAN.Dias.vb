' Writes absence and leave day counts for one worker and pay period into the shared concept
' collection, mostly by counting rows of MOD_TABLAS in-memory tables that match the worker's key,
' a one-letter type code and a date window. Every counter except c_DAUS_DiasDeAusentismos first
' honours a captured value by copying Cap1 to Total and stopping. All except
' c_DVAC_DiasDeVacaciones and c_DVAA_DiasDeVacAnticipadas act only when gPARAMS02.PagoVigencia is
' "NO". The window starts at FechaUltimoMov when that date lies inside it.
' c_DAUS_DiasDeAusentismos sums five other concepts, so it must run after them.
Partial Public Class CLS_OBMEVAN : Implements I_FORMULARIO

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'O' for the worker inside the window and stores the count in
    ''' both Cap1 and Total of DIASO. It is declared without a return type, so it returns Object and
    ''' yields Nothing; callers see the result only through the concept collection.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            ' When DIASO is marked Capturado, its Cap1 becomes the result and the table lookup is
            ' skipped; this branch runs whatever PagoVigencia holds.
            If oCONCEPTOS("DIASO").Capturado Then
                oCONCEPTOS("DIASO").Total = oCONCEPTOS("DIASO").Cap1
                Exit Function
            End If

            ' With any other PagoVigencia value nothing is assigned, so DIASO keeps whatever Cap1
            ' and Total it already had.
            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lstrFiltro As String
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                ' selects the regular start and end dates.
                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                ' Both bounds are inclusive. Example: a window from day 1 to day 15 with
                ' FechaUltimoMov on day 10 becomes day 10 to day 15, so earlier rows are not
                ' counted; a FechaUltimoMov on day 20 lies outside and leaves the window
                ' unchanged.
                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                ' The filter matches the trimmed worker key in cve146, fha194 between the two
                ' bounds written as day/month/year, and tipo 'O'. Each matching row adds one, so
                ' two rows on the same date count twice.
                lstrFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " & _
                             "and (fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                             "and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                             "and (tipo ='O')"

                ' Select returns the matching rows as an array, and its Length is the count; it is
                ' 0 when nothing matches.
                Resultado = MOD_TABLAS.gdtFALTAS.Select(lstrFiltro).Length

                ' For ClaveTipoNomina "1" the count is held at 6. Example: 8 matching rows give 6,
                ' while 8 rows under any other payroll key stay 8.
                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                    Resultado = 6
                End If


                ' Cap1 is written as well as Total, so c_DAUS_DiasDeAusentismos picks this count
                ' up in both of its sums.
                oCONCEPTOS("DIASO").Cap1 = Resultado
                oCONCEPTOS("DIASO").Total = Resultado
            End If

        Catch ex As Exception
            ' Any exception is shown with the method name and is not rethrown. Processing then
            ' continues with whatever was assigned before the error.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same steps as the DIASO counter, but uses tipo 'P'. Its cap is decided by the
    ''' period's Categoria instead of the worker's payroll key.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DIASP").Capturado Then
                oCONCEPTOS("DIASP").Total = oCONCEPTOS("DIASP").Cap1
                Exit Function
            End If

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lstrFiltro As String
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                lstrFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " & _
                             "and (fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                             "and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                             "and (tipo ='P')"

                Resultado = MOD_TABLAS.gdtFALTAS.Select(lstrFiltro).Length

                ' The limit depends on the period, not the worker: only a trimmed Categoria of
                ' "SEMANAL" caps the count. Example: 7 matching rows in such a period give 6.
                If oPERIODO.Categoria.Trim = "SEMANAL" And Resultado > 6 Then
                    Resultado = 6
                End If


                oCONCEPTOS("DIASP").Cap1 = Resultado
                oCONCEPTOS("DIASP").Total = Resultado
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'R' the same way and writes both Cap1 and Total of DIASR. The
    ''' cap applies to payroll keys "1" through "4".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DIASR").Capturado Then
                oCONCEPTOS("DIASR").Total = oCONCEPTOS("DIASR").Cap1
                Exit Function
            End If

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lstrFiltro As String
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                lstrFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " & _
                             "and (fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                             "and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                             "and (tipo ='R')"

                Resultado = MOD_TABLAS.gdtFALTAS.Select(lstrFiltro).Length

                ' Keys "1" to "4" with more than 6 rows drop to 6, while key "5" keeps its count.
                ' The parentheses are needed because And binds tighter than Or; without them, keys
                ' "1" to "3" would be set to 6 even with fewer rows.
                If (oTRABAJADOR.ClaveTipoNomina.Trim = "1" Or oTRABAJADOR.ClaveTipoNomina.Trim = "2" Or oTRABAJADOR.ClaveTipoNomina.Trim = "3" Or oTRABAJADOR.ClaveTipoNomina.Trim = "4") And Resultado > 6 Then
                    Resultado = 6
                End If


                oCONCEPTOS("DIASR").Cap1 = Resultado
                oCONCEPTOS("DIASR").Total = Resultado
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'S' into both fields of DIASS, capped at 6 for payroll key
    ''' "1", exactly as the DIASO counter does.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DIASS").Capturado Then
                oCONCEPTOS("DIASS").Total = oCONCEPTOS("DIASS").Cap1
                Exit Function
            End If

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lstrFiltro As String
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                lstrFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " & _
                             "and (fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                             "and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                             "and (tipo ='S')"

                Resultado = MOD_TABLAS.gdtFALTAS.Select(lstrFiltro).Length

                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                    Resultado = 6
                End If


                oCONCEPTOS("DIASS").Cap1 = Resultado
                oCONCEPTOS("DIASS").Total = Resultado
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Reads gdtAUSENTISMOSc instead of gdtFALTAS, with tipo 'K'. The capture check, window and
    ''' payroll-key cap follow the DIASO counter. DMAT is not among the concepts summed by
    ''' c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DMAT_DiasMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DMAT").Capturado Then
                oCONCEPTOS("DMAT").Total = oCONCEPTOS("DMAT").Cap1
                Exit Function
            End If

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lstrFiltro As String
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                lstrFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " & _
                             "and (fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                             "and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                             "and (tipo ='K')"

                ' The filter uses the same column names as the gdtFALTAS lookups, so
                ' gdtAUSENTISMOSc needs cve146, fha194 and tipo columns; otherwise Select throws
                ' and the message box appears.
                Resultado = MOD_TABLAS.gdtAUSENTISMOSc.Select(lstrFiltro).Length

                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                    Resultado = 6
                End If


                oCONCEPTOS("DMAT").Cap1 = Resultado
                oCONCEPTOS("DMAT").Total = Resultado
            End If

        Catch ex As Exception
            MessageBox.Show("c_DMAT_DiasMatrimonio : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same as the DMAT counter but with tipo 'Z' on gdtAUSENTISMOSc. The result goes into both
    ''' Cap1 and Total of DDEF, which is also not part of the DAUS sums.
    ''' </summary>
    Public Overridable Function c_DDEF_DiasDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DDEF").Capturado Then
                oCONCEPTOS("DDEF").Total = oCONCEPTOS("DDEF").Cap1
                Exit Function
            End If

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lstrFiltro As String
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                lstrFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " & _
                             "and (fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                             "and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                             "and (tipo ='Z')"

                Resultado = MOD_TABLAS.gdtAUSENTISMOSc.Select(lstrFiltro).Length

                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And Resultado > 6 Then
                    Resultado = 6
                End If


                oCONCEPTOS("DDEF").Cap1 = Resultado
                oCONCEPTOS("DDEF").Total = Resultado
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDEF_DiasDefunsion : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds DAUS from other concepts rather than from a table. It has no Capturado check, so
    ''' whenever PagoVigencia is "NO" it overwrites both fields of DAUS.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                ' The sums read the current values, so the five counters must already have run for
                ' this worker and period; otherwise DAUS adds whatever they held before. Example:
                ' DIASO 2, DIASP 1, DIASR 6 and the other two at 0 give 9. A captured concept
                ' contributes its Cap1 to both sums, since its Total was set equal to Cap1.
                oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 + oCONCEPTOS("DIASS").Cap1
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'C' over the window. Unlike the counters above, it
    ''' applies no cap and writes only Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DIASC").Capturado Then
                oCONCEPTOS("DIASC").Total = oCONCEPTOS("DIASC").Cap1
                Exit Function
            End If

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lstrFiltro As String
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                lstrFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " & _
                             "and (fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                             "and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                             "and (tipo ='C')"

                Resultado = MOD_TABLAS.gdtAUSENTISMOSc.Select(lstrFiltro).Length


                ' Cap1 is not assigned here; only Total carries the computed count, so DAUS-style
                ' sums over Cap1 would not see it.
                oCONCEPTOS("DIASC").Total = Resultado
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'D' into the Total of DDESC only, uncapped, under the
    ''' same capture, PagoVigencia and window rules.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DDESC").Capturado Then
                oCONCEPTOS("DDESC").Total = oCONCEPTOS("DDESC").Cap1
                Exit Function
            End If

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lstrFiltro As String
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                lstrFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " & _
                             "and (fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                             "and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                             "and (tipo ='D')"

                Resultado = MOD_TABLAS.gdtAUSENTISMOSc.Select(lstrFiltro).Length

                oCONCEPTOS("DDESC").Total = Resultado
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'X' rows of gdtAUSENTISMOSc into the Total of DIASX only, uncapped. It still
    ''' follows TipoCorteAusentismo and PagoVigencia like the absence counters.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DIASX").Capturado Then
                oCONCEPTOS("DIASX").Total = oCONCEPTOS("DIASX").Cap1
                Exit Function
            End If

            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                Dim lstrFiltro As String
                Dim pFechaInicial As Date
                Dim pFechaFinal As Date


                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaInicial = oPERIODO.FechaCorteInicial
                    pFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    pFechaInicial = oPERIODO.FechaInicial
                    pFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                    pFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If


                lstrFiltro = "(cve146='" & oTRABAJADOR.Clave.Trim & "') " & _
                             "and (fha194>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                             "and fha194<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                             "and (tipo ='X')"


                Resultado = MOD_TABLAS.gdtAUSENTISMOSc.Select(lstrFiltro).Length

                oCONCEPTOS("DIASX").Total = Resultado
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of gdtVACACIONES, whose columns are CLAVE_TRABAJADOR, FECHA and
    ''' CLAVE_AUSENTISMO, with code 'V'. There is no PagoVigencia gate, so after the capture check
    ''' it always recomputes and writes the uncapped count to both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DVAC").Capturado Then
                oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
                Exit Function
            End If

            Dim lstrFiltro As String
            Dim pFechaInicial As Date
            Dim pFechaFinal As Date

            ' The range here follows TipoCorteVacaciones, a setting separate from
            ' TipoCorteAusentismo, so vacation and absence counts can use different ranges in the
            ' same period.
            If MOD_GLOBAL.gPARAMS02.TipoCorteVacaciones = "A" Then
                pFechaInicial = oPERIODO.FechaCorteInicial
                pFechaFinal = oPERIODO.FechaCorteFinal
            Else
                pFechaInicial = oPERIODO.FechaInicial
                pFechaFinal = oPERIODO.FechaFinal
            End If

            ' The same inclusive move of the start to FechaUltimoMov applies here.
            If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                pFechaInicial = oTRABAJADOR.FechaUltimoMov
            End If

            lstrFiltro = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') " & _
                         "and (FECHA>='" & Format(pFechaInicial, "dd/MM/yyyy") & "' " & _
                         "and FECHA<='" & Format(pFechaFinal, "dd/MM/yyyy") & "') " & _
                         "and (CLAVE_AUSENTISMO ='V')"

            Resultado = MOD_TABLAS.gdtVACACIONES.Select(lstrFiltro).Length

            oCONCEPTOS("DVAC").Cap1 = Resultado
            oCONCEPTOS("DVAC").Total = Resultado

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtVACACIONESANTI rows for the worker with CLAVE_AUSENTISMO 'V' and stores the count
    ''' in both Cap1 and Total of DVAA. It then adds that count to the Total of DIASPA.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim Resultado As Integer = 0
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO


            If oCONCEPTOS("DVAA").Capturado Then
                oCONCEPTOS("DVAA").Total = oCONCEPTOS("DVAA").Cap1
                Exit Function
            End If

            Dim lstrFiltro As String
            Dim pFechaInicial As Date
            Dim pFechaFinal As Date


            If MOD_GLOBAL.gPARAMS02.TipoCorteVacaciones = "A" Then
                pFechaInicial = oPERIODO.FechaCorteInicial
                pFechaFinal = oPERIODO.FechaCorteFinal
            Else
                pFechaInicial = oPERIODO.FechaInicial
                pFechaFinal = oPERIODO.FechaFinal
            End If

            If oTRABAJADOR.FechaUltimoMov >= pFechaInicial And oTRABAJADOR.FechaUltimoMov <= pFechaFinal Then
                pFechaInicial = oTRABAJADOR.FechaUltimoMov
            End If

            ' This filter holds only the worker key and the code, so every matching row in the
            ' table counts, whatever its date.
            lstrFiltro = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim & "') " & _
                         "and (CLAVE_AUSENTISMO ='V')"


            Resultado = MOD_TABLAS.gdtVACACIONESANTI.Select(lstrFiltro).Length

            oCONCEPTOS("DVAA").Cap1 = Resultado
            oCONCEPTOS("DVAA").Total = Resultado

            ' DIASPA is incremented, not assigned, so its Total grows by the DVAA count each time
            ' this method runs; a captured DVAA exits earlier and adds nothing. Example: a DIASPA
            ' Total of 3 and 2 matching rows leave DIASPA at 5.
            oCONCEPTOS("DIASPA").Total += oCONCEPTOS("DVAA").Total

        Catch ex As Exception
            ' An exception is only displayed here, as in the other methods. If it strikes after
            ' DVAA is written but before DIASPA is updated, DVAA holds the new count while DIASPA
            ' does not.
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

End Class
