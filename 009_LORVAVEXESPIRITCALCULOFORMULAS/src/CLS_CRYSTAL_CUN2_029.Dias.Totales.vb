' Computes a worker's day-count concepts for one payroll period (incapacity, absences by type,
' paid leave, rest days, vacations). It then derives payroll days (DNOM) from them and caps the
' social-welfare exemption (EX49). Every method reads and writes entries of the concept collection
' by key and returns no value of its own. Most counting methods follow one pattern: a captured
' concept keeps its manually entered Cap1; otherwise a date window is picked from gPARAMS02 cutoff
' flags, and the matching rows of a global DataTable are counted. Call order matters: c_DAUS and
' c_DNOM read Totals written by the counting methods, and c_49 reads DNOM's Total, so those must
' run later.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_PRESTACIONES

#End Region

Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_CUN2_029 : Implements I_FORMULARIO

    ''' <summary>
    ''' Counts occupational-incapacity days (classification 'T') for DIAST. It uses the incapacity
    ''' cutoff flag, while the absence counters below use the absence flag. Declared without a
    ''' return type and with no Return, so the call yields Nothing and the result lives only in the
    ''' collection.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DiasIncapacidad As Integer = 0
            ' A captured concept wins: its entered Cap1 becomes the Total and no table lookup is
            ' done.
            If CONCEPTOS.Item("DIAST").Capturado Then
                CONCEPTOS.Item("DIAST").Total = CONCEPTOS.Item("DIAST").Cap1
            Else
                ' Only when PagoVigencia is "NO" is anything computed; with any other value an
                ' uncaptured DIAST keeps whatever Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FIni, FFin As DateTime
                    Dim Filtro As String
                    ' "A" selects the period's cutoff dates; any other value uses the period's own
                    ' start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FIni = P.FechaCorteInicial
                        FFin = P.FechaCorteFinal
                    Else
                        FIni = P.FechaInicial
                        FFin = P.FechaFinal
                    End If
                    ' A last movement date inside the window moves the start forward, so only days
                    ' from that movement on are counted; e.g. window 1st–15th with last movement
                    ' on the 10th gives 10th–15th. A date outside the window leaves it unchanged.
                    If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov
                    ' Builds a DataTable.Select expression with both ends inclusive and the dates
                    ' written as dd/MM/yyyy string literals. The worker key is trimmed before it
                    ' is embedded in the quoted literal.
                    Filtro = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    ' Each matching row counts as one day, so two rows for the same date count as
                    ' two days. No match gives zero.
                    DiasIncapacidad = gdtINCAPACIDADES.Select(Filtro).Length
                    ' Periods whose category starts with "S" cap the count at 6; e.g. 8 matching
                    ' rows give 6.
                    If Mid$(P.Categoria, 1, 1) = "S" And DiasIncapacidad > 6 Then DiasIncapacidad = 6
                    ' The cap of 15 applies only when all three hold: category starting with "Q",
                    ' worker factor "C" and PagoConfianza set. VB's And evaluates every operand
                    ' even when an earlier one is false.
                    If Mid$(P.Categoria, 1, 1) = "Q" And T.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And DiasIncapacidad > 15 Then DiasIncapacidad = 15
                    ' Cap1 is set as well as Total, so the sums in c_DAUS and c_DNOM see the same
                    ' computed value in both fields.
                    CONCEPTOS.Item("DIAST").Cap1 = DiasIncapacidad
                    CONCEPTOS.Item("DIAST").Total = DiasIncapacidad
                End If
            End If
        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed. The concept keeps whatever
            ' was written before the failure, and the calling code continues.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'O' in gdtFALTAS for DIASO. It uses the same capture, window and
    ''' movement rules as DIAST, but with the absence cutoff flag and this table's cve146/fha194
    ''' columns.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DiasO As Integer = 0
            If CONCEPTOS.Item("DIASO").Capturado Then
                CONCEPTOS.Item("DIASO").Total = CONCEPTOS.Item("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FIni, FFin As DateTime
                    Dim Filtro As String

                    ' All absence-type counters share TipoCorteAusentismo, so one setting moves
                    ' the window for every one of them together.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FIni = P.FechaCorteInicial
                        FFin = P.FechaCorteFinal
                    Else
                        FIni = P.FechaInicial
                        FFin = P.FechaFinal
                    End If
                    If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov

                    Filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='O')"
                    DiasO = gdtFALTAS.Select(Filtro).Length
                    ' Payroll type "1" caps the count at 6; other payroll types are not capped.
                    If T.ClaveTipoNomina.Trim = "1" And DiasO > 6 Then DiasO = 6
                    CONCEPTOS.Item("DIASO").Cap1 = DiasO
                    CONCEPTOS.Item("DIASO").Total = DiasO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same counting as DIASO, but for rows of type 'P', stored in DIASP with the same cap of 6 for
    ''' payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DiasP As Integer = 0
            If CONCEPTOS.Item("DIASP").Capturado Then
                CONCEPTOS.Item("DIASP").Total = CONCEPTOS.Item("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FIni, FFin As DateTime
                    Dim Filtro As String

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FIni = P.FechaCorteInicial
                        FFin = P.FechaCorteFinal
                    Else
                        FIni = P.FechaInicial
                        FFin = P.FechaFinal
                    End If
                    If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov

                    Filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='P')"
                    DiasP = gdtFALTAS.Select(Filtro).Length
                    If T.ClaveTipoNomina.Trim = "1" And DiasP > 6 Then DiasP = 6
                    CONCEPTOS.Item("DIASP").Cap1 = DiasP
                    CONCEPTOS.Item("DIASP").Total = DiasP
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same counting as DIASO, but for rows of type 'R', stored in DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DiasR As Integer = 0
            If CONCEPTOS.Item("DIASR").Capturado Then
                CONCEPTOS.Item("DIASR").Total = CONCEPTOS.Item("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FIni, FFin As DateTime
                    Dim Filtro As String

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FIni = P.FechaCorteInicial
                        FFin = P.FechaCorteFinal
                    Else
                        FIni = P.FechaInicial
                        FFin = P.FechaFinal
                    End If
                    If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov

                    Filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='R')"
                    DiasR = gdtFALTAS.Select(Filtro).Length
                    If T.ClaveTipoNomina.Trim = "1" And DiasR > 6 Then DiasR = 6
                    CONCEPTOS.Item("DIASR").Cap1 = DiasR
                    CONCEPTOS.Item("DIASR").Total = DiasR
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same counting as DIASO, but for rows of type 'S', stored in DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DiasS As Integer = 0
            If CONCEPTOS.Item("DIASS").Capturado Then
                CONCEPTOS.Item("DIASS").Total = CONCEPTOS.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FIni, FFin As DateTime
                    Dim Filtro As String

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FIni = P.FechaCorteInicial
                        FFin = P.FechaCorteFinal
                    Else
                        FIni = P.FechaInicial
                        FFin = P.FechaFinal
                    End If
                    If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov

                    Filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='S')"
                    DiasS = gdtFALTAS.Select(Filtro).Length
                    If T.ClaveTipoNomina.Trim = "1" And DiasS > 6 Then DiasS = 6
                    CONCEPTOS.Item("DIASS").Cap1 = DiasS
                    CONCEPTOS.Item("DIASS").Total = DiasS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums five absence concepts into DAUS. It has no capture check, so whenever PagoVigencia is
    ''' "NO" it overwrites both DAUS fields. DIASF, DIASO, DIASP, DIASR and DIASS must already be
    ''' filled, or their earlier values are summed.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FIni, FFin As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FIni = P.FechaCorteInicial
                    FFin = P.FechaCorteFinal
                Else
                    FIni = P.FechaInicial
                    FFin = P.FechaFinal
                End If
                If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov
                ' Cap1 and Total are summed separately; they agree only where each source set both
                ' fields alike. DIASF is not computed by any method here.
                CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'C' rows in gdtAUSENTISMOSc for DIASC, with no cap. Only Total is written, so an
    ''' uncaptured DIASC keeps its previous Cap1. c_DNOM counts this concept as paid leave, not as
    ''' an absence.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DiasC As Integer = 0
            If CONCEPTOS.Item("DIASC").Capturado Then
                CONCEPTOS.Item("DIASC").Total = CONCEPTOS.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FIni, FFin As DateTime
                    Dim Filtro As String

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FIni = P.FechaCorteInicial
                        FFin = P.FechaCorteFinal
                    Else
                        FIni = P.FechaInicial
                        FFin = P.FechaFinal
                    End If
                    If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov

                    Filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='C')"
                    DiasC = gdtAUSENTISMOSc.Select(Filtro).Length
                    CONCEPTOS.Item("DIASC").Total = DiasC
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'D' rows in gdtAUSENTISMOSc for DDESC, with no cap. As with DIASC, only Total is
    ''' updated.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DiasD As Integer = 0
            If CONCEPTOS.Item("DDESC").Capturado Then
                CONCEPTOS.Item("DDESC").Total = CONCEPTOS.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FIni, FFin As DateTime
                    Dim Filtro As String
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FIni = P.FechaCorteInicial
                        FFin = P.FechaCorteFinal
                    Else
                        FIni = P.FechaInicial
                        FFin = P.FechaFinal
                    End If
                    If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov
                    Filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='D')"
                    DiasD = gdtAUSENTISMOSc.Select(Filtro).Length
                    CONCEPTOS.Item("DDESC").Total = DiasD
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'X' rows in gdtAUSENTISMOSc for DIASX, with no cap. Only Total is updated.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim DX As Integer = 0
            If CONCEPTOS.Item("DIASX").Capturado Then
                CONCEPTOS.Item("DIASX").Total = CONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FIni, FFin As DateTime
                    Dim Filtro As String
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FIni = P.FechaCorteInicial
                        FFin = P.FechaCorteFinal
                    Else
                        FIni = P.FechaInicial
                        FFin = P.FechaFinal
                    End If
                    If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov
                    Filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='X')"
                    DX = gdtAUSENTISMOSc.Select(Filtro).Length
                    CONCEPTOS.Item("DIASX").Total = DX
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation rows (absence key 'V') in gdtVACACIONES for DVAC. Unlike the others, it runs
    ''' whatever PagoVigencia holds, and its window comes from TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim V As Integer = 0
            If CONCEPTOS.Item("DVAC").Capturado Then
                CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
            Else
                ' The window and last-movement adjustment match the other counters, but the column
                ' names are those of the vacation table.
                Dim FIni, FFin As DateTime
                Dim Filtro As String
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FIni = P.FechaCorteInicial
                    FFin = P.FechaCorteFinal
                Else
                    FIni = P.FechaInicial
                    FFin = P.FechaFinal
                End If
                If T.FechaUltimoMov >= FIni And T.FechaUltimoMov <= FFin Then FIni = T.FechaUltimoMov
                Filtro = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                V = gdtVACACIONES.Select(Filtro).Length
                ' c_DIAS_DiasVacaciones also writes DVAC's Total, so whichever of the two runs
                ' later decides the value.
                CONCEPTOS.Item("DVAC").Total = V
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM). Precedence: a captured DNOM, then a captured DVIG, then the
    ''' PagoVigencia formula. Every outcome is floored at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasPagados As Double = 0#
        Dim DiasNoTrabajados As Double = 0#
        Dim DiasTrabajados As Double = 0#
        Try
            T = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ' A captured DNOM is copied into DVIG's Total too, so both concepts report the same
            ' days.
            If CONCEPTOS.Item("DNOM").Capturado Then
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Cap1
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Cap1
            Else
                ' When DVIG is captured, its Total, not its Cap1, is what DNOM takes.
                If CONCEPTOS.Item("DVIG").Capturado Then
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DVIG").Total
                Else
                    ' With PagoVigencia "SI", DiasPagados and DiasNoTrabajados are still zero. The
                    ' result is worked days minus vacation plus SEPD; e.g. 15 − 2 + 1 = 14.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        CONCEPTOS.Item("DNOM").Total = T.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                        DiasTrabajados = CONCEPTOS.Item("DNOM").Total
                        CONCEPTOS.Item("DNOM").Total = DiasTrabajados - (DiasPagados + DiasNoTrabajados) + CONCEPTOS.Item("SEPD").Total
                    Else
                        ' SEPD is added to worked days before anything is subtracted. Example: 15
                        ' worked, SEPD 0, DVAC 2, DIASC 1 gives 15 − 3 = 12.
                        DiasTrabajados = T.DiasTrabajados + CONCEPTOS.Item("SEPD").Total
                        DiasPagados = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total
                        DiasNoTrabajados = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                        CONCEPTOS.Item("DNOM").Total = DiasTrabajados - DiasPagados
                        ' The first floor stops paid leave alone from driving DNOM negative before
                        ' the absences are taken off.
                        If CONCEPTOS.Item("DNOM").Total < 0 Then CONCEPTOS.Item("DNOM").Total = 0
                        ' Copies each absence Total into its Cap1. After this, Cap1 and Total
                        ' agree for all eight absence concepts, whatever the counters or captures
                        ' left in them.
                        CONCEPTOS.Item("DIASF").Cap1 = CONCEPTOS.Item("DIASF").Total
                        CONCEPTOS.Item("DINCAP").Cap1 = CONCEPTOS.Item("DINCAP").Total
                        CONCEPTOS.Item("DIASM").Cap1 = CONCEPTOS.Item("DIASM").Total
                        CONCEPTOS.Item("DIAST").Cap1 = CONCEPTOS.Item("DIAST").Total
                        CONCEPTOS.Item("DIASO").Cap1 = CONCEPTOS.Item("DIASO").Total
                        CONCEPTOS.Item("DIASP").Cap1 = CONCEPTOS.Item("DIASP").Total
                        CONCEPTOS.Item("DIASR").Cap1 = CONCEPTOS.Item("DIASR").Total
                        CONCEPTOS.Item("DIASS").Cap1 = CONCEPTOS.Item("DIASS").Total
                        ' Recomputes DAUS over eight concepts, adding DINCAP and DIASM. This
                        ' overwrites what c_DAUS wrote with its five-concept sum.
                        CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DINCAP").Cap1 + CONCEPTOS.Item("DIASM").Cap1 + CONCEPTOS.Item("DIAST").Cap1 + CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                        CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                        CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                        ' Absences are subtracted after paid leave. In the example, DIASF 1 and
                        ' DIAST 2 give DAUS 3, so DNOM goes from 12 to 9.
                        CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Total - CONCEPTOS.Item("DAUS").Total
                    End If
                End If
                ' The final floor covers the DVIG path and the subtraction of absences; e.g. 5 − 7
                ' becomes 0.
                If CONCEPTOS.Item("DNOM").Total < 0 Then CONCEPTOS.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of every perception listed in ConceptosPrevisionSocial into concept 49, then
    ''' sets EX49 to that sum, up to the computed limit.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _Limite As Integer
        Dim C As CLS_CONCEPTO
        Dim _C As String
        Dim CP49 As Double
        Try
            CONCEPTOS = mCONCEPTOS
            ' The day limit is DNOM plus DPEND, stored in an Integer. VB's implicit conversion
            ' rounds halves to even, so 14.5 becomes 14 and 15.5 becomes 16.
            _Limite = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total
            ' The daily base is UMA when concept 49 has AplicaUma "SI", otherwise the minimum
            ' wage. It is multiplied by the day limit and the fraction is dropped; e.g. 100.5 × 15
            ' = 1507.5 becomes 1507.
            CP49 = Math.Truncate(CDec(CDbl(IIf(CONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * _Limite))
            ' The loop walks the same collection passed as mCONCEPTOS, adding each qualifying
            ' concept's Total.
            For Each C In mCONCEPTOS
                ' The trailing comma is part of the search key, so every key in the list, the last
                ' one included, must be followed by a comma. A leading comma is added to both the
                ' key and the list, so a key matches only a whole listed key; e.g. ",9," is not
                ' found inside ",49,".
                _C = "," & C.Clave.Trim & ","
                ' Spaces are stripped from the configured list, so "9, 49," matches like "9,49,".
                ' Only concepts whose type is "P" are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), _C) > 0 And C.TipoConcepto.Trim = "P" Then
                    ' Concept 49's Total is not reset first, so the sum builds on whatever it
                    ' already held, and calling this method twice adds everything twice.
                    CONCEPTOS.Item("49").Total += C.Total
                End If
            Next
            ' The exempt part is the smaller of the sum and the cap; e.g. a sum of 2000 with a cap
            ' of 1507 gives 1507, and a sum of 900 stays 900.
            CONCEPTOS.Item("EX49").Total = Math.Min(CONCEPTOS.Item("49").Total, CP49)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC's Total from the worker's vacation days. mPERIODO, mANUALES, mSALDOS and
    ''' mTIEMPoEXTRA are accepted but not read here.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("DVAC").Capturado Then
                ' A captured DVAC with Cap1 of zero leaves the existing Total untouched rather
                ' than zeroing it.
                If CONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                Dim DV As Integer = T.DiasVacaciones
                ' Zero or negative vacation days leave DVAC's Total as it was, so any count from
                ' c_DVAC_DiasDeVacaciones survives.
                If DV > 0 Then
                    CONCEPTOS.Item("DVAC").Total = DV
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
