' Computes day-count concepts for one worker in one period, plus a capped social-welfare
' exemption, and writes every result into the concept collection passed in rather than returning
' it. Most counters share one pattern: a captured value wins, otherwise rows in a global DataTable
' are counted by worker key, a date window and a type code. The date window comes from period cut
' dates or period dates, chosen by a gPARAMS02 setting, and its start moves to the worker's last
' movement date when that date falls inside it. Later methods read what earlier ones wrote, so the
' individual absence counters must run before c_DAUS and c_DNOM, and c_DNOM before c_49.
Imports System.Data.SqlClient
Imports MinetraLogic.MinetraFunctionsGeneral
Imports LORVAVEX.MINETRA.FUNCIONES.FUNCIONES_GENERAL
Imports Espirit_INVERT.MinetraLogic.MainLogic


Imports MinetraLogic.MainLogic
Imports Espirit_INVERT
Imports Espirit_INVERT.FUNCIONES.Conexiones


Partial Public Class CLS_CRYSTAL_MELTANIA_507 : Implements I_FORMULARIO

#Region " FORMULARIOS"
    ''' <summary>
    ''' Fills DIAST from incapacity rows of classification 'T'. Like every method here it has no
    ''' return value, so the caller gets Nothing. The result lives only in Conceptos("DIAST").Cap1
    ''' and Total, which c_DAUS and c_DNOM read later.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            Dim Dias As Integer = 0
            'SI SE CAPTURARON AUSENTISMOS
            If Conceptos("DIAST").Capturado Then
                ' A captured value is copied to Total unchanged, so neither the date filter nor
                ' the six-day cap applies to it.
                Conceptos("DIAST").Total = Conceptos("DIAST").Cap1
            Else
                ' Counting only happens when PagoVigencia is exactly "NO". For any other value the
                ' concept keeps whatever Cap1 and Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro2 As String
                    Dim mFI As Date
                    Dim mFF As Date
                    ' This counter follows TipoCorteIncapacidades, while the absence counters
                    ' below follow TipoCorteAusentismo. "A" selects the period's cut dates and any
                    ' other value selects the period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFI = Periodo.FechaCorteInicial
                        mFF = Periodo.FechaCorteFinal
                    Else
                        mFI = Periodo.FechaInicial
                        mFF = Periodo.FechaFinal
                    End If
                    ' If the last movement date is inside the window, counting starts there. For
                    ' example, with a window of 01/03 to 15/03 and a last movement on 05/03, only
                    ' rows from 05/03 to 15/03 count. A movement outside the window leaves the
                    ' window unchanged.
                    If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                        mFI = Trabajador.FechaUltimoMov
                    End If
                    ' The filter is a DataTable.Select expression. The worker key is trimmed and
                    ' both bounds are inclusive, with dates written as dd/MM/yyyy text literals.
                    Filtro2 = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "')" _
                    & " and (FECHA>='" & Format(mFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFF, "dd/MM/yyyy") & "')" _
                    & " and (tipo ='I')" _
                    & " and (clasificacion = 'T')"
                    ' The day count is the number of matching rows, so each incapacity row counts
                    ' as one day, and a period with no rows gives 0.
                    Dias = gdtINCAPACIDADES.Select(Filtro2).Length
                    ' Payroll type "1" is capped at six days, so 8 matching rows become 6. Other
                    ' payroll types keep the full row count.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6
                    ' The computed count is written to both Cap1 and Total, which keeps c_DAUS's
                    ' Cap1 sum and Total sum in step.
                    Conceptos("DIAST").Cap1 = Dias
                    Conceptos("DIAST").Total = Dias
                End If
            End If
        Catch ex As Exception
            ' Any exception is shown in a message box and then swallowed, so the concept keeps
            ' whatever was written before the failure and the payroll run continues.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts solidarity-leave days. It follows the same steps as c_DIAST, but reads gdtFALTAS
    ''' through the columns cve146 and fha194 with tipo 'O', and chooses its window by
    ''' TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            Dim Dias As Integer = 0
            'SI SE CAPTURARON AUSENTISMOS
            If Conceptos("DIASO").Capturado Then
                Conceptos("DIASO").Total = Conceptos("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro2 As String
                    Dim mFI As Date
                    Dim mFF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFI = Periodo.FechaCorteInicial
                        mFF = Periodo.FechaCorteFinal
                    Else
                        mFI = Periodo.FechaInicial
                        mFF = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                        mFI = Trabajador.FechaUltimoMov
                    End If
                    Filtro2 = "(cve146='" & Trabajador.Clave.Trim & "')" _
                    & " and (fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "')" _
                    & " and (tipo ='O')"
                    ' One gdtFALTAS row per day is assumed here, because the result is simply the
                    ' number of matching rows.
                    Dias = gdtFALTAS.Select(Filtro2).Length
                    ' The same six-day cap for payroll type "1" applies to every gdtFALTAS-based
                    ' counter.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6
                    Conceptos("DIASO").Cap1 = Dias
                    Conceptos("DIASO").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unpaid-leave days: rows of gdtFALTAS with tipo 'P'. The capture override, window
    ''' choice, six-day cap and Cap1/Total write all match c_DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            Dim Dias As Integer = 0
            'SI SE CAPTURARON AUSENTISMOS
            If Conceptos("DIASP").Capturado Then
                Conceptos("DIASP").Total = Conceptos("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro2 As String
                    Dim mFI As Date
                    Dim mFF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFI = Periodo.FechaCorteInicial
                        mFF = Periodo.FechaCorteFinal
                    Else
                        mFI = Periodo.FechaInicial
                        mFF = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                        mFI = Trabajador.FechaUltimoMov
                    End If
                    Filtro2 = "(cve146='" & Trabajador.Clave.Trim & "')" _
                    & " and (fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "')" _
                    & " and (tipo ='P')"
                    ' Only the type code differs from the other gdtFALTAS counters. Changing it
                    ' here changes which rows feed DIASP, and through DIASP also DAUS and DNOM.
                    Dias = gdtFALTAS.Select(Filtro2).Length
                    If Trabajador.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6
                    Conceptos("DIASP").Cap1 = Dias
                    Conceptos("DIASP").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts late-arrival rows (tipo 'R' in gdtFALTAS) as days, using the same window rules and
    ''' six-day cap as c_DIASO.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            Dim Dias As Integer = 0
            'SI SE CAPTURARON AUSENTISMOS
            If Conceptos("DIASR").Capturado Then
                Conceptos("DIASR").Total = Conceptos("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro2 As String
                    Dim mFI As Date
                    Dim mFF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFI = Periodo.FechaCorteInicial
                        mFF = Periodo.FechaCorteFinal
                    Else
                        mFI = Periodo.FechaInicial
                        mFF = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                        mFI = Trabajador.FechaUltimoMov
                    End If
                    Filtro2 = "(cve146='" & Trabajador.Clave.Trim & "')" _
                    & " and (fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "')" _
                    & " and (tipo ='R')"
                    ' Each matching late-arrival row counts as a whole day in DIASR, and DNOM
                    ' later subtracts that day like any other absence.
                    Dias = gdtFALTAS.Select(Filtro2).Length
                    If Trabajador.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6
                    Conceptos("DIASR").Cap1 = Dias
                    Conceptos("DIASR").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts suspension days, which are gdtFALTAS rows with tipo 'S', using the same capture,
    ''' window and cap rules as the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            Dim Dias As Integer = 0
            'SI SE CAPTURARON AUSENTISMOS
            If Conceptos("DIASS").Capturado Then
                Conceptos("DIASS").Total = Conceptos("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro2 As String
                    Dim mFI As Date
                    Dim mFF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFI = Periodo.FechaCorteInicial
                        mFF = Periodo.FechaCorteFinal
                    Else
                        mFI = Periodo.FechaInicial
                        mFF = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                        mFI = Trabajador.FechaUltimoMov
                    End If
                    Filtro2 = "(cve146='" & Trabajador.Clave.Trim & "')" _
                    & " and (fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "')" _
                    & " and (tipo ='S')"
                    ' Suspension rows outside the window, including those before a last movement
                    ' that falls inside the window, are not counted.
                    Dias = gdtFALTAS.Select(Filtro2).Length
                    If Trabajador.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6
                    Conceptos("DIASS").Cap1 = Dias
                    Conceptos("DIASS").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds DAUS as the sum of five absence concepts. It needs c_DIASO, c_DIASP, c_DIASR and
    ''' c_DIASS (and whatever fills DIASF) to have run first, or it sums stale values.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            ' When PagoVigencia is not "NO", DAUS is left untouched.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFI As Date
                Dim mFF As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFI = Periodo.FechaCorteInicial
                    mFF = Periodo.FechaCorteFinal
                Else
                    mFI = Periodo.FechaInicial
                    mFF = Periodo.FechaFinal
                End If
                If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                    mFI = Trabajador.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately. A captured counter contributes its own
                ' Cap1 to the Cap1 sum and its copied value to the Total sum. Under PagoVigencia
                ' "NO", c_DNOM later replaces DAUS with an eight-concept sum.
                Conceptos("DAUS").Cap1 = Conceptos("DIASF").Cap1 + Conceptos("DIASO").Cap1 + Conceptos("DIASP").Cap1 + Conceptos("DIASR").Cap1 + Conceptos("DIASS").Cap1
                Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paid-leave days (tipo 'C') from gdtAUSENTISMOSc. Unlike the gdtFALTAS counters, it
    ''' writes only Total and has no six-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            Dim Dias As Integer = 0

            If Conceptos("DIASC").Capturado Then
                Conceptos("DIASC").Total = Conceptos("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro2 As String
                    Dim mFI As Date
                    Dim mFF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFI = Periodo.FechaCorteInicial
                        mFF = Periodo.FechaCorteFinal
                    Else
                        mFI = Periodo.FechaInicial
                        mFF = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                        mFI = Trabajador.FechaUltimoMov
                    End If
                    Filtro2 = "(cve146='" & Trabajador.Clave.Trim & "')" _
                    & " and (fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "')" _
                    & " and (tipo ='C')"
                    Dias = gdtAUSENTISMOSc.Select(Filtro2).Length
                    ' Cap1 is not touched here, so after a calculation Cap1 still holds its
                    ' earlier value. c_DNOM reads DIASC only through Total.
                    Conceptos("DIASC").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rest days (tipo 'D') from gdtAUSENTISMOSc with the shared window rules, writing only
    ''' Total and applying no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            Dim Dias As Integer = 0

            If Conceptos("DDESC").Capturado Then
                Conceptos("DDESC").Total = Conceptos("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro2 As String
                    Dim mFI As Date
                    Dim mFF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFI = Periodo.FechaCorteInicial
                        mFF = Periodo.FechaCorteFinal
                    Else
                        mFI = Periodo.FechaInicial
                        mFF = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                        mFI = Trabajador.FechaUltimoMov
                    End If
                    Filtro2 = "(cve146='" & Trabajador.Clave.Trim & "')" _
                    & " and (fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "')" _
                    & " and (tipo ='D')"
                    ' Every matching rest-day row counts, however many fall in the window.
                    Dias = gdtAUSENTISMOSc.Select(Filtro2).Length
                    Conceptos("DDESC").Total = Dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rest-for-vacation days (tipo 'X') from gdtAUSENTISMOSc, writing only Total and
    ''' applying no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            Dim Dias As Integer = 0
            If Conceptos("DIASX").Capturado Then
                Conceptos("DIASX").Total = Conceptos("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Filtro2 As String
                    Dim mFI As Date
                    Dim mFF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFI = Periodo.FechaCorteInicial
                        mFF = Periodo.FechaCorteFinal
                    Else
                        mFI = Periodo.FechaInicial
                        mFF = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                        mFI = Trabajador.FechaUltimoMov
                    End If
                    Filtro2 = "(cve146='" & Trabajador.Clave.Trim & "')" _
                    & " and (fha194>='" & Format(mFI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFF, "dd/MM/yyyy") & "')" _
                    & " and (tipo ='X')"
                    Dias = gdtAUSENTISMOSc.Select(Filtro2).Length
                    Conceptos("DIASX").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES rows with CLAVE_AUSENTISMO 'V'. Unlike the other
    ''' counters, it runs whatever PagoVigencia holds, and it chooses its window by
    ''' TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCVE_CTA As String
            Dim Dias As Integer = 0
            If Conceptos("DVAC").Capturado Then
                Conceptos("DVAC").Total = Conceptos("DVAC").Cap1
            Else
                Dim Filtro2 As String
                Dim mFI As Date
                Dim mFF As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFI = Periodo.FechaCorteInicial
                    mFF = Periodo.FechaCorteFinal
                Else
                    mFI = Periodo.FechaInicial
                    mFF = Periodo.FechaFinal
                End If
                If Trabajador.FechaUltimoMov >= mFI And Trabajador.FechaUltimoMov <= mFF Then
                    mFI = Trabajador.FechaUltimoMov
                End If
                Filtro2 = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "')" _
                & " and (FECHA>='" & Format(mFI, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFF, "dd/MM/yyyy") & "')" _
                & " and (CLAVE_AUSENTISMO ='V')"
                ' The DVAC total set here is read by c_DNOM under both PagoVigencia branches, so
                ' it must be computed before c_DNOM. c_DIAS_DiasVacaciones also writes DVAC, and
                ' whichever runs last wins.
                Dias = gdtVACACIONES.Select(Filtro2).Length
                Conceptos("DVAC").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes payroll days (DNOM) from days worked minus vacations, paid leave and absences. It
    ''' reads the totals of DVAC, DIASC, SEPD and the eight absence concepts, so all of them must be
    ''' settled before the call.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mCVE_CTA As String
        Dim mDFALTA As Double = 0
        Dim mDAUSE As Double = 0
        Dim mDDESC As Double = 0
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            'SI SE CAPTURARON DIAS DE NOMINA
            If Conceptos("DNOM").Capturado Then
                ' A captured DNOM also becomes the DVIG total, so both concepts carry the same
                ' figure.
                Conceptos("DNOM").Total = Conceptos("DNOM").Cap1
                Conceptos("DVIG").Total = Conceptos("DNOM").Cap1
            Else
                'SI SE CAPTURARON DIAS DE VIGENCIA
                If Conceptos("DVIG").Capturado Then
                    ' A captured DVIG feeds DNOM through its Total, not its Cap1, so DVIG's Total
                    ' must already hold the captured value.
                    Conceptos("DNOM").Total = Conceptos("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' Under PagoVigencia "SI", absences are not subtracted, because mDFALTA
                        ' and mDDESC are still 0. With 15 days worked, DVAC 2 and SEPD 1, DNOM
                        ' comes to 15 - 2 - 0 + 1 = 14.
                        Conceptos("DNOM").Total = Trabajador.DiasTrabajados - Conceptos("DVAC").Total
                        mDAUSE = Conceptos("DNOM").Total
                        Conceptos("DNOM").Total = mDAUSE - (mDFALTA + mDDESC) + Conceptos("SEPD").Total
                    Else
                        ' Under PagoVigencia "NO", SEPD is added to days worked first, and then
                        ' vacation and paid-leave days are taken off. With 15 worked, SEPD 0, DVAC
                        ' 2 and DIASC 1, DNOM becomes 12 before absences are subtracted.
                        mDAUSE = Trabajador.DiasTrabajados + Conceptos("SEPD").Total
                        mDDESC = Conceptos("DVAC").Total + Conceptos("DIASC").Total
                        mDFALTA = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total +
                                  Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total +
                                  Conceptos("DIASR").Total + Conceptos("DIASS").Total
                        Conceptos("DNOM").Total = mDAUSE - mDDESC
                        ' Clamping here stops a negative intermediate value, before the absence
                        ' subtraction further down.
                        If Conceptos("DNOM").Total < 0 Then Conceptos("DNOM").Total = 0

                        ' Each absence concept's computed Total is copied into its Cap1, so later
                        ' steps see the same figure in both fields.
                        Conceptos("DIASF").Cap1 = Conceptos("DIASF").Total
                        Conceptos("DINCAP").Cap1 = Conceptos("DINCAP").Total
                        Conceptos("DIASM").Cap1 = Conceptos("DIASM").Total
                        Conceptos("DIAST").Cap1 = Conceptos("DIAST").Total
                        Conceptos("DIASO").Cap1 = Conceptos("DIASO").Total
                        Conceptos("DIASP").Cap1 = Conceptos("DIASP").Total
                        Conceptos("DIASR").Cap1 = Conceptos("DIASR").Total
                        Conceptos("DIASS").Cap1 = Conceptos("DIASS").Total
                        ' DAUS.Cap1 is rebuilt from the eight Cap1 values just aligned, which
                        ' include DINCAP, DIASM and DIAST as well as the five that c_DAUS sums.
                        Conceptos("DAUS").Cap1 = Conceptos("DINCAP").Cap1 + _
                                                 Conceptos("DIASM").Cap1 + _
                                                 Conceptos("DIAST").Cap1 + _
                                                 Conceptos("DIASF").Cap1 + _
                                                 Conceptos("DIASO").Cap1 + _
                                                 Conceptos("DIASP").Cap1 + _
                                                 Conceptos("DIASR").Cap1 + _
                                                 Conceptos("DIASS").Cap1

                        Conceptos("DAUS").Total = Conceptos("DINCAP").Total + _
                                                  Conceptos("DIASM").Total + _
                                                  Conceptos("DIAST").Total + _
                                                  Conceptos("DIASF").Total + _
                                                  Conceptos("DIASO").Total + _
                                                  Conceptos("DIASP").Total + _
                                                  Conceptos("DIASR").Total + _
                                                  Conceptos("DIASS").Total

                        ' The final DAUS Total is the eight-concept sum, and it replaces the
                        ' five-concept value c_DAUS may have stored.
                        Conceptos("DAUS").Total = Conceptos("DIASF").Total + _
                                                  Conceptos("DINCAP").Total + _
                                                  Conceptos("DIASM").Total + _
                                                  Conceptos("DIAST").Total + _
                                                  Conceptos("DIASO").Total + _
                                                  Conceptos("DIASP").Total + _
                                                  Conceptos("DIASR").Total + _
                                                  Conceptos("DIASS").Total
                        ' Continuing the example, DIASF 1 and DIAST 2 give a DAUS of 3, so DNOM
                        ' drops from 12 to 9.
                        Conceptos("DNOM").Total = Conceptos("DNOM").Total - Conceptos("DAUS").Total
                    End If
                End If
            End If
            ' The last clamp applies to every branch, including captured values, so DNOM is never
            ' left negative; a captured -1 becomes 0.
            If Conceptos("DNOM").Total < 0 Then Conceptos("DNOM").Total = 0
        Catch ex As Exception
            ' The message includes the worker key, so the failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the totals of the perception concepts listed in ConceptosPrevisionSocial into concept
    ''' 49, then sets EX49 to that sum capped at a limit of one daily base amount per payable day.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The payable days are DNOM plus DPEND, converted to Integer. Fractional day totals
            ' are therefore rounded by that conversion before the limit is computed.
            Dim DEQUINCENA As Integer = Conceptos("DNOM").Total + Conceptos("DPEND").Total
            Dim PREVISION As Double
            Dim KCONCEPTO As String
            Dim PREV As CLS_CONCEPTO
            ' The daily base is UMA_Diario when concept 49's AplicaUma is "SI", and
            ' SalarioMinimoDf otherwise. The product is truncated toward zero, so a base of 100.52
            ' over 15 days (1507.8) gives a limit of 1507.
            PREVISION = Decimal.Truncate(CDbl(IIf(Conceptos("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DEQUINCENA)
            For Each c As CLS_CONCEPTO In mCONCEPTOS
                KCONCEPTO = c.Clave.Trim & ","
                ' The list has spaces removed and a leading comma added, and each key is searched
                ' as ",KEY,". An entry therefore matches only when a comma follows it in the list.
                ' Only concepts whose TipoConcepto is "P" are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & KCONCEPTO) And (c.TipoConcepto.Trim = "P") Then
                    PREV = Conceptos("49")
                    ' Totals are added onto concept 49's existing Total, which this method does
                    ' not reset, so it must hold the intended starting amount before the loop.
                    PREV.Total += c.Total
                End If
            Next
            ' EX49 takes the accumulated 49 total, up to the PREVISION limit.
            If Conceptos("49").Total > PREVISION Then
                ' For example, a limit of 1500 against an accumulated 1800 gives EX49 1500, while
                ' an accumulated 1200 would pass through whole.
                Conceptos("EX49").Total = PREVISION
            Else
                Conceptos("EX49").Total = Conceptos("49").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the DVAC total from a captured value or from the worker's DiasVacaciones. It writes
    ''' only when the chosen source is non-zero or positive.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDIAS As Integer
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos("DVAC").Capturado Then
                ' A captured DVAC with Cap1 = 0 leaves Total at its earlier value instead of
                ' zeroing it.
                If Conceptos("DVAC").Cap1 <> 0 Then
                    Conceptos("DVAC").Total = Conceptos("DVAC").Cap1
                End If
            Else
                mDIAS = Trabajador.DiasVacaciones
                ' A zero or negative DiasVacaciones leaves DVAC's Total untouched, so a count
                ' stored earlier by c_DVAC survives.
                If mDIAS > 0 Then
                    Conceptos("DVAC").Total = mDIAS
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region
End Class
