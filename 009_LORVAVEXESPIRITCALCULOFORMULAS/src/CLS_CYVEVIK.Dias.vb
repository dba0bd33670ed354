' Computes day counts for absence and disability concepts for one worker and one payroll period by
' counting matching rows in shared tables, and stores each count in the concept collection as Cap1
' and Total. Most counters first keep a manually captured value, then count only when
' gPARAMS02.PagoVigencia is "NO". To count, they choose a window from either the period's cut
' dates or its calendar dates, and move the window's start to the worker's last movement date when
' that date falls inside it. c_DAUS_DiasDeAusentismos adds up five of the other results, so those
' five must run before it. Results are passed back only through the concept objects, because the
' functions return no value.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.CALCULO.CLS_TRABAJADOR
Imports LORVAVEX.ZALBENO.CALCULO.CLS_PERIODO
Imports LORVAVEX.ZALBENO.CALCULO.MOD_TABLAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rows of type 'F' in gdtFALTAS for the worker within the period window and writes the
    ''' count to DIASF. The concept is the output; the function's own return value is empty.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasF As Integer = 0

            ' A captured concept copies its manual Cap1 into Total and skips the count. An
            ' uncaptured concept is left untouched when PagoVigencia is anything other than "NO".
            If CONCEPTOS.Item("DIASF").Capturado Then
                CONCEPTOS.Item("DIASF").Total = CONCEPTOS.Item("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim xF1 As Date
                Dim xF2 As Date
                ' When TipoCorteAusentismo is "A", the window uses the period's cut dates instead
                ' of its calendar dates. Every absence counter in this class repeats this choice.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If

                ' When the worker's last movement falls inside the window, counting starts on that
                ' date, so earlier rows are excluded. Example: a window of 01/03–15/03 with a last
                ' movement on 10/03 becomes 10/03–15/03, while a movement on 20/02 leaves the
                ' window unchanged. VB's And does not short-circuit, so both comparisons are
                ' always evaluated.
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If

                ' The filter matches the trimmed worker key, an inclusive date range whose bounds
                ' are quoted dd/MM/yyyy text, and the single type letter.
                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(xF1, "dd/MM/yyyy") & "' and fha194<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='F')"
                ' Each matching row counts as one day, so two rows with the same date count as two
                ' days.
                DiasF = gdtFALTAS.Select(mFILTRO).Length
                ' Payroll type "1" caps the count at 6: nine matching rows become 6, and four rows
                ' stay 4.
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DiasF > 6 Then DiasF = 6
                ' Both Cap1 and Total are set, so the Cap1 sum and the Total sum in
                ' c_DAUS_DiasDeAusentismos see the same value.
                CONCEPTOS.Item("DIASF").Cap1 = DiasF
                CONCEPTOS.Item("DIASF").Total = DiasF
            End If
        Catch ex As Exception
            ' Any exception is shown in a message box and not rethrown, so the run continues.
            ' Fields written before the failure keep their new values, and the others keep their
            ' old ones.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'PP' in gdtAUSENTISMOSc into DPXP. Unlike most counters it has no
    ''' PagoVigencia test and no cap, so an uncaptured DPXP is recounted under any PagoVigencia
    ''' setting.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasF As Integer = 0

            If CONCEPTOS.Item("DPXP").Capturado Then
                CONCEPTOS.Item("DPXP").Total = CONCEPTOS.Item("DPXP").Cap1
            Else
                Dim mFILTRO As String
                Dim xF1 As Date
                Dim xF2 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                ' Applies the same narrowing to the last movement date as
                ' c_DIASF_DiasFaltaInjustificada.
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If
                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(xF1, "dd/MM/yyyy") & "' and fha194<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                ' Reads gdtAUSENTISMOSc instead of gdtFALTAS, but filters on the same cve146 and
                ' fha194 columns.
                DiasF = gdtAUSENTISMOSc.Select(mFILTRO).Length
                CONCEPTOS.Item("DPXP").Cap1 = DiasF
                CONCEPTOS.Item("DPXP").Total = DiasF
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of tipo 'I' with clasificacion 'E' in gdtINCAPACIDADES into DINCAP. The DIASM
    ''' and DIAST counters below follow the same steps for clasificacion 'M' and 'T'.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasF As Integer = 0

            If CONCEPTOS.Item("DINCAP").Capturado Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim xF1 As Date
                Dim xF2 As Date
                ' Disability counters take their window choice from TipoCorteIncapacidades, a
                ' separate switch from the absence one, so the two families can count over
                ' different windows in the same period.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If
                ' This table identifies the worker by CLAVE_TRABAJADOR and the day by FECHA; tipo
                ' and clasificacion narrow the rows to one kind of disability.
                mFILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(xF1, "dd/MM/yyyy") & "' and FECHA<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                DiasF = gdtINCAPACIDADES.Select(mFILTRO).Length
                ' The 6-day cap applies only when the payroll type is "1" and the period category
                ' starts with "S". Payroll type "1" in a category starting with any other letter
                ' keeps the full count.
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And Mid(PERIODO.Categoria, 1, 1) = "S" And DiasF > 6 Then DiasF = 6
                ' The PagoVigencia test is always true inside this branch, so in effect any
                ' category starting with "Q" caps the count at 15: 17 rows become 15. A category
                ' starting with neither "S" nor "Q" is not capped.
                If gPARAMS02.PagoVigencia = "NO" And Mid(PERIODO.Categoria, 1, 1) = "Q" And DiasF > 15 Then DiasF = 15
                CONCEPTOS.Item("DINCAP").Cap1 = DiasF
                CONCEPTOS.Item("DINCAP").Total = DiasF
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same counting and caps as c_DINCAP_DiasIncapacidadEG, but for clasificacion 'M',
    ''' and stores the count in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasM As Integer = 0

            If CONCEPTOS.Item("DIASM").Capturado Then
                CONCEPTOS.Item("DIASM").Total = CONCEPTOS.Item("DIASM").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim xF1 As Date
                Dim xF2 As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If
                mFILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(xF1, "dd/MM/yyyy") & "' and FECHA<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                DiasM = gdtINCAPACIDADES.Select(mFILTRO).Length
                ' Both caps test the same first character of Categoria, so at most one of them can
                ' apply to a given period.
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And Mid(PERIODO.Categoria, 1, 1) = "S" And DiasM > 6 Then
                    DiasM = 6
                End If
                If gPARAMS02.PagoVigencia = "NO" And Mid(PERIODO.Categoria, 1, 1) = "Q" And DiasM > 15 Then
                    DiasM = 15
                End If
                CONCEPTOS.Item("DIASM").Cap1 = DiasM
                CONCEPTOS.Item("DIASM").Total = DiasM
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same counting and caps as c_DINCAP_DiasIncapacidadEG, but for clasificacion 'T',
    ''' and stores the count in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasT As Integer = 0

            If CONCEPTOS.Item("DIAST").Capturado Then
                CONCEPTOS.Item("DIAST").Total = CONCEPTOS.Item("DIAST").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim xF1 As Date
                Dim xF2 As Date
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If
                mFILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(xF1, "dd/MM/yyyy") & "' and FECHA<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                DiasT = gdtINCAPACIDADES.Select(mFILTRO).Length
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And Mid(PERIODO.Categoria, 1, 1) = "S" And DiasT > 6 Then
                    DiasT = 6
                End If
                If gPARAMS02.PagoVigencia = "NO" And Mid(PERIODO.Categoria, 1, 1) = "Q" And DiasT > 15 Then
                    DiasT = 15
                End If
                CONCEPTOS.Item("DIAST").Cap1 = DiasT
                CONCEPTOS.Item("DIAST").Total = DiasT

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'O' in gdtFALTAS into DIASO, using the absence window and the 6-day cap
    ''' for payroll type "1". DIASO is one of the five terms summed into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasO As Integer = 0

            If CONCEPTOS.Item("DIASO").Capturado Then
                CONCEPTOS.Item("DIASO").Total = CONCEPTOS.Item("DIASO").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim xF1 As Date
                Dim xF2 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If
                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(xF1, "dd/MM/yyyy") & "' and fha194<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='O')"
                DiasO = gdtFALTAS.Select(mFILTRO).Length
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DiasO > 6 Then
                    DiasO = 6
                End If
                CONCEPTOS.Item("DIASO").Cap1 = DiasO
                CONCEPTOS.Item("DIASO").Total = DiasO
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'P' in gdtFALTAS into DIASP, with the same window and cap as DIASF.
    ''' DIASP is also summed into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasP As Integer = 0

            If CONCEPTOS.Item("DIASP").Capturado Then
                CONCEPTOS.Item("DIASP").Total = CONCEPTOS.Item("DIASP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xF1 As Date
                Dim xF2 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If
                Dim mFILTRO As String = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(xF1, "dd/MM/yyyy") & "' and fha194<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='P')"
                DiasP = gdtFALTAS.Select(mFILTRO).Length
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DiasP > 6 Then DiasP = 6
                CONCEPTOS.Item("DIASP").Cap1 = DiasP
                CONCEPTOS.Item("DIASP").Total = DiasP
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'R' in gdtFALTAS into DIASR. The 6-day cap for payroll type "1" applies
    ''' here too, and the count is summed into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasR As Integer = 0

            If CONCEPTOS.Item("DIASR").Capturado Then
                CONCEPTOS.Item("DIASR").Total = CONCEPTOS.Item("DIASR").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim xF1 As Date
                Dim xF2 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If
                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(xF1, "dd/MM/yyyy") & "' and fha194<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='R')"
                DiasR = gdtFALTAS.Select(mFILTRO).Length
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DiasR > 6 Then
                    DiasR = 6
                End If
                CONCEPTOS.Item("DIASR").Cap1 = DiasR
                CONCEPTOS.Item("DIASR").Total = DiasR
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'S' in gdtFALTAS into DIASS, capped at 6 for payroll type "1". DIASS is
    ''' the last of the five DAUS terms.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasS As Integer = 0

            If CONCEPTOS.Item("DIASS").Capturado Then
                CONCEPTOS.Item("DIASS").Total = CONCEPTOS.Item("DIASS").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim xF1 As Date
                Dim xF2 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If
                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(xF1, "dd/MM/yyyy") & "' and fha194<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='S')"
                DiasS = gdtFALTAS.Select(mFILTRO).Length
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DiasS > 6 Then DiasS = 6
                CONCEPTOS.Item("DIASS").Cap1 = DiasS
                CONCEPTOS.Item("DIASS").Total = DiasS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the DIASF, DIASO, DIASP, DIASR and DIASS concepts into DAUS rather than querying a
    ''' table, so it must run after those five counters. It has no Capturado check, so a manual DAUS
    ''' value is overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim xF1 As Date
                Dim xF2 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If


                ' Cap1 and Total are summed separately. Example: DIASF 2, DIASO 0, DIASP 1, DIASR
                ' 3 and DIASS 0 give 6. Each term is capped but the sum is not, so payroll type
                ' "1" can reach 12 from two terms of 6. A captured term contributes its manual
                ' value, because its Total was set equal to its Cap1.
                CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows whose tipo_ausentismo is 'PE' in the worker's own table from
    ''' TRABAJADOR.GetAusentismos() and stores the count in DPE. Unlike the other counters it always
    ''' uses the period's calendar dates, with no cut-date switch and no last-movement narrowing. It
    ''' also ignores PagoVigencia, writes only Total, and is not Overridable.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim tblAUSENTES As DataTable
        Dim mFILTRO As String
        Dim mDiasPE As Integer = 0
        Try

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' Exit Function inside the Try stores the captured value and leaves before the table
            ' lookup.
            If CONCEPTOS("DPE").Capturado = True Then
                CONCEPTOS.Item("DPE").Total = CONCEPTOS.Item("DPE").Cap1
                Exit Function
            End If

            tblAUSENTES = TRABAJADOR.GetAusentismos()
            ' When no table comes back the count stays 0, so DPE.Total is set to 0 instead of
            ' keeping its earlier value.
            If tblAUSENTES IsNot Nothing Then
                ' The bounds here are #MM/dd/yyyy# literals, which DataTable expressions read as
                ' dates, unlike the quoted dd/MM/yyyy text in the other filters. An IN list with
                ' one item behaves as equality.
                mFILTRO = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('PE'))"
                mDiasPE = tblAUSENTES.Select(mFILTRO).Length
            End If

            CONCEPTOS.Item("DPE").Total = mDiasPE

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type 'C' in gdtAUSENTISMOSc into DIASC, with the absence window but no cap.
    ''' DIASC is not one of the DAUS terms.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim PermisCs As Integer = 0
            Dim mFILTRO As String

            If CONCEPTOS.Item("DIASC").Capturado Then
                CONCEPTOS.Item("DIASC").Total = CONCEPTOS.Item("DIASC").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xF1 As Date
                Dim xF2 As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xF1 = PERIODO.FechaCorteInicial
                    xF2 = PERIODO.FechaCorteFinal
                Else
                    xF1 = PERIODO.FechaInicial
                    xF2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= xF1 And TRABAJADOR.FechaUltimoMov <= xF2 Then
                    xF1 = TRABAJADOR.FechaUltimoMov
                End If
                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(xF1, "dd/MM/yyyy") & "' and fha194<='" & Format(xF2, "dd/MM/yyyy") & "') and (tipo ='C')"
                PermisCs = gdtAUSENTISMOSc.Select(mFILTRO).Length

                ' Only Total is written, so Cap1 keeps whatever it held before. When DIASC is
                ' uncaptured and PagoVigencia is not "NO", neither field changes.
                CONCEPTOS.Item("DIASC").Total = PermisCs
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
