' Computes day-count payroll concepts for one worker and one period, each method reading and
' writing one entry of the shared concept collection passed in. Each method follows the same path.
' If the concept is flagged as captured, its Total takes its Cap1. Otherwise, when the global
' parameter PagoVigencia is "NO", it picks a date window from the period, moves the start to the
' worker's FechaUltimoMov if that date falls inside, and counts matching rows in gdtFALTAS,
' gdtAUSENTISMOSc or gdtINCAPACIDADES. c_DAUS_DiasDeAusentismos adds up five of these concepts, so
' those five must run before it for the same worker and period.
Imports System.Windows.Forms

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rows of tipo 'F' in gdtFALTAS for this worker inside the window and stores the count
    ''' in "DIASF". The function sets no return value; callers read the result from CONCEPTOS.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            ' A captured concept keeps its manually entered Cap1 and no table is queried; Total is
            ' only synced to it.
            If CONCEPTOS.Item("DIASF").Capturado Then
                CONCEPTOS.Item("DIASF").Total = CONCEPTOS.Item("DIASF").Cap1
            Else
                ' When PagoVigencia is anything but "NO", neither Cap1 nor Total is written, so
                ' both keep whatever they held before this call.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value,
                    ' including an empty one, selects the ordinary period start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    ' The check is inclusive at both ends, and And evaluates both comparisons.
                    ' Example: with a window of 01/03 to 15/03, a FechaUltimoMov of 10/03 shrinks
                    ' the window to 10/03 to 15/03, so rows dated 01/03 to 09/03 are not counted.
                    ' A FechaUltimoMov of 20/02 or 16/03 leaves the window unchanged.
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    ' Builds a DataTable.Select filter expression. Doubling single quotes in the
                    ' trimmed worker key stops a quote inside the key from ending the string
                    ' literal early. Both dates go into the expression as quoted dd/MM/yyyy text.
                    mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(fha194>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "fha194<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='F')"
                    ' Select returns the matching rows, and their number becomes the day count.
                    ' Two rows with the same date therefore count as two, and no match gives 0.
                    cap = gdtFALTAS.Select(mFILTRO).Length
                    ' For payroll type "1", compared after trimming, the count is capped at 6. For
                    ' example, 8 matching rows give 6 and 5 rows stay 5. Other payroll types are
                    ' not capped.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And cap > 6 Then cap = 6
                    ' Writing Cap1 as well as Total lets c_DAUS_DiasDeAusentismos sum Cap1 values
                    ' that reflect this computed count.
                    CONCEPTOS.Item("DIASF").Cap1 = cap
                    CONCEPTOS.Item("DIASF").Total = cap 'CAPTURA = CALCULO
                End If
            End If
        Catch ex As Exception
            ' The error is only shown in a message box. The method then returns normally, so the
            ' calculation continues with whatever values the concept already held.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'PP' in gdtAUSENTISMOSc for the worker and stores the count in "DPXP".
    ''' This method has no PagoVigencia check, so it queries the table whenever the concept is not
    ''' captured. It also applies no cap for any payroll type.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DPXP").Capturado Then
                CONCEPTOS.Item("DPXP").Total = CONCEPTOS.Item("DPXP").Cap1
            Else
                Dim mFILTRO As String
                Dim fInicial As Date
                Dim fFinal As Date
                ' Uses the same absence cut-off setting and the same FechaUltimoMov narrowing as
                ' the other absence concepts.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fInicial = PERIODO.FechaCorteInicial
                    fFinal = PERIODO.FechaCorteFinal
                Else
                    fInicial = PERIODO.FechaInicial
                    fFinal = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                ' Same filter shape as DIASF, with tipo 'PP'. The cve146 and fha194 column names
                ' must match the columns of gdtAUSENTISMOSc, or Select throws and the catch below
                ' reports it.
                mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                   "(fha194>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                   "fha194<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                   "(tipo ='PP')"
                ' The raw row count is kept, so 9 matching rows store 9 for every payroll type.
                cap = gdtAUSENTISMOSc.Select(mFILTRO).Length
                CONCEPTOS.Item("DPXP").Cap1 = cap
                CONCEPTOS.Item("DPXP").Total = cap 'CAPTURA = CALCULO
            End If
        Catch ex As Exception
            ' Same reporting as the other methods: the message names the method and execution
            ' continues.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'I' in gdtINCAPACIDADES and stores the count in "DINCAP". This table is
    ''' filtered on the CLAVE_TRABAJADOR and FECHA columns instead of cve146 and fha194.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DINCAP").Capturado Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    ' The window comes from TipoCorteIncapacidades, a setting separate from
                    ' TipoCorteAusentismo. Incapacity and absence concepts can therefore count
                    ' over different date ranges within the same period.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    ' Same quoting and date formatting as the absence filters, applied to the
                    ' incapacity table's column names.
                    mFILTRO = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(FECHA>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "FECHA<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='I')"
                    cap = gdtINCAPACIDADES.Select(mFILTRO).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And cap >= 6 Then cap = 7
                    CONCEPTOS.Item("DINCAP").Cap1 = cap
                    CONCEPTOS.Item("DINCAP").Total = cap 'CAPTURA = CALCULO
                End If
            End If
        Catch ex As Exception
            ' Reports the failure and leaves "DINCAP" as it was if the error came before the
            ' assignments.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'M' in gdtINCAPACIDADES into "DIASM". It uses the incapacity cut-off
    ''' setting and the same 6-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DIASM").Capturado Then
                CONCEPTOS.Item("DIASM").Total = CONCEPTOS.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    ' Setting "A" takes the period cut-off dates; any other value takes the period
                    ' dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    ' Same filter as DINCAP with tipo 'M'. Only rows of this tipo in the worker's
                    ' window are counted.
                    mFILTRO = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(FECHA>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "FECHA<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='M')"
                    cap = gdtINCAPACIDADES.Select(mFILTRO).Length
                    ' For example, 10 maternity rows for a payroll type "1" worker store 6, while
                    ' a worker of another payroll type stores 10.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And cap > 6 Then cap = 6
                    CONCEPTOS.Item("DIASM").Cap1 = cap
                    CONCEPTOS.Item("DIASM").Total = cap 'CAPTURA = CALCULO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'T' in gdtINCAPACIDADES into "DIAST". It follows the same window,
    ''' narrowing and cap rules as DIASM.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DIAST").Capturado Then
                CONCEPTOS.Item("DIAST").Total = CONCEPTOS.Item("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    ' Narrowing only moves the start forward; the end of the window is never
                    ' changed.
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    mFILTRO = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(FECHA>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "FECHA<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='T')"
                    ' The count can be 0 when no rows match, and 0 is then written to both Cap1
                    ' and Total.
                    cap = gdtINCAPACIDADES.Select(mFILTRO).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And cap > 6 Then cap = 6
                    CONCEPTOS.Item("DIAST").Cap1 = cap
                    CONCEPTOS.Item("DIAST").Total = cap 'CAPTURA = CALCULO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'O' in gdtFALTAS into "DIASO". This is one of the five concepts summed
    ''' by c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DIASO").Capturado Then
                CONCEPTOS.Item("DIASO").Total = CONCEPTOS.Item("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    ' Same inclusive narrowing to FechaUltimoMov as the other absence concepts.
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(fha194>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "fha194<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='O')"
                    cap = gdtFALTAS.Select(mFILTRO).Length
                    ' The cap applies before storing, so the value summed later is already capped.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And cap > 6 Then cap = 6
                    CONCEPTOS.Item("DIASO").Cap1 = cap
                    CONCEPTOS.Item("DIASO").Total = cap 'CAPTURA = CALCULO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'P' in gdtFALTAS into "DIASP". It is also summed by
    ''' c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DIASP").Capturado Then
                CONCEPTOS.Item("DIASP").Total = CONCEPTOS.Item("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    ' A FechaUltimoMov equal to the window's last day leaves a one-day window, so
                    ' at most the rows of that single date are counted.
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(fha194>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "fha194<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='P')"
                    cap = gdtFALTAS.Select(mFILTRO).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And cap > 6 Then cap = 6
                    CONCEPTOS.Item("DIASP").Cap1 = cap
                    ' Both Cap1 and Total hold the same capped count after this line.
                    CONCEPTOS.Item("DIASP").Total = cap
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'R' in gdtFALTAS into "DIASR". It is also summed by
    ''' c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DIASR").Capturado Then
                CONCEPTOS.Item("DIASR").Total = CONCEPTOS.Item("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(fha194>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "fha194<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='R')"
                    cap = gdtFALTAS.Select(mFILTRO).Length
                    ' For example, 7 matching rows for payroll type "1" give 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And cap > 6 Then cap = 6
                    CONCEPTOS.Item("DIASR").Cap1 = cap
                    CONCEPTOS.Item("DIASR").Total = cap 'CAPTURA = CALCULO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'S' in gdtFALTAS into "DIASS". This is the last of the five concepts
    ''' summed by c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DIASS").Capturado Then
                CONCEPTOS.Item("DIASS").Total = CONCEPTOS.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(fha194>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "fha194<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='S')"
                    ' Uses gdtFALTAS like DIASF, DIASO, DIASP and DIASR, so the five summed
                    ' concepts all come from one table.
                    cap = gdtFALTAS.Select(mFILTRO).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And cap > 6 Then cap = 6
                    CONCEPTOS.Item("DIASS").Cap1 = cap
                    CONCEPTOS.Item("DIASS").Total = cap 'CAPTURA = CALCULO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Totals five absence concepts into "DAUS". It does not check whether DAUS itself is captured,
    ''' so when PagoVigencia is "NO" any value already in DAUS is overwritten.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim fInicial As Date
                Dim fFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fInicial = PERIODO.FechaCorteInicial
                    fFinal = PERIODO.FechaCorteFinal
                Else
                    fInicial = PERIODO.FechaInicial
                    fFinal = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                ' Sums the stored values rather than querying again, so DIASF, DIASO, DIASP, DIASR
                ' and DIASS must already be set for this worker. Example: 2 + 0 + 1 + 3 + 0 gives
                ' 6. The sum is not capped, so for payroll type "1" the computed parts alone can
                ' reach 30.
                CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                ' Total is summed separately from Cap1. Any of the five whose Total differs from
                ' its Cap1 makes the two DAUS figures differ too.
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'C' in gdtAUSENTISMOSc into "DIASC". This method applies no cap for any
    ''' payroll type.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DIASC").Capturado Then
                CONCEPTOS.Item("DIASC").Total = CONCEPTOS.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(fha194>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "fha194<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='C')"
                    cap = gdtAUSENTISMOSc.Select(mFILTRO).Length
                    ' Only Total is written. Cap1 keeps its previous value, unlike the methods
                    ' that copy the count into both.
                    CONCEPTOS.Item("DIASC").Total = cap
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'D' in gdtAUSENTISMOSc into "DDESC" Total only. It applies no
    ''' payroll-type cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DDESC").Capturado Then
                CONCEPTOS.Item("DDESC").Total = CONCEPTOS.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    ' Same filter shape with tipo 'D'. The worker key is trimmed before quoting,
                    ' so stored keys must match without surrounding spaces.
                    mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(fha194>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "fha194<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='D')"
                    cap = gdtAUSENTISMOSc.Select(mFILTRO).Length
                    ' Cap1 is left untouched, so a captured Cap1 from an earlier run stays in
                    ' place.
                    CONCEPTOS.Item("DDESC").Total = cap
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'X' in gdtAUSENTISMOSc into "DIASX" Total only. It uses the same absence
    ''' window and narrowing as DDESC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cap As Integer = 0
            If CONCEPTOS.Item("DIASX").Capturado Then
                CONCEPTOS.Item("DIASX").Total = CONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFILTRO As String
                    Dim fInicial As Date
                    Dim fFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fInicial = PERIODO.FechaCorteInicial
                        fFinal = PERIODO.FechaCorteFinal
                    Else
                        fInicial = PERIODO.FechaInicial
                        fFinal = PERIODO.FechaFinal
                    End If
                    ' For example, a window of 01/03 to 15/03 with a FechaUltimoMov of 15/03
                    ' counts only rows dated 15/03.
                    If TRABAJADOR.FechaUltimoMov >= fInicial And TRABAJADOR.FechaUltimoMov <= fFinal Then fInicial = TRABAJADOR.FechaUltimoMov
                    mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim.Replace("'", "''") + "') and " & _
                       "(fha194>='" + Format(fInicial, "dd/MM/yyyy") + "' and " & _
                       "fha194<='" + Format(fFinal, "dd/MM/yyyy") + "') and " & _
                       "(tipo ='X')"
                    cap = gdtAUSENTISMOSc.Select(mFILTRO).Length
                    ' The uncapped count goes into Total, and Cap1 stays as it was.
                    CONCEPTOS.Item("DIASX").Total = cap
                End If
            End If
        Catch ex As Exception
            ' Reports the error and lets the calculation continue with the previous value of
            ' "DIASX".
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try
    End Function

End Class
