' Computes day-count payroll concepts for one worker and one period, and writes every result into
' entries of the concept collection by key instead of returning it. Counting methods each fill one
' concept by counting rows in shared global DataTables. The rows are filtered by worker key, a
' date window and a type letter, and the count is skipped when the concept was captured by hand.
' Aggregate methods (DAUS, DVIG, DNOM, SEPD, 49/EX49) then combine those Totals, so the counters
' must run first, and DNOM and SEPD each read the value the other last wrote. Most methods branch
' on the global PagoVigencia parameter, and each method shows any exception in a message box and
' carries on.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DIASP from a manual capture or, when PagoVigencia is "NO", from the count of tipo 'P'
    ''' rows in gdtFALTAS for this worker inside the date window. With any other PagoVigencia and no
    ''' capture, DIASP is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sql As String
                        Dim ltotalconcepto As Integer = 0

                        ' A captured concept wins: its hand-entered Cap1 becomes the Total and no
                        ' rows are counted.
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim fechaini As Date
                            Dim fechafin As Date

                            ' TipoCorteAusentismo "A" uses the period's cut-off dates, and any
                            ' other value uses its regular start and end dates. The dot-prefixed
                            ' members resolve to mPERIODO, the innermost With.
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaini = .FechaCorteInicial
                                fechafin = .FechaCorteFinal
                            Else
                                fechaini = .FechaInicial
                                fechafin = .FechaFinal
                            End If

                            ' A last-movement date inside the window moves the start forward, so
                            ' earlier days are not counted. For example, a window from the 1st to
                            ' the 15th with the last movement on the 10th counts only the 10th
                            ' through the 15th. A date outside the window leaves the start
                            ' unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= fechaini And mTRABAJADOR.FechaUltimoMov <= fechafin Then
                                fechaini = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Builds a DataTable.Select filter. Single quotes in the worker key
                            ' are doubled so the key stays one string literal, and both ends of
                            ' the date range are inclusive.
                            sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(fha194>='" & Format(fechaini, "dd/MM/yyyy") & "' and fha194<='" & Format(fechafin, "dd/MM/yyyy") & "') and (tipo ='P')"

                            ' Each matching row counts as one, so two rows on the same date add
                            ' two.
                            ltotalconcepto = gdtFALTAS.Select(sql).Length
                            ' For ClaveTipoNomina "1" the count is capped at 6, so 8 matching rows
                            ' yield 6. Other payroll types keep the raw count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And ltotalconcepto > 6 Then
                                ltotalconcepto = 6
                            End If
                            ' Both Cap1 and Total get the count, so the later Cap1 sums in
                            ' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina see it too.
                            mCONCEPTOS.Item("DIASP").Cap1 = ltotalconcepto
                            mCONCEPTOS.Item("DIASP").Total = ltotalconcepto

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The failure is shown and swallowed. Values already written stay in the collection,
            ' and the caller is not told.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as c_DIASP_DiasPermisoSinSueldo for tipo 'R' rows, writing DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sql As String
                        Dim ltotalconcepto As Integer = 0

                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim fechaini As Date
                            Dim fechafin As Date

                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaini = .FechaCorteInicial
                                fechafin = .FechaCorteFinal
                            Else
                                fechaini = .FechaInicial
                                fechafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fechaini And mTRABAJADOR.FechaUltimoMov <= fechafin Then
                                fechaini = mTRABAJADOR.FechaUltimoMov
                            End If

                            sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(fha194>='" & Format(fechaini, "dd/MM/yyyy") & "' and fha194<='" & Format(fechafin, "dd/MM/yyyy") & "') and (tipo ='R')"

                            ' Counts in gdtFALTAS, the same table used for DIASP, with the same
                            ' cap rule below.
                            ltotalconcepto = gdtFALTAS.Select(sql).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And ltotalconcepto > 6 Then
                                ltotalconcepto = 6
                            End If

                            mCONCEPTOS.Item("DIASR").Cap1 = ltotalconcepto
                            mCONCEPTOS.Item("DIASR").Total = ltotalconcepto

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the DIASP flow for tipo 'S' rows in gdtFALTAS, writing DIASS, including the cap of 6
    ''' for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sql As String
                        Dim ltotalconcepto As Integer = 0

                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim fechaini As Date
                            Dim fechafin As Date

                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaini = .FechaCorteInicial
                                fechafin = .FechaCorteFinal
                            Else
                                fechaini = .FechaInicial
                                fechafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fechaini And mTRABAJADOR.FechaUltimoMov <= fechafin Then
                                fechaini = mTRABAJADOR.FechaUltimoMov

                            End If

                            sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(fha194>='" & Format(fechaini, "dd/MM/yyyy") & "' and fha194<='" & Format(fechafin, "dd/MM/yyyy") & "') and (tipo ='S')"

                            ltotalconcepto = gdtFALTAS.Select(sql).Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And ltotalconcepto > 6 Then
                                ltotalconcepto = 6
                            End If
                            mCONCEPTOS.Item("DIASS").Cap1 = ltotalconcepto
                            mCONCEPTOS.Item("DIASS").Total = ltotalconcepto

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only when PagoVigencia is "NO", sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS,
    ''' separately for Cap1 and Total. Those five must already be computed, and DAUS.Capturado is
    ''' not checked.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim fechaini As Date
                            Dim fechafin As Date

                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaini = .FechaCorteInicial
                                fechafin = .FechaCorteFinal
                            Else
                                fechaini = .FechaInicial
                                fechafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fechaini And mTRABAJADOR.FechaUltimoMov <= fechafin Then
                                fechaini = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Only five concepts enter here. c_DNOM_DiasDeNomina and
                            ' c_SEPD_SeptimoDia later write DAUS from eight concepts, adding
                            ' DINCAP, DIASM and DIAST, so whichever of them runs last decides
                            ' DAUS.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the DIASP counter, but counts tipo 'C' rows in gdtAUSENTISMOSc, applies no cap of
    ''' 6 and writes only Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sql As String
                        Dim ltotalconcepto As Integer = 0

                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim fechaini As Date
                            Dim fechafin As Date

                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaini = .FechaCorteInicial
                                fechafin = .FechaCorteFinal
                            Else
                                fechaini = .FechaInicial
                                fechafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fechaini And mTRABAJADOR.FechaUltimoMov <= fechafin Then
                                fechaini = mTRABAJADOR.FechaUltimoMov
                            End If

                            sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(fha194>='" & Format(fechaini, "dd/MM/yyyy") & "' and fha194<='" & Format(fechafin, "dd/MM/yyyy") & "') and (tipo ='C')"

                            ' The filter uses the same column names as for gdtFALTAS, so this
                            ' table must have cve146, fha194 and tipo, or Select throws.
                            ltotalconcepto = gdtAUSENTISMOSc.Select(sql).Length

                            ' Cap1 keeps its earlier value, so sums over Cap1 elsewhere do not see
                            ' this count.
                            mCONCEPTOS.Item("DIASC").Total = ltotalconcepto

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'D' rows in gdtAUSENTISMOSc into DDESC.Total, following the same flow as
    ''' c_DIASC_DiasPermisoConSueldo, with Cap1 left alone.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sql As String
                        Dim ltotalconcepto As Integer = 0

                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim fechaini As Date
                            Dim fechafin As Date

                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaini = .FechaCorteInicial
                                fechafin = .FechaCorteFinal
                            Else
                                fechaini = .FechaInicial
                                fechafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fechaini And mTRABAJADOR.FechaUltimoMov <= fechafin Then
                                fechaini = mTRABAJADOR.FechaUltimoMov
                            End If

                            sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(fha194>='" & Format(fechaini, "dd/MM/yyyy") & "' and fha194<='" & Format(fechafin, "dd/MM/yyyy") & "') and (tipo ='D')"

                            ltotalconcepto = gdtAUSENTISMOSc.Select(sql).Length

                            mCONCEPTOS.Item("DDESC").Total = ltotalconcepto
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'X' rows in gdtAUSENTISMOSc into DIASX.Total, following the same flow as
    ''' c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sql As String
                        Dim ltotalconcepto As Integer = 0

                        If mCONCEPTOS.Item("DIASX").Capturado Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim fechaini As Date
                            Dim fechafin As Date

                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                fechaini = .FechaCorteInicial
                                fechafin = .FechaCorteFinal
                            Else
                                fechaini = .FechaInicial
                                fechafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fechaini And mTRABAJADOR.FechaUltimoMov <= fechafin Then
                                fechaini = mTRABAJADOR.FechaUltimoMov
                            End If

                            sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(fha194>='" & Format(fechaini, "dd/MM/yyyy") & "' and fha194<='" & Format(fechafin, "dd/MM/yyyy") & "') and (tipo ='X')"

                            ltotalconcepto = gdtAUSENTISMOSc.Select(sql).Length

                            mCONCEPTOS.Item("DIASX").Total = ltotalconcepto
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the absence counters, this runs whatever PagoVigencia is and takes its window from
    ''' TipoCorteVacaciones. It counts rows in gdtVACACIONES whose CLAVE_AUSENTISMO is 'V'.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim sql As String
                        Dim ltotalconcepto As Integer = 0

                        If mCONCEPTOS.Item("DVAC").Capturado Then
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                        Else
                            Dim fechaini As Date
                            Dim fechafin As Date

                            ' TipoCorteVacaciones is a separate setting from TipoCorteAusentismo,
                            ' so the vacation window and the absence window can differ.
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteVacaciones = "A" Then
                                fechaini = .FechaCorteInicial
                                fechafin = .FechaCorteFinal
                            Else
                                fechaini = .FechaInicial
                                fechafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fechaini And mTRABAJADOR.FechaUltimoMov <= fechafin Then
                                fechaini = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' This table has its own column names: CLAVE_TRABAJADOR, FECHA and
                            ' CLAVE_AUSENTISMO.
                            sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                "(FECHA>='" & Format(fechaini, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechafin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                            ltotalconcepto = gdtVACACIONES.Select(sql).Length
                            ' Overwrites any DVAC.Total set earlier, for example by
                            ' c_DIAS_DiasVacaciones, and applies no cap.
                            mCONCEPTOS.Item("DVAC").Total = ltotalconcepto

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DNOM from a manual capture, from DVIG, or from worked days minus vacations, paid
    ''' permissions and absences, then clamps it at zero. It reads DVAC, DIASC, SEPD and the absence
    ''' concepts, so those must be final before the call. On the last branch it also rewrites DAUS
    ''' and the Cap1 of eight absence concepts.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lDiasIncap As Double = 0
        Dim lDiasFaltas As Double = 0
        Dim lDiastBase As Double = 0

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' A captured DNOM also sets DVIG.Total, keeping the two equal.
                    If .Item("DNOM").Capturado Then
                        .Item("DNOM").Total = .Item("DNOM").Cap1
                        .Item("DVIG").Total = .Item("DNOM").Cap1

                    ' When DVIG was captured, DNOM copies DVIG.Total, which c_DVIG_DiasTrabajados
                    ' must already have set from its Cap1.
                    ElseIf .Item("DVIG").Capturado Then
                        .Item("DNOM").Total = .Item("DVIG").Total

                    ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "SI" Then
                        ' With PagoVigencia "SI" only vacations are taken off; absences are not
                        ' subtracted.
                        .Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total

                        lDiastBase = .Item("DNOM").Total

                        ' lDiasIncap and lDiasFaltas are still zero on this path, so this just
                        ' adds SEPD.Total. For example, 15 worked days, 2 vacation days and SEPD 2
                        ' give 15.
                        .Item("DNOM").Total = lDiastBase - (lDiasIncap + lDiasFaltas) + .Item("SEPD").Total

                    Else

                        ' For any PagoVigencia other than "SI", SEPD.Total is added to the worked
                        ' days before vacations and paid permissions are removed. SEPD comes from
                        ' c_SEPD_SeptimoDia, which itself reads DNOM, so the value used is
                        ' whatever that method last wrote.
                        lDiastBase = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                        lDiasIncap = .Item("DVAC").Total + .Item("DIASC").Total

                        lDiasFaltas = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total +
                                   .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        ' For example, 15 worked days, SEPD 0, DVAC 2 and DIASC 1 give 12.
                        .Item("DNOM").Total = lDiastBase - lDiasIncap

                        ' Clamped here, before absences are subtracted, and again at the end.
                        If .Item("DNOM").Total < 0 Then
                            .Item("DNOM").Total = 0
                        End If

                        ' Copies each absence Total into its Cap1, replacing any hand-entered
                        ' Cap1, so the Cap1 and Total sums of DAUS below agree.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total

                        ' DAUS here covers eight concepts, more than the five used by
                        ' c_DAUS_DiasDeAusentismos.
                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 +
                                .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1

                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total +
                                  .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total +
                                .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        ' Absences come off last: continuing the example, 3 absence days turn 12
                        ' into 9.
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total

                    End If

                    ' This final clamp applies to every branch, including captured values and
                    ' values copied from DVIG.
                    If .Item("DNOM").Total < 0 Then
                        .Item("DNOM").Total = 0
                    End If

                End With
            End With

        Catch ex As Exception
            ' The worker key is included in the message so the failing worker can be found.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the Totals of the "P"-type concepts listed in the ConceptosPrevisionSocial parameter
    ''' onto concept 49. It then sets EX49 from that sum and a limit equal to a daily base times the
    ''' paid days.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lsueldominimo, lsueldominimoMES As Double
            Dim lDias As Integer

            With mCONCEPTOS
                ' Paid days are DNOM plus DPEND. The sum is stored in an Integer, so a fractional
                ' value is rounded by VB's implicit conversion, with halves going to even.
                lDias = .Item("DNOM").Total + .Item("DPEND").Total

                ' AplicaUma "SI" on concept 49 selects the daily UMA as the base, and any other
                ' value selects SalarioMinimoDf. IIf evaluates both arguments either way.
                lsueldominimo = IIf(.Item("49").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' The limit is truncated, not rounded: a base of 100.5 over 15 days gives 1507.5,
                ' so the limit is 1507.
                lsueldominimoMES = Decimal.Truncate(lsueldominimo * lDias)

                Dim mBUSCAR As String
                ' Sums onto whatever 49.Total held on entry, without resetting it first.
                For Each _CLS_CONCEPTOc As CLS_CONCEPTO In mCONCEPTOS
                    ' The key is wrapped in commas for the whole-entry match. The list gets its
                    ' spaces removed and a comma prepended so that its first entry can match as
                    ' well.
                    mBUSCAR = "," & _CLS_CONCEPTOc.Clave.Trim & ","
                    ' The list is matched on the key between commas, so every entry, the last
                    ' one too, needs a trailing comma. A short key does not match inside a longer
                    ' one that ends the same way, e.g. "9," inside "49,". Only concepts whose
                    ' TipoConcepto is "P" are added.
                    If Not InStr("," & Replace(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosPrevisionSocial, " ", ""), mBUSCAR) = 0 And _CLS_CONCEPTOc.TipoConcepto.Trim = "P" Then
                        .Item("49").Total += _CLS_CONCEPTOc.Total
                    End If
                Next

            ' EX49 is the 49 total computed above, capped at the limit for the paid days.
            .Item("EX49").Total = IIf(.Item("49").Total > lsueldominimoMES, lsueldominimoMES, .Item("49").Total)
            End With


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a nonzero captured Cap1 or, when not captured, from the worker's
    ''' DiasVacaciones if that is above zero. A captured zero, or DiasVacaciones of zero or less,
    ''' leaves DVAC.Total unchanged, so an earlier count by c_DVAC_DiasDeVacaciones survives. The
    ''' last three parameters are not read.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ldias As Integer

                    If .Item("DVAC").Capturado Then
                        If (.Item("DVAC").Cap1 <> 0) Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else
                        ldias = mTRABAJADOR.DiasVacaciones
                        If ldias > 0 Then
                            .Item("DVAC").Total = ldias
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG as worked days minus DVAC, DIASC and DPXP unless DVIG was captured. It reads
    ''' those Totals and the five counted absences, so it must run after their methods;
    ''' c_DNOM_DiasDeNomina may then copy DVIG into DNOM.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lDiasIncap As Double = 0
        Dim lDiasFaltas As Double = 0

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DVIG").Capturado Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            lDiasIncap = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total

                            ' lDiasFaltas only feeds the check below; absences are not subtracted
                            ' from DVIG.
                            lDiasFaltas = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            ' For example, 15 worked days with DVAC 3, DIASC 0 and DPXP 1 give 11.
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - lDiasIncap

                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                ' For a period whose Categoria starts with "Q", counted absences
                                ' above the worked days reset DVIG to the full worked days, which
                                ' drops the vacation and permission deduction as well. With 15
                                ' worked days and 16 absence days, DVIG becomes 15.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And lDiasFaltas > mTRABAJADOR.DiasTrabajados Then
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados
                                End If
                            End If

                            ' Negative results, for example when vacations exceed worked days,
                            ' become 0.
                            If .Item("DVIG").Total < 0 Then
                                .Item("DVIG").Total = 0
                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD.Cap1 to DNOM/6 and SEPD.Total to DVIG/6, both zero for 7-day periods, then refills
    ''' DAUS.Total. c_DNOM_DiasDeNomina uses SEPD.Total while this reads DNOM, so the call order
    ''' between the two decides which earlier value each one sees.
    ''' </summary>
    Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lasist As Object

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            lasist = .Item("DNOM").Total / 6
                        Else
                            lasist = .Item("DVIG").Total / 6
                        End If

                        ' Cap1 and Total use different bases whatever PagoVigencia is. The
                        ' division is floating point: DNOM 12 gives Cap1 2, and DVIG 9 gives Total
                        ' 1.5.
                        .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                        .Item("SEPD").Total = .Item("DVIG").Total / 6

                        ' A period of exactly 7 days gets no seventh-day share.
                        If mPERIODO.Dias = 7 Then
                            .Item("SEPD").Cap1 = 0
                            .Item("SEPD").Total = 0
                        End If

                        ' Under "NO", DAUS.Total becomes the same eight-concept absence sum that
                        ' c_DNOM_DiasDeNomina uses. Otherwise it is set to 7. DAUS.Cap1 is not
                        ' touched.
                        If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total +
                                                            .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        Else
                            .Item("DAUS").Total = 7
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses DAUS.Cap1 as the Total when it is nonzero or captured, and the worker's DiasAusentismo
    ''' otherwise. Because c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina write DAUS.Cap1, a
    ''' nonzero sum from either of them is taken here like a capture.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

End Class
