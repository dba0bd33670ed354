' Computes day-count payroll concepts for one worker in one period by counting matching rows in
' shared global DataTables and writing each count into the concept collection passed in. Every
' routine except c_DAUS first honours a manually captured value, copying Cap1 into Total.
' Otherwise, where gPARAMS02.PagoVigencia is "NO" or no such check applies, it picks a date window
' from the period, moves its start to the worker's last movement date when that date falls inside,
' and counts rows by worker key, date range and type code. Some counts are then capped by payroll
' type or period category. Results leave only through mCONCEPTOS, and errors are shown in a
' message box and swallowed. c_DAUS sums five of the other concepts, so it must run after them.
Option Strict OFF
Imports LORVAVEX.Data
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Only passes a captured value through: when DPTU is marked captured, its Total becomes Cap1.
    ''' When it is not captured, nothing is written, so Total keeps whatever it held before this
    ''' call. Like every routine here, it declares no return type under Option Strict Off and
    ''' returns nothing useful; the result lives in the collection.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            ' Any exception is shown to the user with the routine name and then swallowed, so the
            ' caller goes on with the next concept and DPTU keeps its earlier values.
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    'DIASF Dias de faltas justificadas y no justificadas 
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type 'F' rows in gdtFALTAS for this worker inside the period window and stores
        ' the count in both Cap1 and Total of DIASF. gdtFALTAS and gPARAMS02 are shared globals
        ' that must already be loaded when this runs. The nested With blocks do not shorten any
        ' reference, because every member below is fully qualified.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalFaltas As Integer = 0
                        ' A captured concept takes precedence: Total is copied from Cap1 and no
                        ' rows are counted. When it is not captured and PagoVigencia is anything
                        ' other than "NO", neither field is written, so DIASF keeps its prior
                        ' values.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            ' "A" selects the period's cut-off dates. Any other value of
                            ' TipoCorteAusentismo, including an empty one, selects the regular
                            ' start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If


                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                ' Only the start of the window moves; the end stays. Example:
                                ' window 01/03–15/03 and last movement 10/03 give 10/03–15/03, so
                                ' rows dated 01/03 to 09/03 are not counted. A last movement
                                ' before or after the window leaves it unchanged. VB's And does
                                ' not short-circuit, so both comparisons are always evaluated.
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Both bounds are inclusive and are written into the filter as
                            ' dd/MM/yyyy text. The worker key is trimmed before it is inserted.
                            ' Rows are matched on the cve146 and fha194 columns plus the single
                            ' type code.
                            sSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' The count is the number of matching rows, so each row adds exactly
                            ' one day whatever else it holds. No match, or an empty table, gives
                            ' 0.
                            lTotalFaltas = gdtFALTAS.Select(sSQL).Length
                            ' Payroll type "1" (after trimming) caps the count at 6. For example,
                            ' 8 rows store 6 and 4 rows store 4. Other payroll types keep the full
                            ' count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lTotalFaltas > 6 Then lTotalFaltas = 6
                            ' Cap1 is written as well as Total so the two stay equal. c_DAUS sums
                            ' the Cap1 values of this concept.
                            mCONCEPTOS.Item("DIASF").Cap1 = lTotalFaltas
                            mCONCEPTOS.Item("DIASF").Total = lTotalFaltas
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' After an exception DIASF may hold values from before the call, or only Cap1 may have
            ' been updated, depending on where it failed.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    'Dias de permiso de paternidad
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same window logic as c_DIASF, but counts type 'PP' rows in gdtAUSENTISMOSc. It
        ' has no PagoVigencia check, so it counts whenever DPXP is not captured, and no cap is
        ' applied to the result.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalDiasPermisoPaternidad As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The absence cut-off parameter, not the incapacity one, chooses the
                            ' window here.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' This uses the same cve146/fha194 column names as gdtFALTAS, but it
                            ' queries the other table.
                            sSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            lTotalDiasPermisoPaternidad = gdtAUSENTISMOSc.Select(sSQL).Length
                            ' Both fields receive the uncapped count; for example, 10 matching
                            ' rows store 10.
                            mCONCEPTOS.Item("DPXP").Cap1 = lTotalDiasPermisoPaternidad
                            mCONCEPTOS.Item("DPXP").Total = lTotalDiasPermisoPaternidad
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' On failure DPXP keeps what it held before, or only Cap1 may have changed.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    'DINCAP Dias de incapacidades por enfermedad general y accidente de trabajo
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'E' and writes the count
        ' to DINCAP. It follows the same captured and PagoVigencia gates as c_DIASF. Its window
        ' comes from TipoCorteIncapacidades, and its caps depend on the period category rather
        ' than the payroll type.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalIncapacidadesEG As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            ' Because this parameter is separate from TipoCorteAusentismo,
                            ' incapacities and absences in the same period can be counted over
                            ' different date ranges.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' This table uses the CLAVE_TRABAJADOR and FECHA columns instead of
                            ' cve146/fha194. The dd/MM/yyyy inclusive bounds and the trimmed key
                            ' are the same as in the absence filters.
                            sSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            lTotalIncapacidadesEG = gdtINCAPACIDADES.Select(sSQL).Length
                            ' Only the first character of the period's Categoria is tested. "S"
                            ' caps the count at 6 for every worker, so 9 rows become 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And lTotalIncapacidadesEG > 6 Then lTotalIncapacidadesEG = 6
                            ' "Q" caps at 15 only when the worker's CategoriaFactor is "C" and
                            ' PagoConfianza is true. For example, 17 rows become 15, while a
                            ' worker with another factor keeps 17. Categories starting with any
                            ' other letter are never capped.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lTotalIncapacidadesEG > 15 Then lTotalIncapacidadesEG = 15
                            ' Cap1 and Total both get the capped count.
                            mCONCEPTOS.Item("DINCAP").Cap1 = lTotalIncapacidadesEG
                            mCONCEPTOS.Item("DINCAP").Total = lTotalIncapacidadesEG
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message names this routine so the failing concept can be identified. DINCAP
            ' keeps its earlier values, or only Cap1 may have changed.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    'DIASM Dias de incapacidad por maternidad
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Matches c_DINCAP step for step, except that it filters on clasificacion 'M' and writes
        ' DIASM. The "S" cap of 6 and the "Q" cap of 15 apply the same way.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalIncapacidadesMatermidad As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            ' The incapacity cut-off parameter chooses the window, as it does for
                            ' the other two incapacity routines.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only clasificacion 'M' rows of type 'I' for this worker and window
                            ' are counted.
                            sSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            lTotalIncapacidadesMatermidad = gdtINCAPACIDADES.Select(sSQL).Length
                            ' For example, a period category starting with "S" and 7 matching rows
                            ' store 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And lTotalIncapacidadesMatermidad > 6 Then lTotalIncapacidadesMatermidad = 6
                            ' With a "Q" category, CategoriaFactor "C" and PagoConfianza true, 20
                            ' rows store 15. If any one of those three conditions fails, the full
                            ' 20 is stored.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lTotalIncapacidadesMatermidad > 15 Then lTotalIncapacidadesMatermidad = 15
                            mCONCEPTOS.Item("DIASM").Cap1 = lTotalIncapacidadesMatermidad
                            mCONCEPTOS.Item("DIASM").Total = lTotalIncapacidadesMatermidad
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' DIASM is left as it was if the failure happens before the assignments.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    'DIAST Dias de incapacidad por accidente de trabajo
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Matches c_DINCAP except that it filters on clasificacion 'T' and writes DIAST, with the
        ' same window choice and category caps.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalIncapacidadesAT As Integer = 0
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only clasificacion 'T' rows of type 'I' are counted; rows with other
                            ' classifications go to DINCAP or DIASM.
                            sSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            lTotalIncapacidadesAT = gdtINCAPACIDADES.Select(sSQL).Length
                            ' The caps are applied in order, but at most one can match, because
                            ' the first character is either "S" or "Q".
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And lTotalIncapacidadesAT > 6 Then lTotalIncapacidadesAT = 6
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lTotalIncapacidadesAT > 15 Then lTotalIncapacidadesAT = 15
                            mCONCEPTOS.Item("DIAST").Cap1 = lTotalIncapacidadesAT
                            mCONCEPTOS.Item("DIAST").Total = lTotalIncapacidadesAT
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' On error, DIAST keeps whatever it held before this call.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    'DIASO Dias de permiso solidario
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type 'O' rows in gdtFALTAS, using the same window, the payroll-type-"1" cap of 6
        ' and the same captured and PagoVigencia gates as c_DIASF. The result feeds c_DAUS.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only the type code differs from the DIASF filter.
                            sSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='O')"
                            lTotalFaltas = gdtFALTAS.Select(sSQL).Length
                            ' A payroll-type-"1" worker with 7 rows stores 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lTotalFaltas > 6 Then lTotalFaltas = 6
                            ' Cap1 is set here because c_DAUS adds DIASO's Cap1 into its own Cap1.
                            mCONCEPTOS.Item("DIASO").Cap1 = lTotalFaltas
                            mCONCEPTOS.Item("DIASO").Total = lTotalFaltas
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' DIASO may keep stale values after an error, and c_DAUS would then sum them.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    'DIASP Dias de permiso sin sueldo
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type 'P' rows in gdtFALTAS, with the same window, cap and gates as c_DIASF. It
        ' writes DIASP, which c_DAUS sums.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Type 'P' rows for this worker fall inside the inclusive window.
                            sSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='P')"
                            lTotalFaltas = gdtFALTAS.Select(sSQL).Length
                            ' The same cap of 6 applies only to payroll type "1".
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lTotalFaltas > 6 Then lTotalFaltas = 6
                            mCONCEPTOS.Item("DIASP").Cap1 = lTotalFaltas
                            mCONCEPTOS.Item("DIASP").Total = lTotalFaltas
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' After an error, DIASP may hold earlier values that c_DAUS will still sum.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    'DIASR Dias de retardo
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type 'R' rows in gdtFALTAS the same way as c_DIASF and writes DIASR, one of the
        ' five inputs to c_DAUS.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Each matching row counts as one day, even for this type code.
                            sSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='R')"
                            lTotalFaltas = gdtFALTAS.Select(sSQL).Length
                            ' For example, payroll type "1" with 9 rows stores 6, and payroll type
                            ' "2" with 9 rows stores 9.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lTotalFaltas > 6 Then lTotalFaltas = 6
                            mCONCEPTOS.Item("DIASR").Cap1 = lTotalFaltas
                            mCONCEPTOS.Item("DIASR").Total = lTotalFaltas
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' On error, DIASR is not recomputed for this call.
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    'DIASS Dias de suspendido
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type 'S' rows in gdtFALTAS the same way as c_DIASF and writes DIASS, the last of
        ' the five inputs to c_DAUS.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only type 'S' rows are counted, over the same inclusive window.
                            sSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='S')"
                            lTotalFaltas = gdtFALTAS.Select(sSQL).Length
                            ' The cap is checked after counting, so the stored value never exceeds
                            ' 6 for payroll type "1".
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lTotalFaltas > 6 Then lTotalFaltas = 6
                            mCONCEPTOS.Item("DIASS").Cap1 = lTotalFaltas
                            mCONCEPTOS.Item("DIASS").Total = lTotalFaltas
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' On error, DIASS keeps its earlier values.
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    'DAUS Dias de ausenticos del trabajador
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, so those five routines must run
        ' first for this worker. If they have not, the sum uses whatever values the collection
        ' already held. There is no Capturado check, so a captured DAUS is overwritten whenever
        ' PagoVigencia is "NO".
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        ' When PagoVigencia is not "NO", DAUS is not written at all.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Cap1 and Total are summed separately. Each captured part had Total
                            ' set to Cap1, so it adds the same amount to both sums. Example: DIASF
                            ' 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give 6. Each part is capped
                            ' on its own for payroll type "1", so the sum can reach 30.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' The date window computed above plays no part in either sum; both
                            ' come only from the five stored concepts.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' If a sum fails, DAUS may have Cap1 updated but Total left at its earlier value.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    'DIASC Dias con sueldo
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type 'C' rows in gdtAUSENTISMOSc over the usual window and gates, but applies no
        ' cap. When not captured, it writes only Total; Cap1 is left as it was, unlike the absence
        ' routines.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' This uses the same cve146/fha194 columns as the DPXP filter on this
                            ' table, with type 'C'.
                            sSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='C')"
                            lTotalFaltas = gdtAUSENTISMOSc.Select(sSQL).Length
                            ' Only Total changes, so Cap1 and Total can differ afterwards. For
                            ' example, Cap1 may stay 0 while Total becomes 3.
                            mCONCEPTOS.Item("DIASC").Total = lTotalFaltas
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' On error, DIASC keeps its previous Total.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    'DDESC Dias de descanso
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type 'D' rows in gdtAUSENTISMOSc and, like c_DIASC, writes only Total when not
        ' captured, with no cap.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sSQL As String
                        Dim dFechaInicioTrabajador As DateTime
                        Dim dFechaFinTrabajador As DateTime
                        Dim lTotalFaltas As Integer = 0
                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicioTrabajador = mPERIODO.FechaCorteInicial
                                dFechaFinTrabajador = mPERIODO.FechaCorteFinal
                            Else
                                dFechaInicioTrabajador = mPERIODO.FechaInicial
                                dFechaFinTrabajador = mPERIODO.FechaFinal
                            End If

                            'SI INGRESO ENTRE EL RANGO DE FECHAS DEL PERIODO, SE PAGA LO QUE TRAIGA
                            If mTRABAJADOR.FechaUltimoMov >= dFechaInicioTrabajador And mTRABAJADOR.FechaUltimoMov <= dFechaFinTrabajador Then
                                dFechaInicioTrabajador = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only type 'D' rows for this worker inside the inclusive window
                            ' match.
                            sSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(dFechaInicioTrabajador, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinTrabajador, "dd/MM/yyyy") & "') and (tipo ='D')"
                            lTotalFaltas = gdtAUSENTISMOSc.Select(sSQL).Length
                            ' Cap1 is not written, so any sum over DDESC's Cap1 would not see this
                            ' count.
                            mCONCEPTOS.Item("DDESC").Total = lTotalFaltas
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' On error, DDESC keeps its earlier Total and the message names this routine.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
End Class
