' Fills day-count concepts in a worker's concept collection for one payroll period, and each
' method reads and writes entries keyed by short codes. Most counters follow one pattern: a
' manually captured value (Capturado, Cap1) wins. Otherwise, when gPARAMS02.PagoVigencia is "NO",
' they count the worker's rows in a global DataTable within a date window, apply a cap and store
' the count. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina then combine those Totals, and
' c_49_PREVISION_SOCIAL_ reads DNOM, so the counters must run before them. Each method catches its
' own errors and shows them in a message box without rethrowing, so values written before a
' failure stay.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Windows.Forms

Imports MINETRA.CONVERSION
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODCOMMON
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Imports LORVAVEX.ESPIRIT.CALCULO.MODCALCULO
Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

#Region "---------------------- DEFINICION DE LAS FORMULAS REALES"

    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            Dim ldias As Integer = 0
            With modCONCEPTOS

                ' A captured entry skips the query entirely, and Cap1 becomes the final Total with
                ' no cap applied, so a manual 9 stays 9 even in an S period.
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then

                    Dim qr As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    ' TipoCorteIncapacidades "A" uses the period's cut-off window; any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicial = modPERIODO.FechaCorteInicial
                        mFechaFinal = modPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = modPERIODO.FechaInicial
                        mFechaFinal = modPERIODO.FechaFinal
                    End If
                    'CONSIDERA BAJAS
                    If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov

                    ' Both bounds are inclusive, and the start may have been moved just above.
                    ' With a window of 01/03 to 15/03 and FechaUltimoMov 10/03, only rows from
                    ' 10/03 to 15/03 count. A FechaUltimoMov outside the window changes nothing,
                    ' and only the start ever moves, never the end.
                    qr = "(CLAVE_TRABAJADOR='" & modTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo ='I') and (clasificacion = 'T')"

                    ' Each matching row counts as one day, so two rows on the same date count as
                    ' two days.
                    ldias = gdtINCAPACIDADES.Select(qr).Length

                    ' Periods whose Categoria starts with S cap the count at 6, so 8 matching rows
                    ' store 6.
                    If Mid(modPERIODO.Categoria, 1, 1) = "S" And ldias > 6 Then ldias = 6
                    ' Periods starting with Q cap at 15 only when the worker's CategoriaFactor is
                    ' C and PagoConfianza is set. All three conditions are evaluated because And
                    ' does not short-circuit. Any other category keeps the raw count.
                    If Mid(modPERIODO.Categoria, 1, 1) = "Q" And modTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                        If ldias > 15 Then ldias = 15
                    End If

                    ' Cap1 is written along with Total, so the DAUS and DNOM sums see the same
                    ' value in either field.
                    .Item("DIAST").Cap1 = ldias
                    .Item("DIAST").Total = ldias

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo O for the worker into DIASO. It uses the absence cut setting
    ''' TipoCorteAusentismo rather than the incapacity one. gdtFALTAS is filtered on cve146 and
    ''' fha194 instead of CLAVE_TRABAJADOR and FECHA.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            Dim ldias As Integer = 0
            With modCONCEPTOS

                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim qr As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = modPERIODO.FechaCorteInicial
                        mFechaFinal = modPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = modPERIODO.FechaInicial
                        mFechaFinal = modPERIODO.FechaFinal
                    End If
                    'CONSIDERA BAJAS
                    If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov

                    qr = "(cve146='" & modTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo ='O')"

                    ' A worker with no matching rows gets 0, and that 0 is stored, overwriting any
                    ' earlier DIASO value.
                    ldias = gdtFALTAS.Select(qr).Length

                    ' Only workers whose trimmed ClaveTipoNomina is "1" are capped at 6 days. Here
                    ' the cap depends on the worker's payroll type, not on the period category as
                    ' in DIAST.
                    If modTRABAJADOR.ClaveTipoNomina.Trim = "1" And ldias > 6 Then ldias = 6
                    .Item("DIASO").Cap1 = ldias
                    .Item("DIASO").Total = ldias

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as DIASO, but counts tipo P rows of gdtFALTAS into DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            Dim ldias As Integer = 0
            With modCONCEPTOS

                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then

                    Dim qr As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = modPERIODO.FechaCorteInicial
                        mFechaFinal = modPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = modPERIODO.FechaInicial
                        mFechaFinal = modPERIODO.FechaFinal
                    End If
                    'CONSIDERA BAJAS
                    If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov

                    qr = "(cve146='" & modTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo ='P')"

                    ldias = gdtFALTAS.Select(qr).Length

                    ' Payroll type "1" caps at 6, so 7 rows become 6, while a worker of any other
                    ' type keeps all 7.
                    If modTRABAJADOR.ClaveTipoNomina.Trim = "1" And ldias > 6 Then ldias = 6
                    .Item("DIASP").Cap1 = ldias
                    .Item("DIASP").Total = ldias


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts tipo R rows of gdtFALTAS into DIASR, with the same window, exit-date adjustment and
    ''' cap as the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            Dim ldias As Integer = 0
            With modCONCEPTOS

                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then

                    Dim qr As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = modPERIODO.FechaCorteInicial
                        mFechaFinal = modPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = modPERIODO.FechaInicial
                        mFechaFinal = modPERIODO.FechaFinal
                    End If
                    'CONSIDERA BAJAS
                    If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov
                    qr = "(cve146='" & modTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo ='R')"
                    ldias = gdtFALTAS.Select(qr).Length

                    ' Same payroll-type cap as DIASO and DIASP; the period category plays no part.
                    If modTRABAJADOR.ClaveTipoNomina.Trim = "1" And ldias > 6 Then ldias = 6
                    .Item("DIASR").Cap1 = ldias
                    .Item("DIASR").Total = ldias


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts tipo S rows of gdtFALTAS into DIASS, using the TipoCorteAusentismo window and the
    ''' exit-date adjustment.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            Dim ldias As Integer = 0
            With modCONCEPTOS

                If .Item("DIASS").Capturado Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    Dim qr As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = modPERIODO.FechaCorteInicial
                        mFechaFinal = modPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = modPERIODO.FechaInicial
                        mFechaFinal = modPERIODO.FechaFinal
                    End If
                    'CONSIDERA BAJAS
                    If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov
                    qr = "(cve146='" & modTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo ='S')"
                    ldias = gdtFALTAS.Select(qr).Length

                    ' Cap1 and Total get the same capped count, so the DAUS sums built from either
                    ' field agree.
                    If modTRABAJADOR.ClaveTipoNomina.Trim = "1" And ldias > 6 Then ldias = 6
                    .Item("DIASS").Cap1 = ldias
                    .Item("DIASS").Total = ldias


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums five absence concepts into both Cap1 and Total of DAUS, so DIASF, DIASO, DIASP, DIASR
    ''' and DIASS must be filled first. Unlike the counters, it has no captured branch: with
    ''' PagoVigencia "NO" it always overwrites DAUS.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            ' With any other PagoVigencia value, DAUS keeps whatever it already held.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = modPERIODO.FechaCorteInicial
                    mFechaFinal = modPERIODO.FechaCorteFinal
                Else
                    mFechaInicial = modPERIODO.FechaInicial
                    mFechaFinal = modPERIODO.FechaFinal
                End If
                'CONSIDERA BAJAS
                If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov
                With modCONCEPTOS
                    ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 1 and DIASS 0 give DAUS 4.
                    ' Incapacity concepts such as DIAST are not in this sum. c_DNOM_DiasDeNomina
                    ' later rewrites DAUS with eight terms that include them, so whichever runs
                    ' last decides DAUS.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + _
                                         .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + _
                                         .Item("DIASS").Cap1
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + _
                                          .Item("DIASP").Total + .Item("DIASR").Total + _
                                          .Item("DIASS").Total
                End With

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts tipo C rows of gdtAUSENTISMOSc into DIASC. Only Total is written, never Cap1, and no
    ''' cap is applied. DNOM subtracts this value together with vacations, not as an absence.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            Dim ldias As Integer = 0
            With modCONCEPTOS

                If .Item("DIASC").Capturado Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then

                    Dim qr As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = modPERIODO.FechaCorteInicial
                        mFechaFinal = modPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = modPERIODO.FechaInicial
                        mFechaFinal = modPERIODO.FechaFinal
                    End If
                    'CONSIDERA BAJAS
                    If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov

                    qr = "(cve146='" & modTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo ='C')"

                    ' gdtAUSENTISMOSc is filtered on the same cve146 and fha194 columns as
                    ' gdtFALTAS, so the filter text differs only in the tipo letter.
                    ldias = gdtAUSENTISMOSc.Select(qr).Length
                    .Item("DIASC").Total = ldias


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts tipo D rows of gdtAUSENTISMOSc into DDESC.Total, uncapped. The DNOM calculation in
    ''' this class does not read DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            Dim ldias As Integer = 0
            With modCONCEPTOS

                If .Item("DDESC").Capturado Then
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then

                    Dim qr As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = modPERIODO.FechaCorteInicial
                        mFechaFinal = modPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = modPERIODO.FechaInicial
                        mFechaFinal = modPERIODO.FechaFinal
                    End If
                    'CONSIDERA BAJAS
                    If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov
                    qr = "(cve146='" & modTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo ='D')"

                    ldias = gdtAUSENTISMOSc.Select(qr).Length

                    .Item("DDESC").Total = ldias


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo X rows of gdtAUSENTISMOSc into DIASX.Total, with the same window and uncapped
    ''' count as DIASC and DDESC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            Dim ldias As Integer = 0
            With modCONCEPTOS
                If .Item("DIASX").Capturado Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then

                    Dim qr As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = modPERIODO.FechaCorteInicial
                        mFechaFinal = modPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = modPERIODO.FechaInicial
                        mFechaFinal = modPERIODO.FechaFinal
                    End If
                    'CONSIDERA BAJAS
                    If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov
                    qr = "(cve146='" & modTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" &
                " and (tipo ='X')"

                    ldias = gdtAUSENTISMOSc.Select(qr).Length

                    .Item("DIASX").Total = ldias


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts vacation rows into DVAC.Total. Unlike the other counters it does not check
    ''' PagoVigencia, so it runs whenever DVAC is not captured, under either payment mode.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            Dim modPERIODO = mPERIODO
            Dim ldias As Integer = 0
            With modCONCEPTOS
                If .Item("DVAC").Capturado Then
                    .Item("DVAC").Total = .Item("DVAC").Cap1
                Else

                    Dim qr As String
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date

                    ' TipoCorteVacaciones chooses this window on its own, separately from the
                    ' absence and incapacity cut settings.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        mFechaInicial = modPERIODO.FechaCorteInicial
                        mFechaFinal = modPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = modPERIODO.FechaInicial
                        mFechaFinal = modPERIODO.FechaFinal
                    End If
                    'CONSIDERA BAJAS
                    If modTRABAJADOR.FechaUltimoMov >= mFechaInicial And modTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicial = modTRABAJADOR.FechaUltimoMov

                    qr = "(CLAVE_TRABAJADOR='" & modTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "')" &
                " and (CLAVE_AUSENTISMO ='V')"

                    ' Rows are matched on CLAVE_AUSENTISMO V in gdtVACACIONES, no cap is applied
                    ' and Cap1 is left alone. c_DIAS_DiasVacaciones also writes DVAC.Total, so
                    ' whichever is called last decides the value.
                    ldias = gdtVACACIONES.Select(qr).Length
                    .Item("DVAC").Total = ldias

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Derives payable days DNOM from days worked, vacations, paid leave and absences. It reads
    ''' DVAC, DIASC, SEPD and eight absence concepts, so all of them must already hold their Totals.
    ''' Unlike the counters, it is not Overridable.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIAS DE NOMINA = DNOM
        'DIAS DE NOMINA QUINCENAL =DNOMQ
        Dim modTRABAJADOR As CLS_TRABAJADORc

        Dim modCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDiasDescanso As Double = 0
        Dim lDiasAusentismo As Double = 0
        Dim lDiasNomina As Double = 0

        Try
            modTRABAJADOR = mTRABAJADOR
            modCONCEPTOS = mCONCEPTOS
            With modCONCEPTOS
                ' A captured DNOM wins, and its value is also copied into DVIG.Total to keep the
                ' two in step.
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                ' If DNOM was not captured but DVIG was, DNOM takes DVIG.Total. Neither captured
                ' case applies any deduction apart from the final floor at 0.
                ElseIf .Item("DVIG").Capturado Then

                    .Item("DNOM").Total = .Item("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' Vigencia payment starts from days worked minus vacations.
                        .Item("DNOM").Total = modTRABAJADOR.DiasTrabajados - .Item("DVAC").Total

                        lDiasNomina = .Item("DNOM").Total
                        ' lDiasDescanso and lDiasAusentismo still hold their initial 0 on this
                        ' branch, so the result is DiasTrabajados minus DVAC plus SEPD. For
                        ' example, 15 worked, 3 vacation and 1 SEPD give 13.
                        .Item("DNOM").Total = lDiasNomina - (lDiasDescanso + lDiasAusentismo) + .Item("SEPD").Total
                    Else
                        ' This branch starts from days worked plus SEPD.
                        lDiasNomina = modTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                        ' Vacations and paid leave (DIASC) come off first. The rest-day concepts
                        ' DDESC and DIASX are not part of this sum.
                        lDiasDescanso = .Item("DVAC").Total + .Item("DIASC").Total
                        lDiasAusentismo = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                        .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        ' Floor at 0 before absences: 2 worked with 3 vacation days gives 0, not
                        ' -1.
                        .Item("DNOM").Total = lDiasNomina - lDiasDescanso
                        If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
                        ' Copying each absence Total into its Cap1 keeps both fields equal, which
                        ' the DAUS Cap1 sum just below relies on.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total
                        ' Here DAUS sums eight concepts, including DINCAP, DIASM and DIAST, and
                        ' replaces any five-term value left by c_DAUS_DiasDeAusentismos.
                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + _
                                             .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + _
                                              .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                                              .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        ' Absences come off last. Example: 15 worked, SEPD 0, DVAC 2 and DIASC 1
                        ' give 12; DIASF 1 and DIAST 2 make DAUS 3, so DNOM is 9.
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                    End If
                End If
                ' This final floor covers every branch. For example, 12 days after leave minus a
                ' DAUS of 14 would give -2, which becomes 0.
                If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
            End With
        Catch ex As Exception
            ' The message includes the worker key so the failing worker can be identified in a
            ' batch run.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & modTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds into concept 49 the Totals of every concept that is listed in
    ''' gPARAMS02.ConceptosPrevisionSocial and has TipoConcepto P, then copies the result into EX49.
    ''' DNOM and DPEND must be computed before this runs.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim modCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ldiasNomina As Integer
        Dim lDedFija As Double
        Dim moConcepto As CLS_CONCEPTO
        Dim lcClave As String

        Try

            modCONCEPTOS = mCONCEPTOS

            ' Payroll days plus DPEND days, converted with CInt, which rounds halves to even: 14.5
            ' becomes 14 and 15.5 becomes 16.
            ldiasNomina = CInt(modCONCEPTOS.Item("DNOM").Total + modCONCEPTOS.Item("DPEND").Total)

            ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf
            ' otherwise. Rate times days is truncated, not rounded, so 100.5 times 15 = 1507.5
            ' gives 1507.
            lDedFija = CDbl(Math.Truncate(CDec(CDbl(IIf(modCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * ldiasNomina)))

            ' The loop walks the whole collection, concept 49 included, and tests each key against
            ' the configured list.
            For Each moConcepto In mCONCEPTOS

                lcClave = "," & moConcepto.Clave.Trim & ","
                ' InStr gives the position of the key or 0, and And with the Boolean works bitwise
                ' (True is -1), so the result is non-zero only when the key is in the list and the
                ' concept type is "P". The key is wrapped in commas and the list, spaces stripped, is
                ' searched with a leading comma, so only whole entries match; entries in
                ' ConceptosPrevisionSocial are expected to end with a comma.
                If CInt(InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), lcClave) And (moConcepto.TipoConcepto.Trim = "P")) Then
                    ' Each match adds onto whatever 49.Total already holds, because it is not
                    ' reset in this method; its starting value is carried into the result.
                    modCONCEPTOS.Item("49").Total += moConcepto.Total
                End If

            Next

            ' EX49 receives the fully accumulated Total of 49, so both hold the same amount when
            ' the method ends.
            modCONCEPTOS.Item("EX49").Total = modCONCEPTOS.Item("49").Total


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets DVAC.Total from a capture or from the worker's DiasVacaciones, and writes no other
    ''' concept.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim mDVT As Integer
            Dim modTRABAJADOR = mTRABAJADOR
            Dim modCONCEPTOS = mCONCEPTOS
            '   Nuevo metodo para calcular los dias de vacaciones
            With modCONCEPTOS
                ' A captured DVAC with a Cap1 of 0 does nothing, leaving DVAC.Total as it was
                ' rather than setting it to zero.
                If .Item("DVAC").Capturado = True Then
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    ' Without a capture, a positive DiasVacaciones replaces DVAC.Total. A value of
                    ' 0 or less leaves it untouched, so a count stored earlier by
                    ' c_DVAC_DiasDeVacaciones survives.
                    mDVT = modTRABAJADOR.DiasVacaciones

                    If mDVT > 0 Then
                        .Item("DVAC").Total = mDVT
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

#End Region
End Class
