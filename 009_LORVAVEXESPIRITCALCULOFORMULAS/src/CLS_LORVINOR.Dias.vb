' Computes a worker's day counts for payroll concepts: incapacity days, several kinds of absence,
' rest and vacation days, and finally the payable days. Each counting method picks a date window
' from the period, either the cut-off dates or the period dates depending on a gPARAMS02 setting.
' It moves the window's start to the worker's last movement date when that date falls inside the
' window, counts the worker's rows of one type letter in a shared table, and writes the count into
' the concept collection. c_DAUS and c_DNOM only combine totals already stored, so the methods
' that fill those concepts must run first for the same worker and collection. Each method returns
' Nothing; results travel only through the CLS_COLLECTION_CONCEPTOS argument, and errors are shown
' in a message box and not rethrown.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CLS_UTILERIAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO

#Region "DIAS QUE VIENEN DEL INVENTARIO"

    ''' <summary>
    ''' Sets DIASM to the number of type 'M' rows in gdtINCAPACIDADES for this worker inside the
    ''' period window, storing the count in both Cap1 and Total so later sums over either see the
    ''' same value.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DIASM_DiasIncapacidadMaternidad = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0


            ' Capturado marks a manually entered value, which takes precedence over the count:
            ' Total simply copies Cap1 and no rows are read.
            If oCONCEPTOS("DIASM").Capturado Then
                oCONCEPTOS("DIASM").Total = oCONCEPTOS("DIASM").Cap1
            Else
                ' Counting happens only when PagoVigencia is exactly "NO"; with any other value
                ' the concept keeps whatever it held before this call.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String, Lista_Incapacidades() As DataRow
                    Dim FechaActual, FechaFinal As Date


                    ' TipoCorteIncapacidades "A" selects the period's cut-off dates; any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaActual = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaActual = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If
                    'se cambio dia que lo aplica hasta el ultimo mov
                    If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                        ' When the last movement date lies inside the window, inclusive at both
                        ' ends, counting starts there instead; e.g. a window of 01/03 to 15/03
                        ' with a last movement on 10/03 counts only 10/03 to 15/03. A date outside
                        ' the window leaves the start unchanged.
                        FechaActual = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter keeps this worker's rows of type 'M' whose FECHA lies between the
                    ' two dates, both ends included, with the dates written as dd/MM/yyyy text and
                    ' the worker key trimmed.
                    Filtro = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(FechaActual, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='M')"
                    ' Select returns an empty array when nothing matches, so a worker with no
                    ' incapacities gets a count of zero rather than an error.
                    Lista_Incapacidades = gdtINCAPACIDADES.Select(Filtro)

                    valor = Lista_Incapacidades.Length
                    ' Workers whose ClaveTipoNomina is "1" are capped at 6: eight matching rows
                    ' give 6, four rows give 4.
                    If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                        valor = 6
                    End If
                    oCONCEPTOS("DIASM").Cap1 = valor
                    oCONCEPTOS("DIASM").Total = valor
                End If
            End If
        Catch ex As Exception
            ' Any exception is reported with the method name and swallowed, so the run continues
            ' with whatever DIASM held at that moment.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as c_DIASM_DiasIncapacidadMaternidad, applied to the DIAST concept and to type
    ''' 'T' rows of gdtINCAPACIDADES, with the same six-day cap for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DIAST_DiasIncapacidadRT = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0


            If oCONCEPTOS("DIAST").Capturado Then
                oCONCEPTOS("DIAST").Total = oCONCEPTOS("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String, Lista_Incapacidades() As DataRow
                    Dim FechaActual, FechaFinal As Date


                    ' Both incapacity counters read TipoCorteIncapacidades, so changing that
                    ' setting moves the window for DIASM and DIAST together.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaActual = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaActual = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If
                    'se cambio dia que lo aplica hasta el ultimo mov
                    If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                        FechaActual = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' Only the type letter differs from the DIASM filter; the date range and
                    ' worker key are built the same way.
                    Filtro = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(FechaActual, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='T')"
                    Lista_Incapacidades = gdtINCAPACIDADES.Select(Filtro)

                    valor = Lista_Incapacidades.Length
                    If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                        valor = 6
                    End If
                    oCONCEPTOS("DIAST").Cap1 = valor
                    ' c_DNOM_DiasDeNomina later copies this Total back into Cap1, so both stay
                    ' equal after the payable-day step.
                    oCONCEPTOS("DIAST").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

#End Region

#Region "DIAS SACADOS DEL TABLA DE ASENTISMOS"
    ''' <summary>
    ''' Counts type 'O' rows of gdtFALTAS, whose worker key column is cve146 and date column fha194,
    ''' into DIASO. It follows the DIASM pattern: a captured value wins, counting only when
    ''' PagoVigencia is "NO", a six-day cap for ClaveTipoNomina "1", and the count stored in both
    ''' Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DIASO_DiasPermisoSolidario = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0
            If oCONCEPTOS("DIASO").Capturado Then
                oCONCEPTOS("DIASO").Total = oCONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String, Lista_Faltas() As DataRow
                    Dim FechaActual, FechaFinal As Date


                    ' The absence counters use TipoCorteAusentismo rather than the incapacity
                    ' setting, so absences and incapacities can be counted over different windows.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaActual = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaActual = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If
                    'se cambio dia que lo aplica hasta el ultimo mov
                    If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                        FechaActual = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' Same range test as the incapacity filters, but on the absence table's own
                    ' column names.
                    Filtro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaActual, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                    Lista_Faltas = gdtFALTAS.Select(Filtro)

                    valor = Lista_Faltas.Length
                    If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                        ' The cap is applied before storing, so Cap1 and Total both hold the
                        ' capped number.
                        valor = 6
                    End If
                    oCONCEPTOS("DIASO").Cap1 = valor
                    ' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina both read this value, so
                    ' this method has to run before either of them.
                    oCONCEPTOS("DIASO").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same absence count as c_DIASO_DiasPermisoSolidario, applied to type 'P' rows and written to
    ''' DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DIASP_DiasPermisoSinSueldo = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0
            If oCONCEPTOS("DIASP").Capturado Then
                oCONCEPTOS("DIASP").Total = oCONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String, Lista_Faltas() As DataRow
                    Dim FechaActual, FechaFinal As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaActual = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaActual = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If
                    'se cambio dia que lo aplica hasta el ultimo mov
                    If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                        FechaActual = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' Only the type letter 'P' distinguishes these rows from the other gdtFALTAS
                    ' counts.
                    Filtro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaActual, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                    Lista_Faltas = gdtFALTAS.Select(Filtro)

                    valor = Lista_Faltas.Length
                    If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                        valor = 6
                    End If
                    oCONCEPTOS("DIASP").Cap1 = valor
                    ' DIASP is one of the five concepts summed into DAUS.
                    oCONCEPTOS("DIASP").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same absence count as c_DIASO_DiasPermisoSolidario, applied to type 'R' rows and written to
    ''' DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DIASR_DiasRetardo = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0
            If oCONCEPTOS("DIASR").Capturado Then
                oCONCEPTOS("DIASR").Total = oCONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String, Lista_Faltas() As DataRow
                    Dim FechaActual, FechaFinal As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaActual = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaActual = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If
                    'se cambio dia que lo aplica hasta el ultimo mov
                    If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                        FechaActual = oTRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaActual, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Lista_Faltas = gdtFALTAS.Select(Filtro)

                    valor = Lista_Faltas.Length
                    If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                        ' Ten matching rows for a ClaveTipoNomina "1" worker are stored as 6.
                        valor = 6
                    End If
                    oCONCEPTOS("DIASR").Cap1 = valor
                    oCONCEPTOS("DIASR").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same absence count as c_DIASO_DiasPermisoSolidario, applied to type 'S' rows and written to
    ''' DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DIASS_DiasSuspendido = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0
            If oCONCEPTOS("DIASS").Capturado Then
                oCONCEPTOS("DIASS").Total = oCONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String, Lista_Faltas() As DataRow
                    Dim FechaActual, FechaFinal As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaActual = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaActual = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If
                    'se cambio dia que lo aplica hasta el ultimo mov
                    If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                        FechaActual = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' The worker key is trimmed before it goes into the filter, so stored keys
                    ' must match the trimmed form.
                    Filtro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaActual, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                    Lista_Faltas = gdtFALTAS.Select(Filtro)

                    valor = Lista_Faltas.Length
                    If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And valor > 6 Then
                        valor = 6
                    End If
                    oCONCEPTOS("DIASS").Cap1 = valor
                    oCONCEPTOS("DIASS").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, Cap1 into Cap1 and Total into Total,
    ''' only when PagoVigencia is "NO". It counts nothing itself, so those five concepts must
    ''' already hold this worker's values; e.g. totals of 1, 0, 2, 1 and 0 give a DAUS total of 4.
    ''' There is no Capturado check, so a captured DAUS is overwritten.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DAUS_DiasDeAusentismos = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaActual, FechaFinal As Date


                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaActual = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaActual = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If
                'se cambio dia que lo aplica hasta el ultimo mov
                If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                    FechaActual = oTRABAJADOR.FechaUltimoMov
                End If

                oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 + oCONCEPTOS("DIASS").Cap1
                ' c_DNOM_DiasDeNomina later replaces this Total with a wider sum that also
                ' includes DINCAP, DIASM and DIAST.
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS SACADOS DEL TABLA DE AUSENTISMOS"
    ''' <summary>
    ''' Permisos con sueldo
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type 'C' rows of gdtAUSENTISMOSc (same cve146 and fha194 columns) and stores the
        ' count only in Total; unlike the gdtFALTAS counters there is no six-day cap and Cap1 is
        ' left as it was.
        c_DIASC_DiasPermisoConSueldo = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0
            If oCONCEPTOS("DIASC").Capturado Then
                oCONCEPTOS("DIASC").Total = oCONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String, Lista_Faltas() As DataRow
                    Dim FechaActual, FechaFinal As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaActual = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaActual = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If
                    'se cambio dia que lo aplica hasta el ultimo mov
                    If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                        FechaActual = oTRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaActual, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' This family reads gdtAUSENTISMOSc rather than gdtFALTAS, although the filter
                    ' has the same shape.
                    Lista_Faltas = gdtAUSENTISMOSc.Select(Filtro)

                    valor = Lista_Faltas.Length
                    ' c_DNOM_DiasDeNomina adds this Total to DVAC and subtracts the sum from the
                    ' payable days.
                    oCONCEPTOS("DIASC").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'D' rows of gdtAUSENTISMOSc into DDESC.Total under the same rules as
    ''' c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DDESC_DiasDeDescanso = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0
            If oCONCEPTOS("DDESC").Capturado Then
                oCONCEPTOS("DDESC").Total = oCONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String, Lista_Faltas() As DataRow
                    Dim FechaActual, FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaActual = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaActual = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If
                    'se cambio dia que lo aplica hasta el ultimo mov
                    If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                        FechaActual = oTRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaActual, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    Lista_Faltas = gdtAUSENTISMOSc.Select(Filtro)

                    valor = Lista_Faltas.Length
                    oCONCEPTOS("DDESC").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'X' rows of gdtAUSENTISMOSc into DIASX.Total under the same rules as
    ''' c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DIASX_DiasDescansoXVacaciones = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0
            If oCONCEPTOS("DIASX").Capturado Then
                oCONCEPTOS("DIASX").Total = oCONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro As String, Lista_Faltas() As DataRow
                    Dim FechaActual, FechaFinal As Date


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaActual = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaActual = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If
                    'se cambio dia que lo aplica hasta el ultimo mov
                    If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                        FechaActual = oTRABAJADOR.FechaUltimoMov
                    End If

                    Filtro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaActual, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    Lista_Faltas = gdtAUSENTISMOSc.Select(Filtro)

                    valor = Lista_Faltas.Length
                    oCONCEPTOS("DIASX").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'V' rows of gdtAUSENTISMOSc into DVAC.Total. It checks neither Capturado nor
    ''' PagoVigencia, so it recounts on every call, and its window follows TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        c_DVAC_DiasDeVacaciones = Nothing
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim valor As Integer = 0
            Dim Filtro As String, Lista_Faltas() As DataRow
            Dim FechaActual, FechaFinal As Date


            ' "A" selects the cut-off dates, as the other TipoCorte settings do; any other value
            ' uses the period dates.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaActual = oPERIODO.FechaCorteInicial
                FechaFinal = oPERIODO.FechaCorteFinal
            Else
                FechaActual = oPERIODO.FechaInicial
                FechaFinal = oPERIODO.FechaFinal
            End If
            'se cambio dia que lo aplica hasta el ultimo mov
            If DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaActual) >= 0 And DateTime.Compare(oTRABAJADOR.FechaUltimoMov, FechaFinal) <= 0 Then
                FechaActual = oTRABAJADOR.FechaUltimoMov
            End If

            Filtro = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaActual, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='V')"
            Lista_Faltas = gdtAUSENTISMOSc.Select(Filtro)

            valor = Lista_Faltas.Length
            ' c_DNOM_DiasDeNomina subtracts this Total in both of its branches, so this method
            ' must run before it.
            oCONCEPTOS("DVAC").Total = valor

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

#End Region

#Region "DIAS MATEMATICOS"
    ''' <summary>
    ''' Derives the payable days DNOM. In the non-vigencia case it also copies incapacity and
    ''' absence Totals into Cap1, rebuilds DAUS and sets DVIG. A captured DNOM is copied to both
    ''' DNOM and DVIG. Otherwise the method reads DVAC, DIASC, SEPD, DVIG and the incapacity and
    ''' absence totals, so the methods that fill them must already have run. Unlike the other
    ''' methods here, it is not Overridable.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim valor_vacaciones As Double = 0
        Dim valor_incapacidades As Double = 0
        Dim valor_dnom As Double = 0

        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("DNOM").Capturado Then
                oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Cap1
                ' With a captured DNOM, DVIG is set to the same value whatever PagoVigencia holds.
                oCONCEPTOS("DVIG").Total = oCONCEPTOS("DNOM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    oCONCEPTOS("DNOM").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS("DVAC").Total
                    valor_dnom = oCONCEPTOS("DNOM").Total
                    ' valor_vacaciones and valor_incapacidades are still zero here, so the result
                    ' is DiasTrabajados minus DVAC plus SEPD; e.g. 15 worked days, 2 vacation days
                    ' and 1 SEPD give 14.
                    oCONCEPTOS("DNOM").Total = valor_dnom - (valor_vacaciones + valor_incapacidades) + oCONCEPTOS("SEPD").Total

                Else
                    ' DVIG is read before it is reassigned further down, so the test uses the
                    ' value it held on entry. For ClaveTipoNomina "1" with DVIG above 6, the base
                    ' is 6 plus SEPD rather than DiasTrabajados plus SEPD.
                    If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And oCONCEPTOS("DVIG").Total > 6 Then
                        valor_dnom = 6 + oCONCEPTOS("SEPD").Total
                    Else
                        valor_dnom = oTRABAJADOR.DiasTrabajados + oCONCEPTOS("SEPD").Total
                    End If

                    'calcula dnom
                    valor_vacaciones = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total
                    valor_incapacidades = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                    ' Only vacation-type days (DVAC plus DIASC) are subtracted; e.g. a base of 7
                    ' with DVAC 1 and DIASC 1 gives 5.
                    oCONCEPTOS("DNOM").Total = valor_dnom - valor_vacaciones
                    ' The six-day cap is applied again after the subtraction. Negative results are
                    ' then raised to 0, so a base of 3 with 5 vacation days gives 0.
                    If oTRABAJADOR.ClaveTipoNomina.Trim() = "1" And oCONCEPTOS("DNOM").Total > 6 Then
                        oCONCEPTOS("DNOM").Total = 6
                    End If
                    If oCONCEPTOS("DNOM").Total < 0 Then
                        oCONCEPTOS("DNOM").Total = 0
                    End If

                    ' After these copies, Cap1 and Total agree for the eight incapacity and
                    ' absence concepts.
                    oCONCEPTOS("DIASF").Cap1 = oCONCEPTOS("DIASF").Total
                    oCONCEPTOS("DINCAP").Cap1 = oCONCEPTOS("DINCAP").Total
                    oCONCEPTOS("DIASM").Cap1 = oCONCEPTOS("DIASM").Total
                    oCONCEPTOS("DIAST").Cap1 = oCONCEPTOS("DIAST").Total
                    oCONCEPTOS("DIASO").Cap1 = oCONCEPTOS("DIASO").Total
                    oCONCEPTOS("DIASP").Cap1 = oCONCEPTOS("DIASP").Total
                    oCONCEPTOS("DIASR").Cap1 = oCONCEPTOS("DIASR").Total
                    oCONCEPTOS("DIASS").Cap1 = oCONCEPTOS("DIASS").Total

                    ' DAUS is rebuilt the same way as in c_DAUS_DiasDeAusentismos, so it reflects
                    ' the current Totals even if that method ran earlier.
                    oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 + oCONCEPTOS("DIASS").Cap1
                    oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total

                    ' The outer test only excluded "SI", so a PagoVigencia value other than "SI"
                    ' or "NO" reaches this point and leaves DVIG unchanged.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        oCONCEPTOS("DVIG").Total = oCONCEPTOS("DNOM").Total
                    End If

                    ' This wider sum also includes DINCAP, DIASM and DIAST and is the DAUS Total
                    ' left when the method returns, while DAUS Cap1 keeps the five-concept sum.
                    oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                End If
                ' This clamp also covers the SI branch, which has no earlier floor; e.g. 2 worked
                ' days with 3 vacation days and no SEPD give 0 instead of -1.
                If oCONCEPTOS("DNOM").Total < 0 Then
                    oCONCEPTOS("DNOM").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The worker key is added to the message to identify the failing worker; the exception
            ' is not rethrown.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region
End Class
