' Counts, for one worker and one payroll period, the days of each kind of absence, leave,
' incapacity, rest or lateness, and stores each count in its own day concept of the concept
' collection. Nearly every method follows the same path. If the concept was captured by hand, its
' Cap1 becomes its Total. Otherwise, when PagoVigencia is "NO", the method picks a date interval
' from the period, moves its start up to the worker's last movement date when that date falls
' inside, and counts the matching rows of a global DataTable for the worker's key, that interval
' and a type code. DAUS adds up five of these counts, so it must run after them. Failures are
' shown in a message box rather than raised.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CLS_CBMAESTROS

Partial Public Class CLS_CBMAESTROS
    Implements I_FORMULARIO

    '* DIAS FALTA INJUSTIFICADA
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The count is written into the "DIASF" entry of the concept collection rather than
        ' returned. With no Return statement, the function yields the default Nothing. Any
        ' exception inside this block is shown to the user and swallowed, so the payroll run goes
        ' on with whatever values the entry already held.
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            ' The count starts at zero but is only stored in the PagoVigencia "NO" branch. When
            ' the concept is captured, the hand-entered Cap1 wins. Under any other PagoVigencia
            ' value the entry is left exactly as it came in.
            Dim vTOTAL_FALTAS As Integer = 0
            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DIASF").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DIASF").Total = vCONCEPTOS.Item("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                ' The two dates form an inclusive window. They start from the period but may be
                ' narrowed below before the rows are filtered.
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ' When TipoCorteAusentismo is "A", the period's cut-off dates bound the
                    ' search. Any other value, including an empty one, falls back to the period's
                    ' own start and end dates.
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    ' Only the start moves, and only when the last movement lies inside the
                    ' window. Example: window 01/03 to 15/03 with the last movement on 10/03 gives
                    ' 10/03 to 15/03, so absences before the shift change or termination are not
                    ' counted. A movement on 20/02 or 20/03 leaves the window unchanged.
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If

                ' Doubling any single quote in the worker key keeps the filter's string literal
                ' closed. The worker key is trimmed so padded keys still match. Both date bounds
                ' are inclusive and written day-first. Only rows with type 'F' qualify.
                varSQL = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='F')"
                ' Select returns every matching row and the count is the number of rows. Two rows
                ' on the same date count as two days, and no match gives 0.
                vTOTAL_FALTAS = gdtFALTAS.Select(varSQL).Length
                ' Cap1 and Total both receive the count, so DAUS gets the same figure whether it
                ' sums Cap1 or Total.
                vCONCEPTOS.Item("DIASF").Cap1 = vTOTAL_FALTAS
                vCONCEPTOS.Item("DIASF").Total = vTOTAL_FALTAS
            End If
        Catch ex As Exception
            ' The message is prefixed with the method name, which is the only way to tell which
            ' concept failed.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    '* DIAS PERMISO PATERNIDAD
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTOTAL_PP As Integer = 0
            ' Unlike the other captured-or-counted concepts, there is no PagoVigencia test here.
            ' When DPXP is not captured it is recounted under every PagoVigencia setting.
            If vCONCEPTOS.Item("DPXP").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DPXP").Total = vCONCEPTOS.Item("DPXP").Cap1
            Else
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' Paternity leave is read from gdtAUSENTISMOSc with type 'PP', not from the table
                ' that holds unjustified absences. It uses the same worker key and date columns.
                varSQL = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='PP')"
                ' The row count becomes the number of paternity days, with one row per day.
                vTOTAL_PP = gdtAUSENTISMOSc.Select(varSQL).Length
                vCONCEPTOS.Item("DPXP").Cap1 = vTOTAL_PP
                vCONCEPTOS.Item("DPXP").Total = vTOTAL_PP
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '* DIAS INCAPACIDAD POR ENFERMEDAD GENERAL
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            ' This count is stored as both Cap1 and Total of DINCAP below, on the same rules as
            ' the absence concepts.
            Dim vTOTAL_DINCAP As Integer = 0

            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DINCAP").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DINCAP").Total = vCONCEPTOS.Item("DINCAP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Incapacidades
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    ' Incapacity concepts use TipoCorteIncapacidades to choose between cut-off
                    ' dates and period dates. Absence concepts use TipoCorteAusentismo, so the two
                    ' families can count over different windows in the same period.
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    ' The window start is narrowed to the last movement date under the same rule
                    ' as the absence methods.
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' gdtINCAPACIDADES has its own column names for the worker key and date. Rows must
                ' have tipo 'I', and clasificacion 'E' selects general illness. Maternity ('M')
                ' and work-risk ('T') rows in the same table are left to the two methods below.
                varSQL = "(CLAVE_TRABAJADOR='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='I') and (clasificacion = 'E')"

                ' Each matching incapacity row counts as one day. An incapacity of five days
                ' therefore needs five rows to be counted as five.
                vTOTAL_DINCAP = gdtINCAPACIDADES.Select(varSQL).Length
                vCONCEPTOS.Item("DINCAP").Cap1 = vTOTAL_DINCAP
                vCONCEPTOS.Item("DINCAP").Total = vTOTAL_DINCAP
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    '* DIAS INCAPACIDAD MATERNIDAD
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTOTAL_DIASM As Integer = 0

            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DIASM").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DIASM").Total = vCONCEPTOS.Item("DIASM").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Incapacidades
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    ' The cut-off-or-period choice again follows TipoCorteIncapacidades, matching
                    ' the general-illness method.
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' The filter is identical to the general-illness one except for clasificacion 'M'.
                ' A row is counted by at most one of the three incapacity methods.
                varSQL = "(CLAVE_TRABAJADOR='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='I') and (clasificacion = 'M')"
                vTOTAL_DIASM = gdtINCAPACIDADES.Select(varSQL).Length

                ' Storing the count in both fields keeps Total equal to Cap1, as in the captured
                ' branch.
                vCONCEPTOS.Item("DIASM").Cap1 = vTOTAL_DIASM
                vCONCEPTOS.Item("DIASM").Total = vTOTAL_DIASM
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    '* DIAS INCAPACIDAD POR RIESGO DE TRABAJO
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTOTAL_DIAST As Integer = 0

            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DIAST").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DIAST").Total = vCONCEPTOS.Item("DIAST").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Incapacidades
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    ' Work-risk incapacities share the incapacity cut-off rule, so this window
                    ' matches the other two incapacity concepts for the same worker.
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' clasificacion 'T' selects work-risk rows from the shared incapacity table. Rows
                ' with tipo other than 'I' are ignored even when their classification matches.
                varSQL = "(CLAVE_TRABAJADOR='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='I') and (clasificacion = 'T')"
                ' This count feeds only DIAST. DAUS does not include any incapacity concept.
                vTOTAL_DIAST = gdtINCAPACIDADES.Select(varSQL).Length

                vCONCEPTOS.Item("DIAST").Cap1 = vTOTAL_DIAST
                vCONCEPTOS.Item("DIAST").Total = vTOTAL_DIAST
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    '* DIAS PERMISO SOLIDARIO
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTOTAL_DIASO As Integer = 0

            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DIASO").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DIASO").Total = vCONCEPTOS.Item("DIASO").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ' Solidarity leave follows the absence cut-off rule, not the incapacity one.
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If

                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If

                ' Type 'O' rows are taken from gdtFALTAS, the same table as unjustified absences.
                ' The type code is the only thing separating these counts.
                varSQL = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='O')"
                vTOTAL_DIASO = gdtFALTAS.Select(varSQL).Length

                ' DIASO is one of the five concepts that DAUS adds up, so its Cap1 and Total must
                ' be set before DAUS runs.
                vCONCEPTOS.Item("DIASO").Cap1 = vTOTAL_DIASO
                vCONCEPTOS.Item("DIASO").Total = vTOTAL_DIASO
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    '* DIAS PERMISO SIN SUELDO
    Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            ' This count becomes the unpaid-leave figure and is also one of the five parts of
            ' DAUS.
            Dim vTOTAL_DIASP As Integer = 0

            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DIASP").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DIASP").Total = vCONCEPTOS.Item("DIASP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    ' After the window is narrowed to the last movement date, unpaid leave taken
                    ' before that date is excluded from this period.
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If

                ' Type 'P' in gdtFALTAS marks unpaid leave. Paid leave uses type 'C' in a
                ' different table, handled by the DIASC method.
                varSQL = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='P')"
                vTOTAL_DIASP = gdtFALTAS.Select(varSQL).Length


                ' Storing both fields keeps DAUS consistent whether it reads Cap1 or Total.
                vCONCEPTOS.Item("DIASP").Cap1 = vTOTAL_DIASP
                vCONCEPTOS.Item("DIASP").Total = vTOTAL_DIASP
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    '* DIAS RETARDO
    Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTOTAL_DIASR As Integer = 0

            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DIASR").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DIASR").Total = vCONCEPTOS.Item("DIASR").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    ' Late arrivals are filtered over the same narrowed window as other absences.
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If

                ' Type 'R' rows are lateness records. Each row is counted as one day, so two late
                ' arrivals on one date give 2.
                varSQL = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='R')"
                vTOTAL_DIASR = gdtFALTAS.Select(varSQL).Length


                ' The lateness count is added into DAUS together with the absence-type counts.
                vCONCEPTOS.Item("DIASR").Cap1 = vTOTAL_DIASR
                vCONCEPTOS.Item("DIASR").Total = vTOTAL_DIASR
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    '* DIAS SUSPENDIDO
    Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            ' The suspension count follows the same captured-or-counted rule as the other DAUS
            ' parts.
            Dim vTOTAL_DIASS As Integer = 0

            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DIASS").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DIASS").Total = vCONCEPTOS.Item("DIASS").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If

                ' Type 'S' in gdtFALTAS selects suspension days for the worker inside the window.
                varSQL = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='S')"
                vTOTAL_DIASS = gdtFALTAS.Select(varSQL).Length


                ' DIASS is the last of the five concepts that DAUS sums.
                vCONCEPTOS.Item("DIASS").Cap1 = vTOTAL_DIASS
                vCONCEPTOS.Item("DIASS").Total = vTOTAL_DIASS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    '* DAUS 'DIAS DE AUSENTISMOS
    Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DAUS is not checked for Capturado. Whenever PagoVigencia is "NO" it is overwritten by
        ' the sum, even if it was entered by hand, and under other settings it is left untouched.
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            '->Verificamos si se aplica vigencia para calcular
            If gPARAMS02.PagoVigencia = "NO" Then

                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If

                ' DAUS reads values already stored, so DIASF, DIASO, DIASP, DIASR and DIASS must
                ' be computed first, or stale values are summed. Example: DIASF 2, DIASO 0, DIASP
                ' 1, DIASR 3, DIASS 0 gives Cap1 6. Paid leave, rest, paternity and incapacity
                ' concepts are not part of the sum.
                vCONCEPTOS.Item("DAUS").Cap1 = vCONCEPTOS.Item("DIASF").Cap1 + vCONCEPTOS.Item("DIASO").Cap1 + vCONCEPTOS.Item("DIASP").Cap1 + vCONCEPTOS.Item("DIASR").Cap1 + vCONCEPTOS.Item("DIASS").Cap1
                ' Each of the five parts sets Total equal to Cap1 in both of its branches. Once
                ' all five have run under PagoVigencia "NO", this Total equals the Cap1 sum above.
                vCONCEPTOS.Item("DAUS").Total = vCONCEPTOS.Item("DIASF").Total + vCONCEPTOS.Item("DIASO").Total + vCONCEPTOS.Item("DIASP").Total + vCONCEPTOS.Item("DIASR").Total + vCONCEPTOS.Item("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function


    '* DIAS PERMISO ESPECIAL
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Unlike the other day concepts, this method ignores Capturado, PagoVigencia, the cut-off
        ' setting and the last movement date. It always recounts over the period's own start and
        ' end dates.
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim varSQL As String

            ' Special-leave days come from the worker's own absence table, not from a global one.
            Dim TblPE As DataTable = vTRABAJADOR.GetAusentismos
            ' An unassigned Integer is 0 in Visual Basic. When the worker has no absence table,
            ' DPE's Total is set to 0 rather than left unchanged.
            Dim DiasPE As Integer

            If TblPE IsNot Nothing Then
                'Selecionamos dias 
                varSQL = "(fecha_ausentismo>=#" & Format$(vPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format$(vPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN (" & "'PE'" & "))"
                DiasPE = TblPE.Select(varSQL).Length
            End If

            ' Only Total is written; DPE's Cap1 keeps whatever value it had.
            vCONCEPTOS.Item("DPE").Total = DiasPE

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    '********************************************
    '* DIAS PERMISO CON SUELDO
    '********************************************
    Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Paid leave is read from gdtAUSENTISMOSc with type 'C'. It is not part of DAUS.
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vDIASC As Integer = 0
            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DIASC").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DIASC").Total = vCONCEPTOS.Item("DIASC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    ' The start moves to the last movement date only when that date lies inside
                    ' the window.
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If
                'Buscamos los permisos con goce de sueldo
                varSQL = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='C')"
                ' Each matching row counts as one paid-leave day.
                vDIASC = gdtAUSENTISMOSc.Select(varSQL).Length
                ' Unlike the DAUS parts, only Total is set here, so a computed DIASC leaves Cap1
                ' unchanged.
                vCONCEPTOS.Item("DIASC").Total = vDIASC
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days, rows of type 'D' in gdtAUSENTISMOSc, for the worker, on the same
    ''' captured-or-counted rule as the absence concepts. A computed count is stored in Total only,
    ''' and DAUS does not include it.
    ''' </summary>
    Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vDIAS As Integer = 0
            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DDESC").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DDESC").Total = vCONCEPTOS.Item("DDESC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ' Rest days use the absence cut-off setting, so they share a window with paid
                    ' leave and paternity leave.
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If
                ' Type 'D' is the only difference from the paid-leave filter, and both read the
                ' same table and columns.
                varSQL = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='D')"
                vDIAS = gdtAUSENTISMOSc.Select(varSQL).Length
                ' Cap1 is not updated, so after a computed run DDESC's Cap1 and Total can differ.
                vCONCEPTOS.Item("DDESC").Total = vDIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days due to vacation, rows of type 'X' in gdtAUSENTISMOSc, for the worker. A
    ''' captured value is kept, and otherwise the count is made only when PagoVigencia is "NO". The
    ''' result goes to Total alone.
    ''' </summary>
    Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vDIASX As Integer = 0
            '->Verificamos si se aplica vigencia para calcular
            If vCONCEPTOS.Item("DIASX").Capturado Then
                'Solo recogemos su Total1
                vCONCEPTOS.Item("DIASX").Total = vCONCEPTOS.Item("DIASX").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim varSQL As String
                Dim fecha_Inicial, fecha_Final As Date
                'Obtenemos Intervalo a utilizar para Ausentismos
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_Inicial = vPERIODO.FechaCorteInicial
                    fecha_Final = vPERIODO.FechaCorteFinal
                Else
                    fecha_Inicial = vPERIODO.FechaInicial
                    fecha_Final = vPERIODO.FechaFinal
                End If
                '->Consultamos si hubo movimiento cambio de turno o baja
                If vTRABAJADOR.FechaUltimoMov >= fecha_Inicial And vTRABAJADOR.FechaUltimoMov <= fecha_Final Then
                    ' Vacation rest days before a shift change or termination inside the window
                    ' are excluded, as in the other absence counts.
                    fecha_Inicial = vTRABAJADOR.FechaUltimoMov
                End If
                varSQL = "(cve146='" & vTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format$(fecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(fecha_Final, "dd/MM/yyyy") & "')" & " and (tipo ='X')"
                ' Each row with type 'X' in the window counts as one day, and no match stores 0.
                vDIASX = gdtAUSENTISMOSc.Select(varSQL).Length
                ' Only Total is written. DIASX is not one of the concepts summed into DAUS.
                vCONCEPTOS.Item("DIASX").Total = vDIASX
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

End Class
