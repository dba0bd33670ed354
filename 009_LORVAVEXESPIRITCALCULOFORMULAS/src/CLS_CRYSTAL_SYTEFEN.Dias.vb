' Turns recorded absence and incapacity rows into day counts for named concepts in a
' CLS_COLLECTION_CONCEPTOS, each function handling one concept key. Nearly every function follows
' the same path. If the concept is marked Capturado, its captured Cap1 is copied to Total.
' Otherwise, usually only when gPARAMS02.PagoVigencia is "NO", it picks a date window, builds a
' DataTable.Select filter for the worker's key and an absence code, counts the matching rows,
' applies caps, and writes Cap1 and/or Total. c_DAUS only sums five other concepts, so those must
' be filled first, and all results travel through the collection rather than through return
' values.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.DEFINICIONES
Imports LORVAVEX.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.TABLAS

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts paternity-type rows ("PP") in gdtAUSENTISMOSc for the worker and window and stores
    ''' the count in both Cap1 and Total. Unlike most functions here, it does not check
    ''' gPARAMS02.PagoVigencia, so it runs under any setting.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        ' A captured concept keeps the value entered in Cap1, and the table is not
                        ' queried at all. Total is overwritten so later sums see the captured
                        ' figure.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            ' TipoCorteAusentismo = "A" uses the period's cut-off dates instead of
                            ' its calendar dates. The same switch appears in every absence-based
                            ' function below, so both must change together to keep them
                            ' consistent.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            ' Moves the window start forward to the worker's last movement date
                            ' when that date falls inside the window, so rows dated before it are
                            ' not counted. Example: window 01/03 to 15/03 with FechaUltimoMov
                            ' 10/03 counts only 10/03 to 15/03. A movement date outside the window
                            ' leaves the start unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' The filter matches the trimmed worker key in cve146, an inclusive
                            ' fha194 range written as dd/MM/yyyy text, and the absence code. Any
                            ' change to the date format or column names must match how
                            ' gdtAUSENTISMOSc stores them.
                            wQry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' The figure is the number of matching rows. With no matches the
                            ' result is 0, and that 0 is still written below, replacing any
                            ' earlier value.
                            W = gdtAUSENTISMOSc.Select(wQry).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = W
                            mCONCEPTOS.Item("DPXP").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown to the user and not rethrown. The concept keeps whatever
            ' values it held before the failure, and the caller continues with the next
            ' calculation.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts incapacity rows of classification 'E' in gdtINCAPACIDADES, but only when PagoVigencia
    ''' is "NO". Under any other setting it writes nothing for an uncaptured concept, so DINCAP
    ''' keeps its prior Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            ' Incapacity functions use their own switch, TipoCorteIncapacidades,
                            ' rather than TipoCorteAusentismo. The two kinds of records can
                            ' therefore be cut to different windows.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' This table uses different column names (CLAVE_TRABAJADOR, FECHA)
                            ' from the absence tables. The filter also needs both tipo 'I' and a
                            ' classification letter, which is what separates the three incapacity
                            ' concepts.
                            wQry = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            W = gdtINCAPACIDADES.Select(wQry).Length
                            ' When the period category starts with "S", the count is capped at 6.
                            ' For example, 9 matching rows become 6. Counts of 6 or less pass
                            ' through unchanged.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And W > 6 Then
                                W = 6
                            End If
                            ' When the category starts with "Q", the worker's CategoriaFactor is
                            ' "C", and PagoConfianza is set, the count is capped at 15. For
                            ' example, 18 becomes 15. If any one of these conditions fails, no cap
                            ' applies at this step.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If W > 15 Then
                                    W = 15
                                End If
                            End If
                            ' Both Cap1 and Total receive the capped count, so a later sum over
                            ' either field sees the same number.
                            mCONCEPTOS.Item("DINCAP").Cap1 = W
                            mCONCEPTOS.Item("DINCAP").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message carries the function name, which is the only way to tell which concept
            ' failed, since the error is swallowed here.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same flow as c_DINCAP, but it counts classification 'M' rows from gdtINCAPACIDADES into
    ''' DIASM. It uses the same incapacity window switch and the same 6 and 15 caps.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Only the classification letter 'M' differs from the DINCAP and DIAST
                            ' filters. A row can only be counted under the concept matching its
                            ' letter.
                            wQry = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            W = gdtINCAPACIDADES.Select(wQry).Length
                            ' The caps are repeated in each incapacity function rather than
                            ' shared. Changing a limit means editing all three functions.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And W > 6 Then
                                W = 6
                            End If
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If W > 15 Then
                                    W = 15
                                End If
                            End If
                            mCONCEPTOS.Item("DIASM").Cap1 = W
                            mCONCEPTOS.Item("DIASM").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same flow as c_DINCAP, but it counts classification 'T' incapacity rows into DIAST, with the
    ''' identical window choice and caps.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Matches tipo 'I' with classification 'T'. Rows of other
                            ' classifications in the same table are left for the sibling
                            ' functions.
                            wQry = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            W = gdtINCAPACIDADES.Select(wQry).Length
                            ' Example for a category starting with "S": 4 rows stay 4, while 7
                            ' rows become 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And W > 6 Then
                                W = 6
                            End If
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If W > 15 Then
                                    W = 15
                                End If
                            End If
                            mCONCEPTOS.Item("DIAST").Cap1 = W
                            mCONCEPTOS.Item("DIAST").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts code 'O' rows from gdtFALTAS into DIASO, gated by PagoVigencia = "NO". Its result
    ''' feeds the DAUS sum, so it must run before c_DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            ' Absence-table functions take their window from TipoCorteAusentismo,
                            ' even though their rows come from gdtFALTAS rather than
                            ' gdtAUSENTISMOSc.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' gdtFALTAS is filtered with the same cve146 and fha194 columns as
                            ' gdtAUSENTISMOSc. Only the table and the absence code differ.
                            wQry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='O')"
                            W = gdtFALTAS.Select(wQry).Length
                            ' The cap here depends on the worker's trimmed ClaveTipoNomina being
                            ' "1", not on the period category. For such a worker, 8 rows become 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And W > 6 Then
                                W = 6
                            End If
                            ' Writing Cap1 as well as Total matters because c_DAUS adds up the
                            ' Cap1 values of this and the other absence concepts.
                            mCONCEPTOS.Item("DIASO").Cap1 = W
                            mCONCEPTOS.Item("DIASO").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts code 'P' rows from gdtFALTAS into DIASP under the same gate, window, and payroll-type
    ''' cap as DIASO. It also feeds the DAUS sum.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Only the code 'P' distinguishes this filter from DIASO, DIASR, and
                            ' DIASS. Each row is counted by exactly one of them, according to its
                            ' tipo.
                            wQry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='P')"
                            W = gdtFALTAS.Select(wQry).Length
                            ' Example: a worker with ClaveTipoNomina " 1 " trims to "1", so 10
                            ' rows are capped to 6. Any other payroll type keeps the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And W > 6 Then
                                W = 6
                            End If
                            mCONCEPTOS.Item("DIASP").Cap1 = W
                            mCONCEPTOS.Item("DIASP").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts code 'R' rows from gdtFALTAS into DIASR, capped at 6 for payroll type "1". Its Cap1
    ''' and Total are later added into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Each matching row adds one to the count, whatever else the row
                            ' contains, so duplicate rows for the same date count twice.
                            wQry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='R')"
                            W = gdtFALTAS.Select(wQry).Length
                            ' The cap only applies after counting, so the full number of rows is
                            ' never kept anywhere once it exceeds 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And W > 6 Then
                                W = 6
                            End If
                            mCONCEPTOS.Item("DIASR").Cap1 = W
                            mCONCEPTOS.Item("DIASR").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts code 'S' rows from gdtFALTAS into DIASS with the same gate and cap. It is the last of
    ''' the five concepts that c_DAUS adds up.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Code 'S' selects this concept's rows. The window bounds are
                            ' inclusive on both ends.
                            wQry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='S')"
                            W = gdtFALTAS.Select(wQry).Length
                            ' Example: a worker with payroll type "1" and 6 rows stays at 6. The
                            ' cap only changes counts above 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And W > 6 Then
                                W = 6
                            End If
                            mCONCEPTOS.Item("DIASS").Cap1 = W
                            mCONCEPTOS.Item("DIASS").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds DAUS as the sum of DIASF, DIASO, DIASP, DIASR, and DIASS instead of querying a table.
    ''' It must run after those concepts are set, or it adds stale values. It has no Capturado
    ''' branch, so a captured DAUS is overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' When PagoVigencia is anything other than "NO", DAUS is left exactly as
                        ' it was.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Cap1 is summed field by field. Example: DIASF 1, DIASO 0, DIASP 2,
                            ' DIASR 1, DIASS 0 gives 4. A captured component contributes whatever
                            ' its Cap1 holds.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' Total is summed separately from Cap1, so a component whose captured
                            ' Cap1 and Total differ makes DAUS.Cap1 and DAUS.Total differ as well.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts 'PE' rows from the worker's own absence table (GetAusentismos) rather than a shared
    ''' global table. It always uses the period's calendar dates and does not adjust the start to
    ''' FechaUltimoMov. It also ignores PagoVigencia and writes only Total.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim W As Integer = 0
                        ' A captured DPE copies Cap1 into Total, just as the other concepts do.
                        If mCONCEPTOS.Item("DPE").Capturado Then
                            mCONCEPTOS.Item("DPE").Total = mCONCEPTOS.Item("DPE").Cap1
                        Else
                            ' When GetAusentismos returns Nothing, the query is skipped and W
                            ' stays 0. Total is then still set to 0 below.
                            Dim dtpe As DataTable = mTRABAJADOR.GetAusentismos
                            If Not dtpe Is Nothing Then
                                Dim wQry As String
                                ' This filter uses #MM/dd/yyyy# date literals on fecha_ausentismo,
                                ' which is a different column and date syntax from the other
                                ' queries. It does not filter by worker key, because the table
                                ' already belongs to this worker.
                                wQry = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                                W = dtpe.Select(wQry).Length
                            End If
                            ' Only Total is written, so DPE.Cap1 keeps its previous contents after
                            ' an automatic calculation.
                            mCONCEPTOS.Item("DPE").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts code 'C' rows in gdtAUSENTISMOSc into DIASC, gated by PagoVigencia = "NO". No cap is
    ''' applied.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Same worker, date, and window rules as the other absence filters,
                            ' here matching code 'C'.
                            wQry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='C')"
                            W = gdtAUSENTISMOSc.Select(wQry).Length
                            ' Only Total is set here, unlike DIASO through DIASS. Cap1 keeps its
                            ' earlier value, which matters to anything that reads DIASC.Cap1.
                            mCONCEPTOS.Item("DIASC").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts code 'D' rows in gdtAUSENTISMOSc into DDESC, gated by PagoVigencia = "NO". No cap is
    ''' applied, and Cap1 is left untouched.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Code 'D' selects this concept's rows. The window start may already
                            ' have moved to FechaUltimoMov.
                            wQry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='D')"
                            W = gdtAUSENTISMOSc.Select(wQry).Length
                            ' An uncapped count is stored. Example: 3 matching rows in the window
                            ' give a DDESC Total of 3 regardless of payroll type or category.
                            mCONCEPTOS.Item("DDESC").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts code 'X' rows in gdtAUSENTISMOSc into DIASX under the same gate and window rules as
    ''' DDESC, with no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim wQry As String
                        Dim W As Integer = 0
                        If mCONCEPTOS.Item("DIASX").Capturado Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim wFechaIni As DateTime
                            Dim wFechafin As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                wFechaIni = mPERIODO.FechaCorteInicial
                                wFechafin = mPERIODO.FechaCorteFinal
                            Else
                                wFechaIni = mPERIODO.FechaInicial
                                wFechafin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= wFechaIni And mTRABAJADOR.FechaUltimoMov <= wFechafin Then wFechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Code 'X' is the only difference from the DIASC and DDESC filters on
                            ' the same table.
                            wQry = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(wFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(wFechafin, "dd/MM/yyyy") & "') and (tipo ='X')"
                            W = gdtAUSENTISMOSc.Select(wQry).Length
                            ' Like DIASC and DDESC, only Total is written, so Cap1 reflects only a
                            ' captured or earlier value.
                            mCONCEPTOS.Item("DIASX").Total = W
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' As everywhere in this class, the error ends this concept's calculation without
            ' stopping the caller.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try

    End Function
End Class
