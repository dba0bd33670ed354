' Computes day-count and related concepts for one worker's payroll period, reading and writing
' entries of a shared concept collection keyed by strings such as "DIAST", "DNOM" or "49". Most
' counters first honour a manually captured value (Total taken from Cap1). Otherwise they pick a
' date window from the period, start it at the worker's last movement date when that falls inside
' it, and count matching rows in a global DataTable. The counts feed later steps:
' c_DNOM_DiasDeNomina reads the absence and vacation totals, and c_49_PREVISION_SOCIAL_ reads
' DNOM, so the counters must run before them. Any error is shown in a message box and the function
' returns Nothing, keeping whatever it had already written.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lCuantos As Integer = 0
            ' A captured concept wins: its Total is copied from the manually entered Cap1 and no
            ' rows are counted.
            If lCONCEPTOS("DIAST").Capturado Then
                lCONCEPTOS("DIAST").Total = lCONCEPTOS("DIAST").Cap1
                Return Nothing
            End If

            ' Counting only happens when PagoVigencia is exactly "NO". Any other value leaves
            ' DIAST as it was, and the function returns Nothing.
            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim lQUERY As String
            Dim lFInc As DateTime
            Dim lFFin As DateTime

            ' TipoCorteIncapacidades "A" selects the period's cut-off dates. Any other value uses
            ' the period's own start and end dates.
            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            ' If the last movement falls inside the window, counting starts there. For example,
            ' window 01/03–15/03 with a movement on 10/03 counts only 10/03–15/03. A movement
            ' outside the window leaves the window whole.
            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            ' Dates are written into the filter as dd/MM/yyyy text. Each matching row adds one, so
            ' two rows on the same date count as two days.
            lQUERY = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim & "') and " &
            "(FECHA>='" & Format(lFInc, "dd/MM/yyyy") & "' and " &
            "FECHA<='" & Format(lFFin, "dd/MM/yyyy") & "') and " &
            "(tipo ='I') and (clasificacion = 'T')"

            lCuantos = gdtINCAPACIDADES.Select(lQUERY).Length

            ' A category starting with "S" caps the count at 6, so 8 matching rows store 6.
            If Mid(lPERIODO.Categoria, 1, 1) = "S" And lCuantos > 6 Then
                lCuantos = 6
            End If
            ' A category starting with "Q" caps the count at 15, but only for workers whose
            ' CategoriaFactor is "C" and only when PagoConfianza is set. Other "Q" workers keep
            ' the full count.
            If Mid(lPERIODO.Categoria, 1, 1) = "Q" And lTRABAJADOR.CategoriaFactor = "C" And
                gPARAMS02.PagoConfianza Then
                If lCuantos > 15 Then lCuantos = 15
            End If

            ' Both fields are written, so a later reader of either Cap1 or Total sees the computed
            ' count.
            lCONCEPTOS("DIAST").Cap1 = lCuantos
            lCONCEPTOS("DIAST").Total = lCuantos
        Catch EX As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type O in gdtFALTAS inside the absentism window and
    ''' stores the count in DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lCuantos As Integer = 0
            If lCONCEPTOS("DIASO").Capturado Then
                lCONCEPTOS("DIASO").Total = lCONCEPTOS("DIASO").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim lQUERY As String
            Dim lFInc As DateTime
            Dim lFFin As DateTime

            ' The window here follows TipoCorteAusentismo, not the incapacity setting. "A" means
            ' the cut-off dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            ' gdtFALTAS keys the worker by cve146 and the date by fha194, unlike the incapacity
            ' table's CLAVE_TRABAJADOR and FECHA.
            lQUERY = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
            "(fha194>='" & Format(lFInc, "dd/MM/yyyy") & "' and " &
            "fha194<='" & Format(lFFin, "dd/MM/yyyy") & "') and " &
            "(tipo ='O')"

            ' Only the number of rows Select returns is kept.
            lCuantos = gdtFALTAS.Select(lQUERY).Length
            ' For payroll type key "1" the count is capped at 6, so 9 rows store 6. The key is
            ' trimmed first, so a padded "1 " still matches.
            If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCuantos > 6 Then lCuantos = 6
            lCONCEPTOS("DIASO").Cap1 = lCuantos
            lCONCEPTOS("DIASO").Total = lCuantos
        Catch EX As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as DIASO but counts type P rows of gdtFALTAS into DIASP, with the same
    ''' captured-value, PagoVigencia and window rules.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lCuantos As Integer = 0
            If lCONCEPTOS("DIASP").Capturado Then
                lCONCEPTOS("DIASP").Total = lCONCEPTOS("DIASP").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim lQUERY As String
            Dim lFInc As DateTime
            Dim lFFin As DateTime

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            lQUERY = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
            "(fha194>='" & Format(lFInc, "dd/MM/yyyy") & "' and " &
            "fha194<='" & Format(lFFin, "dd/MM/yyyy") & "') and " &
            "(tipo ='P')"

            ' Counts the type P rows in the narrowed window.
            lCuantos = gdtFALTAS.Select(lQUERY).Length
            ' The same cap of 6 applies for payroll type "1".
            If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCuantos > 6 Then lCuantos = 6
            lCONCEPTOS("DIASP").Cap1 = lCuantos
            lCONCEPTOS("DIASP").Total = lCuantos
        Catch EX As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as DIASO but counts type R rows of gdtFALTAS into DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lCuantos As Integer = 0
            If lCONCEPTOS("DIASR").Capturado Then
                lCONCEPTOS("DIASR").Total = lCONCEPTOS("DIASR").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim lQUERY As String
            Dim lFInc As DateTime
            Dim lFFin As DateTime

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            lQUERY = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
            "(fha194>='" & Format(lFInc, "dd/MM/yyyy") & "' and " &
            "fha194<='" & Format(lFFin, "dd/MM/yyyy") & "') and " &
            "(tipo ='R')"

            ' Counts the type R rows in the narrowed window.
            lCuantos = gdtFALTAS.Select(lQUERY).Length
            ' The same cap of 6 applies for payroll type "1", so 7 rows store 6.
            If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCuantos > 6 Then lCuantos = 6
            lCONCEPTOS("DIASR").Cap1 = lCuantos
            lCONCEPTOS("DIASR").Total = lCuantos
        Catch EX As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as DIASO but counts type S rows of gdtFALTAS into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lCuantos As Integer = 0
            If lCONCEPTOS("DIASS").Capturado Then
                lCONCEPTOS("DIASS").Total = lCONCEPTOS("DIASS").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim lQUERY As String
            Dim lFInc As DateTime
            Dim lFFin As DateTime

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            lQUERY = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
            "(fha194>='" & Format(lFInc, "dd/MM/yyyy") & "' and " &
            "fha194<='" & Format(lFFin, "dd/MM/yyyy") & "') and " &
            "(tipo ='S')"

            ' Counts the type S rows in the narrowed window.
            lCuantos = gdtFALTAS.Select(lQUERY).Length
            ' The same cap of 6 applies for payroll type "1".
            If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCuantos > 6 Then lCuantos = 6
            lCONCEPTOS("DIASS").Cap1 = lCuantos
            lCONCEPTOS("DIASS").Total = lCuantos
        Catch EX As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, keeping the Cap1 sum and the Total sum
    ''' separate, so those concepts must already hold their values.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO

            ' Like the counters, this changes nothing unless PagoVigencia is "NO". There is no
            ' captured-value check here.
            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim lFInc As DateTime
            Dim lFFin As DateTime

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            ' With DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1, DAUS becomes 4.
            ' c_DNOM_DiasDeNomina's exercise path later rewrites DAUS with a sum that also
            ' includes DINCAP and DIASM.
            lCONCEPTOS("DAUS").Cap1 = lCONCEPTOS("DIASF").Cap1 + lCONCEPTOS("DIASO").Cap1 +
                                      lCONCEPTOS("DIASP").Cap1 + lCONCEPTOS("DIASR").Cap1 +
                                      lCONCEPTOS("DIASS").Cap1
            lCONCEPTOS("DAUS").Total = lCONCEPTOS("DIASF").Total + lCONCEPTOS("DIASO").Total +
                                       lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASR").Total +
                                       lCONCEPTOS("DIASS").Total
        Catch EX As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type C rows in gdtAUSENTISMOSc into DIASC's Total only. Cap1 keeps its previous
    ''' value.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lCuantos As Integer = 0
            If lCONCEPTOS("DIASC").Capturado Then
                lCONCEPTOS("DIASC").Total = lCONCEPTOS("DIASC").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim lQUERY As String
            Dim lFInc As DateTime
            Dim lFFin As DateTime

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            lQUERY = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
            "(fha194>='" & Format(lFInc, "dd/MM/yyyy") & "' and " &
            "fha194<='" & Format(lFFin, "dd/MM/yyyy") & "') and " &
            "(tipo ='C')"

            ' Unlike the gdtFALTAS counters, there is no cap on this count.
            lCuantos = gdtAUSENTISMOSc.Select(lQUERY).Length
            lCONCEPTOS("DIASC").Total = lCuantos
        Catch EX As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as DIASC but counts type D rows of gdtAUSENTISMOSc into DDESC's Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lCuantos As Integer = 0
            If lCONCEPTOS("DDESC").Capturado Then
                lCONCEPTOS("DDESC").Total = lCONCEPTOS("DDESC").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim lQUERY As String
            Dim lFInc As DateTime
            Dim lFFin As DateTime

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            lQUERY = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
            "(fha194>='" & Format(lFInc, "dd/MM/yyyy") & "' and " &
            "fha194<='" & Format(lFFin, "dd/MM/yyyy") & "') and " &
            "(tipo ='D')"

            ' The count goes uncapped into Total only.
            lCuantos = gdtAUSENTISMOSc.Select(lQUERY).Length
            lCONCEPTOS("DDESC").Total = lCuantos
        Catch EX As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as DIASC but counts type X rows of gdtAUSENTISMOSc into DIASX's Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lCuantos As Integer = 0
            If lCONCEPTOS("DIASX").Capturado Then
                lCONCEPTOS("DIASX").Total = lCONCEPTOS("DIASX").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim lQUERY As String
            Dim lFInc As DateTime
            Dim lFFin As DateTime

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            lQUERY = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " &
            "(fha194>='" & Format(lFInc, "dd/MM/yyyy") & "' and " &
            "fha194<='" & Format(lFFin, "dd/MM/yyyy") & "') and " &
            "(tipo ='X')"

            ' The count goes uncapped into Total only.
            lCuantos = gdtAUSENTISMOSc.Select(lQUERY).Length
            lCONCEPTOS("DIASX").Total = lCuantos
        Catch EX As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows with CLAVE_AUSENTISMO V in gdtVACACIONES into DVAC's Total. Unlike the
    ''' other counters, it runs whatever PagoVigencia holds.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO = mPERIODO
            Dim lCuantos As Integer = 0
            If lCONCEPTOS("DVAC").Capturado Then
                lCONCEPTOS("DVAC").Total = lCONCEPTOS("DVAC").Cap1
                Return Nothing
            End If

            Dim lQUERY As String
            Dim lFInc As DateTime
            Dim lFFin As DateTime

            ' The window here follows TipoCorteVacaciones, with "A" again meaning the cut-off
            ' dates.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                lFInc = lPERIODO.FechaCorteInicial
                lFFin = lPERIODO.FechaCorteFinal
            Else
                lFInc = lPERIODO.FechaInicial
                lFFin = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFInc And lTRABAJADOR.FechaUltimoMov <= lFFin Then
                lFInc = lTRABAJADOR.FechaUltimoMov
            End If

            ' gdtVACACIONES uses the same CLAVE_TRABAJADOR and FECHA columns as the incapacity
            ' table.
            lQUERY = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim & "') and " &
            "(FECHA>='" & Format(lFInc, "dd/MM/yyyy") & "' and " &
            "FECHA<='" & Format(lFFin, "dd/MM/yyyy") & "') and " &
            "(CLAVE_AUSENTISMO ='V')"

            lCuantos = gdtVACACIONES.Select(lQUERY).Length
            lCONCEPTOS("DVAC").Total = lCuantos
        Catch EX As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out DNOM, the payable days, from worked days, SEPD, vacation, paid leave and absences.
    ''' A captured DNOM or DVIG short-circuits the calculation.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDias = 0.0
        Dim lSuma = 0.0
        Dim lDesc = 0.0
        Try

            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also becomes DVIG's Total. Otherwise a captured DVIG supplies DNOM.
            ' DNOM is checked first, so when both are captured DNOM wins.
            If lCONCEPTOS("DNOM").Capturado Then
                lCONCEPTOS("DNOM").Total = lCONCEPTOS("DNOM").Cap1
                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DNOM").Cap1
                Exit Function
            ElseIf lCONCEPTOS("DVIG").Capturado Then
                lCONCEPTOS("DNOM").Total = lCONCEPTOS("DVIG").Total
                Exit Function
            End If

            ' Only "SI" takes this path. Every other value, including "NO", takes the exercise
            ' path below.
            If gPARAMS02.PagoVigencia = "SI" Then

                ' lSuma and lDesc are still zero on this path, so DNOM ends as DiasTrabajados −
                ' DVAC + SEPD, for example 15 − 3 + 0 = 12.
                lCONCEPTOS("DNOM").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total
                lDias = lCONCEPTOS("DNOM").Total
                lCONCEPTOS("DNOM").Total = lDias - (lSuma + lDesc) + lCONCEPTOS("SEPD").Total

            Else

                ''PAGO POR EJERCICIO
                lDias = lTRABAJADOR.DiasTrabajados + lCONCEPTOS("SEPD").Total
                ' Vacation and paid-leave days are subtracted from worked days plus SEPD.
                lSuma = lCONCEPTOS("DVAC").Total +
                        lCONCEPTOS("DIASC").Total
                lDesc = lCONCEPTOS("DIASF").Total +
                        lCONCEPTOS("DINCAP").Total +
                        lCONCEPTOS("DIASM").Total +
                        lCONCEPTOS("DIAST").Total +
                        lCONCEPTOS("DIASO").Total +
                        lCONCEPTOS("DIASP").Total +
                        lCONCEPTOS("DIASR").Total +
                        lCONCEPTOS("DIASS").Total
                ' For example, 15 worked days, SEPD 0, DVAC 3 and DIASC 1 give 11. A negative
                ' result is clamped to 0 before absences are taken off.
                lCONCEPTOS("DNOM").Total = lDias - lSuma
                If lCONCEPTOS("DNOM").Total < 0 Then lCONCEPTOS("DNOM").Total = 0
                ' Copies each absence Total into its Cap1, so both fields agree on every absence
                ' concept after this point.
                lCONCEPTOS("DIASF").Cap1 = lCONCEPTOS("DIASF").Total
                lCONCEPTOS("DINCAP").Cap1 = lCONCEPTOS("DINCAP").Total
                lCONCEPTOS("DIASM").Cap1 = lCONCEPTOS("DIASM").Total
                lCONCEPTOS("DIAST").Cap1 = lCONCEPTOS("DIAST").Total
                lCONCEPTOS("DIASO").Cap1 = lCONCEPTOS("DIASO").Total
                lCONCEPTOS("DIASP").Cap1 = lCONCEPTOS("DIASP").Total
                lCONCEPTOS("DIASR").Cap1 = lCONCEPTOS("DIASR").Total
                lCONCEPTOS("DIASS").Cap1 = lCONCEPTOS("DIASS").Total
                ' DAUS here also includes DINCAP and DIASM, replacing whatever
                ' c_DAUS_DiasDeAusentismos wrote.
                lCONCEPTOS("DAUS").Cap1 = lCONCEPTOS("DINCAP").Cap1 +
                                          lCONCEPTOS("DIASM").Cap1 +
                                          lCONCEPTOS("DIAST").Cap1 +
                                          lCONCEPTOS("DIASF").Cap1 +
                                          lCONCEPTOS("DIASO").Cap1 +
                                          lCONCEPTOS("DIASP").Cap1 +
                                          lCONCEPTOS("DIASR").Cap1 +
                                          lCONCEPTOS("DIASS").Cap1
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DINCAP").Total +
                                           lCONCEPTOS("DIASM").Total +
                                           lCONCEPTOS("DIAST").Total +
                                           lCONCEPTOS("DIASF").Total +
                                           lCONCEPTOS("DIASO").Total +
                                           lCONCEPTOS("DIASP").Total +
                                           lCONCEPTOS("DIASR").Total +
                                           lCONCEPTOS("DIASS").Total

                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DIASF").Total +
                                           lCONCEPTOS("DINCAP").Total +
                                           lCONCEPTOS("DIASM").Total +
                                           lCONCEPTOS("DIAST").Total +
                                           lCONCEPTOS("DIASO").Total +
                                           lCONCEPTOS("DIASP").Total +
                                           lCONCEPTOS("DIASR").Total +
                                           lCONCEPTOS("DIASS").Total
                ' Absences come off last, so DNOM 11 with DAUS 2 leaves 9.
                lCONCEPTOS("DNOM").Total = lCONCEPTOS("DNOM").Total - lCONCEPTOS("DAUS").Total

            End If

            ' The final clamp covers both paths. For example, the "SI" path with 2 worked days and
            ' 3 vacation days would give −1 and stores 0.
            If lCONCEPTOS("DNOM").Total < 0 Then lCONCEPTOS("DNOM").Total = 0

        Catch EX As Exception
            ' lTRABAJADOR is declared before the Try, so the worker key can be shown in the
            ' message.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & lTRABAJADOR.Clave.Trim & "): " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds into concept 49 the Total of every "P" concept whose key is listed in
    ''' ConceptosPrevisionSocial, then puts it into EX49 up to the days' legal limit.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lTotalMes As Integer = 0.0


            lCONCEPTOS = mCONCEPTOS

            ' The day count is DNOM plus DPEND, converted with CInt, which rounds halves to even,
            ' so 14.5 becomes 14.
            lTotalMes = CInt(lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total)

            ' The daily base is UMA_Diario when concept 49's AplicaUma is "SI" and SalarioMinimoDf
            ' otherwise. The base times the days is truncated toward zero, so a base of 100.5 over
            ' 15 days gives 1507.5, kept as 1507. IIf evaluates both branches, so both parameters
            ' are read either way.
            Dim lPrevision As Double = CDbl(Decimal.Truncate(CDec(CDbl(IIf(lCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * lTotalMes)))

            For Each lCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Dim lClave As String = lCONCEPTO.Clave.Trim & ","

                ' Spaces are stripped from the list and a comma is put in front, so key "10" is
                ' searched as ",10," and is found in ",10,12" while key "1" is not. InStr returns
                ' a position, and any nonzero position together with a type "P" check counts as a
                ' match.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & lClave) And lCONCEPTO.TipoConcepto.Trim = "P" Then

                    ' Amounts are added onto 49's existing Total, so a second call in the same run
                    ' adds them again.
                    lCONCEPTOS("49").Total += lCONCEPTO.Total

                End If
            Next
            ' EX49 ends equal to 49's Total, limited to the computed lPrevision amount.
            lCONCEPTOS("EX49").Total = Math.Min(CDbl(lCONCEPTOS("49").Total), lPrevision)

        Catch EX As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC's Total either from a captured Cap1 or from the worker's DiasVacaciones.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim lDVAC As Integer
            Dim lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("DVAC").Capturado = True Then
                ' A captured Cap1 of zero is ignored, leaving DVAC's Total as it was rather than
                ' forcing it to 0.
                If lCONCEPTOS("DVAC").Cap1 <> 0 Then
                    lCONCEPTOS("DVAC").Total = lCONCEPTOS("DVAC").Cap1
                End If
            Else
                lDVAC = lTRABAJADOR.DiasVacaciones
                ' A DiasVacaciones of zero or less likewise leaves the Total untouched.
                If lDVAC > 0 Then
                    lCONCEPTOS("DVAC").Total = lDVAC
                End If
            End If

        Catch EX As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & EX.Message)
        End Try
    End Function


End Class
