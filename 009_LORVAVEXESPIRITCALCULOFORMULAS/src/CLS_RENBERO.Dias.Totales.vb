' Computes day-count payroll concepts for one worker and period (disability, absence, leave, rest
' and vacation days), then the payable days and a capped social-welfare total. Each method
' receives the worker, the period and the concept collection keyed by concept code. It reports its
' result only by writing Total, and sometimes Cap1, into that collection; no method sets a return
' value. Each row-counting method builds a date window from the period, moves its start to the
' worker's last movement date when that falls inside, and counts matching rows in a global
' DataTable through DataTable.Select. c_DAUS_DiasDeAusentismos, c_DNOM_DiasDeNomina and
' c_49_PREVISION_SOCIAL_ read totals written by the others, so they depend on running after them;
' every method shows any exception in a message box and swallows it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

#Region " CONCEPTOS INCAPACIDAD, FALTAS, ETC "
    '_____________________________________________________________________________________
    '_____________________________________________________________________________________
    '_____________________________________________________________________________________

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts the worker's disability rows of classification T in the period window into
        ' concept DIAST, capped by payroll category; a captured value takes priority over the
        ' count.
        Try

            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim miDIASIncapacidad As Integer = 0


            ' A manually captured DIAST wins: its Cap1 becomes the Total and no counting is done.
            ' Every other counter here except c_DAUS_DiasDeAusentismos starts with the same rule
            ' for its own concept.
            If pCONCEPTOS("DIAST").Capturado = True Then
                pCONCEPTOS("DIAST").Total = pCONCEPTOS("DIAST").Cap1
                Exit Function
            End If

            ' Counting runs only when PagoVigencia is exactly "NO"; for any other value DIAST
            ' keeps whatever Cap1 and Total it already held.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim pSQL As String
                Dim pFechaIniPeriodo_MENOS_3_DIAS As Date



                ' TipoCorteIncapacidades "A" selects the period's cut-off dates; any other value
                ' uses the period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    pFechaIniPeriodo_MENOS_3_DIAS = pPeriodo.FechaCorteInicial
                    pFechCorteFinal = pPeriodo.FechaCorteFinal
                Else
                    pFechaIniPeriodo_MENOS_3_DIAS = pPeriodo.FechaInicial
                    pFechCorteFinal = pPeriodo.FechaFinal
                End If

                'La fecha final del periodo siempre se queda igual pero la fecha inicial se puede recorrer
                If pTRABAJADOR.FechaUltimoMov >= pFechaIniPeriodo_MENOS_3_DIAS And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                    ' Example: a window from the 1st to the 15th and a last movement on the 10th
                    ' gives a window from the 10th to the 15th; a movement on the 20th, outside
                    ' the window, leaves it unchanged.
                    pFechaIniPeriodo_MENOS_3_DIAS = pTRABAJADOR.FechaUltimoMov
                End If




                ' The key is trimmed and its single quotes are doubled so it stays inside the
                ' filter literal. Both dates are written as day/month/year text, and both bounds
                ' are inclusive.
                pSQL = "(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                       "(FECHA>='" & Format(pFechaIniPeriodo_MENOS_3_DIAS, "dd/MM/yyyy") & "' and FECHA<='" & Format(pFechCorteFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='I') and " & _
                       "(clasificacion = 'T')"

                ' Each matching row counts as one day, so the count equals the number of rows
                ' returned; no matching rows gives 0.
                miDIASIncapacidad = gdtINCAPACIDADES.Select(pSQL).Length

                ' Periods whose category starts with "S" allow at most 6 days, so 8 matching rows
                ' become 6.
                If Mid(pPeriodo.Categoria, 1, 1) = "S" And miDIASIncapacidad > 6 Then
                    miDIASIncapacidad = 6
                End If
                ' A category starting with "Q" caps at 15 only when the worker's factor category
                ' is "C" and PagoConfianza is set; otherwise a Q period has no cap.
                If Mid(pPeriodo.Categoria, 1, 1) = "Q" And pTRABAJADOR.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza = True And miDIASIncapacidad > 15 Then
                    miDIASIncapacidad = 15
                End If

                ' Cap1 and Total both receive the count, so later sums over either field agree.
                pCONCEPTOS("DIAST").Cap1 = miDIASIncapacidad
                pCONCEPTOS("DIAST").Total = miDIASIncapacidad

            End If

        Catch ex As Exception
            ' The error is only shown, and the method then returns with DIAST possibly unchanged.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type O rows of gdtFALTAS for the window into DIASO. It follows the same capture,
        ' gating and window-narrowing rules as DIAST, but TipoCorteAusentismo chooses the dates.
        Try
            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim miDIASO As Integer = 0


            If pCONCEPTOS("DIASO").Capturado = True Then
                pCONCEPTOS("DIASO").Total = pCONCEPTOS("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim pSQL As String
                Dim pFechCorteInicial As Date



                ' TipoCorteAusentismo governs the window here and in every other absence and rest
                ' counter, independent of the disability setting.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechCorteInicial = pPeriodo.FechaCorteInicial
                    pFechCorteFinal = pPeriodo.FechaCorteFinal
                Else
                    pFechCorteInicial = pPeriodo.FechaInicial
                    pFechCorteFinal = pPeriodo.FechaFinal
                End If

                'La fecha final del periodo siempre se queda igual pero la fecha inicial se puede recorrer
                If pTRABAJADOR.FechaUltimoMov >= pFechCorteInicial And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                    pFechCorteInicial = pTRABAJADOR.FechaUltimoMov
                End If


                'Calculo de dias de faltas
                pSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                       "(fha194>='" & Format(pFechCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechCorteFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='O')"

                ' The filter uses columns cve146 and fha194 of gdtFALTAS; rows of type O count one
                ' per day.
                miDIASO = gdtFALTAS.Select(pSQL).Length

                ' Workers whose payroll type key is "1" are limited to 6 days; others keep the raw
                ' count.
                If pTRABAJADOR.ClaveTipoNomina.Trim = "1" And miDIASO > 6 Then miDIASO = 6

                pCONCEPTOS("DIASO").Cap1 = miDIASO
                pCONCEPTOS("DIASO").Total = miDIASO

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same counting as DIASO on gdtFALTAS, but for rows of type P, written into DIASP with the
        ' same 6-day limit for payroll type "1".
        Try
            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim miDIASP As Integer = 0


            If pCONCEPTOS("DIASP").Capturado = True Then
                pCONCEPTOS("DIASP").Total = pCONCEPTOS("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim pSQL As String
                Dim pFechCorteInicial As Date



                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechCorteInicial = pPeriodo.FechaCorteInicial
                    pFechCorteFinal = pPeriodo.FechaCorteFinal
                Else
                    pFechCorteInicial = pPeriodo.FechaInicial
                    pFechCorteFinal = pPeriodo.FechaFinal
                End If

                'La fecha final del periodo siempre se queda igual pero la fecha inicial se puede recorrer
                If pTRABAJADOR.FechaUltimoMov >= pFechCorteInicial And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                    pFechCorteInicial = pTRABAJADOR.FechaUltimoMov
                End If


                'Calculo de dias de faltas
                pSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                       "(fha194>='" & Format(pFechCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechCorteFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='P')"

                miDIASP = gdtFALTAS.Select(pSQL).Length

                ' Example: 7 matching rows give 6 for a worker with payroll type "1" and stay 7
                ' for any other type.
                If pTRABAJADOR.ClaveTipoNomina.Trim = "1" And miDIASP > 6 Then miDIASP = 6

                pCONCEPTOS("DIASP").Cap1 = miDIASP
                pCONCEPTOS("DIASP").Total = miDIASP

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type R rows of gdtFALTAS into DIASR with the shared window rules and the 6-day
        ' limit for payroll type "1".
        Try
            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim miDIASR As Integer = 0


            If pCONCEPTOS("DIASR").Capturado = True Then
                pCONCEPTOS("DIASR").Total = pCONCEPTOS("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim pSQL As String
                Dim pFechCorteInicial As Date



                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechCorteInicial = pPeriodo.FechaCorteInicial
                    pFechCorteFinal = pPeriodo.FechaCorteFinal
                Else
                    pFechCorteInicial = pPeriodo.FechaInicial
                    pFechCorteFinal = pPeriodo.FechaFinal
                End If

                'La fecha final del periodo siempre se queda igual pero la fecha inicial se puede recorrer
                If pTRABAJADOR.FechaUltimoMov >= pFechCorteInicial And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                    pFechCorteInicial = pTRABAJADOR.FechaUltimoMov
                End If


                'Calculo de dias de faltas
                pSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                       "(fha194>='" & Format(pFechCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechCorteFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='R')"

                miDIASR = gdtFALTAS.Select(pSQL).Length


                If pTRABAJADOR.ClaveTipoNomina.Trim = "1" And miDIASR > 6 Then miDIASR = 6

                pCONCEPTOS("DIASR").Cap1 = miDIASR
                pCONCEPTOS("DIASR").Total = miDIASR

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type S rows of gdtFALTAS into DIASS, with the same rules as the other gdtFALTAS
        ' counters.
        Try
            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim miDIASS As Integer = 0


            If pCONCEPTOS("DIASS").Capturado = True Then
                pCONCEPTOS("DIASS").Total = pCONCEPTOS("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim pSQL As String
                Dim pFechCorteInicial As Date



                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechCorteInicial = pPeriodo.FechaCorteInicial
                    pFechCorteFinal = pPeriodo.FechaCorteFinal
                Else
                    pFechCorteInicial = pPeriodo.FechaInicial
                    pFechCorteFinal = pPeriodo.FechaFinal
                End If

                'La fecha final del periodo siempre se queda igual pero la fecha inicial se puede recorrer
                If pTRABAJADOR.FechaUltimoMov >= pFechCorteInicial And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                    pFechCorteInicial = pTRABAJADOR.FechaUltimoMov
                End If


                'Calculo de dias de faltas
                pSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                       "(fha194>='" & Format(pFechCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechCorteFinal, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='S')"

                miDIASS = gdtFALTAS.Select(pSQL).Length

                If pTRABAJADOR.ClaveTipoNomina.Trim = "1" And miDIASS > 6 Then miDIASS = 6

                pCONCEPTOS("DIASS").Cap1 = miDIASS
                pCONCEPTOS("DIASS").Total = miDIASS

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sums the five concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, separately for
        ' Cap1 and Total. It neither queries a table nor honours a captured DAUS.
        Try
            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO


            ' When PagoVigencia is not "NO", DAUS is left as it was.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim pFechaIniPeriodo_MENOS_3_DIAS As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechaIniPeriodo_MENOS_3_DIAS = pPeriodo.FechaCorteInicial
                    pFechCorteFinal = pPeriodo.FechaCorteFinal
                Else
                    pFechaIniPeriodo_MENOS_3_DIAS = pPeriodo.FechaInicial
                    pFechCorteFinal = pPeriodo.FechaFinal
                End If

                If pTRABAJADOR.FechaUltimoMov >= pFechaIniPeriodo_MENOS_3_DIAS And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                    pFechaIniPeriodo_MENOS_3_DIAS = pTRABAJADOR.FechaUltimoMov
                End If

                ' The sums read values already stored by the counters, so those must have run for
                ' this worker first; DIASF is read but not computed by any method here. Example:
                ' DIASO 1, DIASR 2 and the others 0 give 3. c_DNOM_DiasDeNomina later rewrites
                ' DAUS with a wider sum that also adds DINCAP, DIASM and DIAST.
                pCONCEPTOS("DAUS").Cap1 = pCONCEPTOS("DIASF").Cap1 + pCONCEPTOS("DIASO").Cap1 + pCONCEPTOS("DIASP").Cap1 + pCONCEPTOS("DIASR").Cap1 + pCONCEPTOS("DIASS").Cap1
                pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type C rows of gdtAUSENTISMOSc for the window into DIASC. Unlike the gdtFALTAS
        ' counters, it writes only Total, leaves Cap1 as it was and applies no day limit.
        Try
            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim miDIASC As Integer = 0

            If pCONCEPTOS("DIASC").Capturado = True Then
                pCONCEPTOS("DIASC").Total = pCONCEPTOS("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim pSQL As String
                Dim pFechCorteInicial As Date



                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechCorteInicial = pPeriodo.FechaCorteInicial
                    pFechCorteFinal = pPeriodo.FechaCorteFinal
                Else
                    pFechCorteInicial = pPeriodo.FechaInicial
                    pFechCorteFinal = pPeriodo.FechaFinal
                End If

                'La fecha final del periodo siempre se queda igual pero la fecha inicial se puede recorrer
                If pTRABAJADOR.FechaUltimoMov >= pFechCorteInicial And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                    pFechCorteInicial = pTRABAJADOR.FechaUltimoMov
                End If

                pSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                    "(fha194>='" & Format(pFechCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechCorteFinal, "dd/MM/yyyy") & "') and " & _
                    "(tipo ='C')"

                miDIASC = gdtAUSENTISMOSc.Select(pSQL).Length
                pCONCEPTOS("DIASC").Total = miDIASC

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type D rows of gdtAUSENTISMOSc into the Total of DDESC, with the same window
        ' rules as DIASC and no limit.
        Try
            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim miDDESC As Integer = 0

            If pCONCEPTOS("DDESC").Capturado = True Then
                pCONCEPTOS("DDESC").Total = pCONCEPTOS("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim pSQL As String
                Dim pFechCorteInicial As Date


                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechCorteInicial = pPeriodo.FechaCorteInicial
                    pFechCorteFinal = pPeriodo.FechaCorteFinal
                Else
                    pFechCorteInicial = pPeriodo.FechaInicial
                    pFechCorteFinal = pPeriodo.FechaFinal
                End If

                'La fecha final del periodo siempre se queda igual pero la fecha inicial se puede recorrer
                If pTRABAJADOR.FechaUltimoMov >= pFechCorteInicial And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                    pFechCorteInicial = pTRABAJADOR.FechaUltimoMov
                End If


                pSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                    "(fha194>='" & Format(pFechCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechCorteFinal, "dd/MM/yyyy") & "') and " & _
                    "(tipo ='D')"

                miDDESC = gdtAUSENTISMOSc.Select(pSQL).Length
                pCONCEPTOS("DDESC").Total = miDDESC

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type X rows of gdtAUSENTISMOSc into the Total of DIASX, with the same rules as
        ' DIASC.
        Try
            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim miDIASX As Integer = 0

            If pCONCEPTOS("DIASX").Capturado = True Then
                pCONCEPTOS("DIASX").Total = pCONCEPTOS("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim pSQL As String
                Dim pFechCorteInicial As Date


                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    pFechCorteInicial = pPeriodo.FechaCorteInicial
                    pFechCorteFinal = pPeriodo.FechaCorteFinal
                Else
                    pFechCorteInicial = pPeriodo.FechaInicial
                    pFechCorteFinal = pPeriodo.FechaFinal
                End If

                'La fecha final del periodo siempre se queda igual pero la fecha inicial se puede recorrer
                If pTRABAJADOR.FechaUltimoMov >= pFechCorteInicial And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                    pFechCorteInicial = pTRABAJADOR.FechaUltimoMov
                End If

                pSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                    "(fha194>='" & Format(pFechCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(pFechCorteFinal, "dd/MM/yyyy") & "') and " & _
                    "(tipo ='X')"

                miDIASX = gdtAUSENTISMOSc.Select(pSQL).Length
                pCONCEPTOS("DIASX").Total = miDIASX

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts vacation rows (CLAVE_AUSENTISMO "V") in gdtVACACIONES into the Total of DVAC.
        Try
            Dim pFechCorteFinal As Date
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim miDVAC As Integer = 0

            If pCONCEPTOS("DVAC").Capturado = True Then
                pCONCEPTOS("DVAC").Total = pCONCEPTOS("DVAC").Cap1
                Exit Function
            End If

            ' Unlike the other counters, this one runs whatever PagoVigencia holds, and
            ' TipoCorteVacaciones picks cut-off or period dates.
            Dim pSQL As String
            Dim pFechCorteInicial As Date


            If gPARAMS02.TipoCorteVacaciones = "A" Then
                pFechCorteInicial = pPeriodo.FechaCorteInicial
                pFechCorteFinal = pPeriodo.FechaCorteFinal
            Else
                pFechCorteInicial = pPeriodo.FechaInicial
                pFechCorteFinal = pPeriodo.FechaFinal
            End If

            'La fecha final del periodo siempre se queda igual pero la fecha inicial se puede recorrer
            If pTRABAJADOR.FechaUltimoMov >= pFechCorteInicial And pTRABAJADOR.FechaUltimoMov <= pFechCorteFinal Then
                pFechCorteInicial = pTRABAJADOR.FechaUltimoMov
            End If

            ' This table is filtered by CLAVE_TRABAJADOR and FECHA rather than by the cve146 and
            ' fha194 columns of the absence tables.
            pSQL = "(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                "(FECHA>='" & Format(pFechCorteInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(pFechCorteFinal, "dd/MM/yyyy") & "') and " & _
                "(CLAVE_AUSENTISMO ='V')"

            miDVAC = gdtVACACIONES.Select(pSQL).Length
            ' Only Total is set; c_DNOM_DiasDeNomina reads it in both of its branches.
            pCONCEPTOS("DVAC").Total = miDVAC

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payable days DNOM from the worker's worked days minus vacation, paid-leave and
    ''' absence days, after checking two captured overrides. It reads the Totals of DVAC, DIASC,
    ''' SEPD and the absence concepts, so the methods that write those must run first.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pDiasN As Double = 0
        Dim pDiasAusent As Double = 0
        Dim pDiasDesc As Double = 0
        Try

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS

            ' Conceptos Capturadas (Manuales)
            If pCONCEPTOS("DNOM").Capturado Then
                ' A captured DNOM is copied into both DNOM and DVIG, and the method ends.
                pCONCEPTOS("DNOM").Total = pCONCEPTOS("DNOM").Cap1
                pCONCEPTOS("DVIG").Total = pCONCEPTOS("DNOM").Cap1
                Exit Function
            End If

            ' Conceptos Capturadas (En Empalme de Periodo anterior)
            If pCONCEPTOS("DVIG").Capturado Then
                ' A captured DVIG, checked only when DNOM is not captured, supplies the Total of
                ' DNOM directly.
                pCONCEPTOS("DNOM").Total = pCONCEPTOS("DVIG").Total
                Exit Function
            End If

            ' Conceptos Normales (Proceso Normal)


            If gPARAMS02.PagoVigencia = "SI" Then
                ' With PagoVigencia "SI", only vacation days are removed and SEPD is added;
                ' pDiasAusent and pDiasDesc are still 0 at this point, so their subtraction
                ' removes nothing. Example: 15 worked days, DVAC 3 and SEPD 1 give 13.
                pCONCEPTOS("DNOM").Total = pTRABAJADOR.DiasTrabajados - pCONCEPTOS("DVAC").Total
                pDiasN = pCONCEPTOS("DNOM").Total
                pCONCEPTOS("DNOM").Total = pDiasN - (pDiasAusent + pDiasDesc) + pCONCEPTOS("SEPD").Total
            Else
                ' Otherwise SEPD is added to worked days. Vacation and DIASC days are removed
                ' first and the result is clamped at 0; absences are removed afterwards.
                pDiasN = pTRABAJADOR.DiasTrabajados + pCONCEPTOS("SEPD").Total
                pDiasDesc = pCONCEPTOS("DVAC").Total + pCONCEPTOS("DIASC").Total
                pDiasAusent = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DINCAP").Total + pCONCEPTOS("DIASM").Total + pCONCEPTOS("DIAST").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total
                pCONCEPTOS("DNOM").Total = pDiasN - pDiasDesc
                If pCONCEPTOS("DNOM").Total < 0 Then pCONCEPTOS("DNOM").Total = 0


                ' Cap1 of each absence concept is overwritten by its Total, so both fields match
                ' before DAUS is rebuilt; any different captured Cap1 is discarded.
                pCONCEPTOS("DIASF").Cap1 = pCONCEPTOS("DIASF").Total
                pCONCEPTOS("DINCAP").Cap1 = pCONCEPTOS("DINCAP").Total
                pCONCEPTOS("DIASM").Cap1 = pCONCEPTOS("DIASM").Total
                pCONCEPTOS("DIAST").Cap1 = pCONCEPTOS("DIAST").Total
                pCONCEPTOS("DIASO").Cap1 = pCONCEPTOS("DIASO").Total
                pCONCEPTOS("DIASP").Cap1 = pCONCEPTOS("DIASP").Total
                pCONCEPTOS("DIASR").Cap1 = pCONCEPTOS("DIASR").Total
                pCONCEPTOS("DIASS").Cap1 = pCONCEPTOS("DIASS").Total
                ' DAUS here sums eight concepts, three more than c_DAUS_DiasDeAusentismos, and
                ' replaces whatever that method stored.
                pCONCEPTOS("DAUS").Cap1 = pCONCEPTOS("DINCAP").Cap1 + pCONCEPTOS("DIASM").Cap1 + pCONCEPTOS("DIAST").Cap1 + pCONCEPTOS("DIASF").Cap1 + pCONCEPTOS("DIASO").Cap1 + pCONCEPTOS("DIASP").Cap1 + pCONCEPTOS("DIASR").Cap1 + pCONCEPTOS("DIASS").Cap1
                pCONCEPTOS("DAUS").Total = pCONCEPTOS("DINCAP").Total + pCONCEPTOS("DIASM").Total + pCONCEPTOS("DIAST").Total + pCONCEPTOS("DIASF").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total
                pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DINCAP").Total + pCONCEPTOS("DIASM").Total + pCONCEPTOS("DIAST").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total
                ' Worked example: 15 worked days, SEPD 0, DVAC 2 and DIASC 1 give 12; DIASF 1 and
                ' DIAST 2 make DAUS 3, leaving 9.
                pCONCEPTOS("DNOM").Total = pCONCEPTOS("DNOM").Total - pCONCEPTOS("DAUS").Total
            End If

            ' The final clamp keeps DNOM from going negative in either branch, for example when
            ' absences exceed the remaining days.
            If pCONCEPTOS("DNOM").Total < 0 Then
                pCONCEPTOS("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the Totals of the listed type "P" concepts into concept 49. EX49 is then raised by
        ' that total, limited to a daily rate times the paid days.
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Paid days are DNOM plus DPEND, rounded to an Integer by CInt, so both must already
            ' be set.
            Dim pDiasTrab As Integer = CInt(pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total)
            ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf
            ' otherwise; Fix drops the fraction of the product. Example: a rate of 100.5 over 15
            ' days gives 1507.5, stored as 1507.
            Dim pSalarioMinimo As Double = Fix(CDec(CDbl(IIf(pCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * pDiasTrab))
            Dim pFormula As String
            Dim pConcepto As CLS_CONCEPTO

            For Each pConcepto In mCONCEPTOS
                pFormula = "," & pConcepto.Clave.Trim & ","
                ' InStr returns 0 when the key with its surrounding commas is absent. A found position
                ' And True (-1) stays nonzero, so only listed concepts of type "P" are summed. The
                ' list must end each key with a comma, the last one included.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), pFormula) And (pConcepto.TipoConcepto.Trim = "P") Then
                    ' The += keeps whatever Total concept 49 already had, so calling this twice
                    ' for the same collection adds the listed concepts twice.
                    pCONCEPTOS("49").Total += pConcepto.Total
                End If
            Next

            ' EX49 is also accumulated with +=, so it keeps any earlier value and gains the
            ' current Total of 49, limited to pSalarioMinimo.
            If pCONCEPTOS("49").Total > pSalarioMinimo Then
                pCONCEPTOS("EX49").Total += pSalarioMinimo
            Else
                pCONCEPTOS("EX49").Total += pCONCEPTOS("49").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets DVAC from a captured value or from the worker's vacation days, instead of counting
        ' table rows as c_DVAC_DiasDeVacaciones does.
        Try
            Dim pDiasVac As Integer
            Dim pTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Conceptos Capturadas (Manuales)
            If pCONCEPTOS("DVAC").Capturado Then
                ' A captured DVAC replaces Total only when Cap1 is nonzero; a captured zero leaves
                ' the earlier Total in place.
                If pCONCEPTOS("DVAC").Cap1 <> 0 Then pCONCEPTOS("DVAC").Total = pCONCEPTOS("DVAC").Cap1
            Else
                ' Without a capture, the worker's DiasVacaciones is used only when positive; 0 or
                ' less leaves the Total of DVAC unchanged, including a count already stored by
                ' c_DVAC_DiasDeVacaciones.
                pDiasVac = pTrabajador.DiasVacaciones
                If pDiasVac > 0 Then
                    pCONCEPTOS("DVAC").Total = pDiasVac
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
