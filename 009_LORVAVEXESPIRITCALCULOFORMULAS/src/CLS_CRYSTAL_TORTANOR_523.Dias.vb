' Counts a worker's absence and incapacity days in a payroll period and stores each count in a
' named concept of the concept collection. Most methods follow the same path. A manually entered
' Cap1 wins when the concept's Capturado flag is set. Otherwise they pick a date window, query a
' shared global DataTable with a Select filter, and write the row count into Cap1 and/or Total,
' sometimes capped. The DAUS method only adds up the Cap1 and Total of other concepts, so those
' concepts must be computed earlier in the same run. Results live only in the concepts: each
' function returns Nothing, and any exception is shown in a message box instead of being raised.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_TORTANOR_523

    Implements I_FORMULARIO

    '------------------------------------------------------
    '-----DIAS DE AUSENTISMO POR TIPO DE MOVIMIENTO
    '------------------------------------------------------
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The count is never returned; it is written into the DPXP concept. If anything inside the
        ' Try throws, the concept keeps whatever values it held before the call.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim Faltas As Integer = 0
            ' When Capturado is set, the hand-entered Cap1 becomes Total and no table is queried.
            ' Unlike most methods below, DPXP is computed whatever the value of
            ' gPARAMS02.PagoVigencia.
            If CONCEPTO("DPXP").Capturado Then
                CONCEPTO("DPXP").Total = CONCEPTO("DPXP").Cap1
            Else
                Dim Filtro$
                Dim fecha1 As Date
                Dim fecha2 As Date
                ' "A" selects the period's cut-off dates; any other value uses the period's own
                ' start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha1 = PERIODO.FechaCorteInicial
                    fecha2 = PERIODO.FechaCorteFinal
                Else
                    fecha1 = PERIODO.FechaInicial
                    fecha2 = PERIODO.FechaFinal
                End If
                ' If the worker's last movement falls inside the window, days before it are not
                ' counted. Example: window 01/03–15/03 with last movement 10/03 gives 10/03–15/03.
                ' A movement on 20/02 leaves the start at 01/03. VB's And evaluates both
                ' comparisons.
                If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                    fecha1 = TRABAJADOR.FechaUltimoMov
                End If

                ' The filter matches rows with the trimmed worker key, fha194 between the two
                ' dates written as day/month/year text, and type PP. Each matching row counts as
                ' one day.
                Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                ' Select returns an empty array when no row matches, so the count is then 0.
                Faltas = gdtAUSENTISMOSc.Select(Filtro).Length
                ' Both Cap1 and Total receive the count, so a later reader of either field sees
                ' the same computed figure.
                CONCEPTO("DPXP").Cap1 = Faltas
                CONCEPTO("DPXP").Total = Faltas
            End If

        Catch ex As Exception
            ' The method name is prefixed so the user can tell which concept failed. Execution
            ' then continues with the caller's next step.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' General-illness incapacity days, read from the incapacities table rather than the
        ' absence tables used by the permit methods.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim total As Integer = 0
            If CONCEPTO("DINCAP").Capturado Then
                CONCEPTO("DINCAP").Total = CONCEPTO("DINCAP").Cap1
            Else
                ' The concept is only computed when PagoVigencia is exactly "NO". Any other value
                ' leaves both Cap1 and Total untouched.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    ' Incapacities use their own cut-off switch, TipoCorteIncapacidades, not the
                    ' absence one.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    total = gdtINCAPACIDADES.Select(Filtro).Length
                    ' A period whose category starts with "S" is capped at 6 days. Example: 9
                    ' matching rows give 6; 4 rows stay 4.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And total > 6 Then total = 6
                    ' The 15-day cap applies only when all three hold: the category starts with
                    ' "Q", the worker's CategoriaFactor is "C", and PagoConfianza is true.
                    ' Example: 18 rows give 15. In any other "Q" case the raw count stands.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                        If total > 15 Then total = 15
                    End If
                    ' The capped value, not the raw row count, is what Cap1 and Total receive.
                    CONCEPTO("DINCAP").Cap1 = total
                    CONCEPTO("DINCAP").Total = total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Maternity incapacity days. The logic matches the general-illness method, including both
        ' caps, and differs only in the classification letter. A change to one of these incapacity
        ' methods usually has to be repeated in the others.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim total As Integer = 0
            If CONCEPTO("DIASM").Capturado Then
                CONCEPTO("DIASM").Total = CONCEPTO("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    total = gdtINCAPACIDADES.Select(Filtro).Length
                    ' The same 6-day cap for "S" periods and 15-day cap for trusted "Q" workers
                    ' apply here.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And total > 6 Then total = 6
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                        If total > 15 Then total = 15
                    End If
                    CONCEPTO("DIASM").Cap1 = total
                    CONCEPTO("DIASM").Total = total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Work-risk incapacity days, computed exactly like the other incapacity methods but for
        ' classification T.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim total As Integer = 0
            If CONCEPTO("DIAST").Capturado Then
                CONCEPTO("DIAST").Total = CONCEPTO("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    total = gdtINCAPACIDADES.Select(Filtro).Length
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And total > 6 Then total = 6
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                        If total > 15 Then total = 15
                    End If
                    CONCEPTO("DIAST").Cap1 = total
                    CONCEPTO("DIAST").Total = total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type O rows from gdtFALTAS, using the absence cut-off switch.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim Faltas As Integer = 0
            If CONCEPTO("DIASO").Capturado Then
                CONCEPTO("DIASO").Total = CONCEPTO("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Same key and fha194 date filter as the paternity method, but against
                    ' gdtFALTAS with type O.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='O')"
                    Faltas = gdtFALTAS.Select(Filtro).Length
                    ' When the worker's trimmed payroll type key is "1", the count is capped at 6.
                    ' Example: 8 rows give 6. No other payroll type is capped.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Faltas > 6 Then Faltas = 6
                    CONCEPTO("DIASO").Cap1 = Faltas
                    CONCEPTO("DIASO").Total = Faltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type P rows from gdtFALTAS, with the same 6-day cap for payroll type "1".
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim Faltas As Integer = 0
            If CONCEPTO("DIASP").Capturado Then
                CONCEPTO("DIASP").Total = CONCEPTO("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Only type P rows within the window are counted.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='P')"
                    Faltas = gdtFALTAS.Select(Filtro).Length
                    ' Cap applies only to payroll type "1". Example: 7 rows give 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Faltas > 6 Then Faltas = 6
                    CONCEPTO("DIASP").Cap1 = Faltas
                    CONCEPTO("DIASP").Total = Faltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type R rows from gdtFALTAS, one per matching row, capped like the other gdtFALTAS
        ' counts.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim Faltas As Integer = 0
            If CONCEPTO("DIASR").Capturado Then
                CONCEPTO("DIASR").Total = CONCEPTO("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Only type R rows within the window are counted.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Faltas = gdtFALTAS.Select(Filtro).Length
                    ' Payroll type "1" caps the count at 6; other payroll types keep the full
                    ' count.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Faltas > 6 Then Faltas = 6
                    CONCEPTO("DIASR").Cap1 = Faltas
                    CONCEPTO("DIASR").Total = Faltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type S rows from gdtFALTAS under the same window and cap rules.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim Faltas As Integer = 0
            If CONCEPTO("DIASS").Capturado Then
                CONCEPTO("DIASS").Total = CONCEPTO("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Only type S rows within the window are counted.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='S')"
                    Faltas = gdtFALTAS.Select(Filtro).Length
                    ' Payroll type "1" caps the count at 6; other payroll types keep the full
                    ' count.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Faltas > 6 Then Faltas = 6
                    CONCEPTO("DIASS").Cap1 = Faltas
                    CONCEPTO("DIASS").Total = Faltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DAUS has no Capturado check and queries no table. It depends entirely on the DIASF,
        ' DIASO, DIASP, DIASR and DIASS concepts already holding their values for this worker.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            ' As with the others, nothing is written unless PagoVigencia is "NO".
            If gPARAMS02.PagoVigencia = "NO" Then

                Dim fecha1 As Date
                Dim fecha2 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha1 = PERIODO.FechaCorteInicial
                    fecha2 = PERIODO.FechaCorteFinal
                Else
                    fecha1 = PERIODO.FechaInicial
                    fecha2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                    fecha1 = TRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately. Example: DIASF 2, DIASO 0, DIASP 1, DIASR
                ' 3, DIASS 0 give 6. Running this before those concepts are calculated would add
                ' up stale or default values.
                CONCEPTO("DAUS").Cap1 = CONCEPTO("DIASF").Cap1 + CONCEPTO("DIASO").Cap1 + CONCEPTO("DIASP").Cap1 + CONCEPTO("DIASR").Cap1 + CONCEPTO("DIASS").Cap1
                CONCEPTO("DAUS").Total = CONCEPTO("DIASF").Total + CONCEPTO("DIASO").Total + CONCEPTO("DIASP").Total + CONCEPTO("DIASR").Total + CONCEPTO("DIASS").Total


            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Faltas is declared outside the Try. When the worker has no absence table, the Total
        ' written is therefore 0.
        Dim Faltas As Integer = 0
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            ' A captured DPE value is copied to Total and no table is queried.
            If CONCEPTOS("DPE").Capturado Then
                CONCEPTOS("DPE").Total = CONCEPTOS("DPE").Cap1
            Else
                ' Unlike the other methods, DPE reads the absence table held by the worker object,
                ' not a shared global table.
                Dim TDCA As DataTable = TRABAJADOR.GetAusentismos
                If Not TDCA Is Nothing Then
                    ' The dates are written as #month/day/year# literals, which DataTable
                    ' expressions read as dates. Only the period's own start and end are used: no
                    ' cut-off switch and no last-movement adjustment. Only type PE rows count.
                    Dim Filtro$ = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    Faltas = TDCA.Select(Filtro).Length
                End If
                ' Only Total is set here; Cap1 keeps its previous value in the computed case.
                CONCEPTOS("DPE").Total = Faltas
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type C rows from gdtAUSENTISMOSc. No cap applies.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim Faltas As Integer = 0
            If CONCEPTO("DIASC").Capturado Then
                CONCEPTO("DIASC").Total = CONCEPTO("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Same window and key filter as the other gdtAUSENTISMOSc counts, restricted
                    ' to type C.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='C')"
                    Faltas = gdtAUSENTISMOSc.Select(Filtro).Length
                    ' Only Total receives the count; Cap1 is left as it was.
                    CONCEPTO("DIASC").Total = Faltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type D rows from gdtAUSENTISMOSc under the usual Capturado and PagoVigencia
        ' rules, with no cap.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim Faltas As Integer = 0
            If CONCEPTO("DDESC").Capturado Then
                CONCEPTO("DDESC").Total = CONCEPTO("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Only type D rows between the window dates are counted.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='D')"
                    Faltas = gdtAUSENTISMOSc.Select(Filtro).Length
                    ' Cap1 is not updated, so it keeps any value it held before the call.
                    CONCEPTO("DDESC").Total = Faltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type X rows from gdtAUSENTISMOSc under the same rules as the rest-day count.
        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTO = mCONCEPTOS
            Dim PERIODO = mPERIODO

            Dim Faltas As Integer = 0
            If CONCEPTO("DIASX").Capturado Then
                CONCEPTO("DIASX").Total = CONCEPTO("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro$
                    Dim fecha1 As Date
                    Dim fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = PERIODO.FechaCorteInicial
                        fecha2 = PERIODO.FechaCorteFinal
                    Else
                        fecha1 = PERIODO.FechaInicial
                        fecha2 = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fecha1 And TRABAJADOR.FechaUltimoMov <= fecha2 Then
                        fecha1 = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Only type X rows between the window dates are counted.
                    Filtro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='X')"
                    Faltas = gdtAUSENTISMOSc.Select(Filtro).Length
                    ' As with DIASC and DDESC, only Total is written; no payroll-type or category
                    ' cap applies.
                    CONCEPTO("DIASX").Total = Faltas
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function


End Class
