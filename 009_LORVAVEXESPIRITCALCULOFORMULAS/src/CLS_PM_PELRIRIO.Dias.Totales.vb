' Computes the day counts and exemption totals of a payroll calculation for one worker and one
' period, writing each result into named entries of the concept collection instead of returning
' it. Most day methods first honor a captured value, copying Cap1 into Total and stopping;
' otherwise they count matching rows in an absence or vacation DataTable over a date window chosen
' by a global cut type and narrowed by the worker's FechaUltimoMov. Later methods read Totals
' written earlier, so absence and vacation days must be filled before DVIG, DNOM and the
' seventh-day entries, and perceptions with their Exento values before EXEN and its split. Global
' switches in gPARAMS02, chiefly PagoVigencia, pick the branch each method runs. Errors are shown
' in a message box and swallowed, leaving whatever was written up to that point.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Core
Imports CorePersonal
Imports CoreTiempos
Imports CorePagos
Imports CoreTablas
Imports System
Imports System.Data
Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sums five absence concepts into DAUS, both their Cap1 values and their Totals, so DIASF,
    ''' DIASO, DIASP, DIASR and DIASS must already be computed. It runs only when PagoVigencia is
    ''' exactly "NO"; any other value leaves DAUS untouched. Example: DIASF 1, DIASP 2 and the rest
    ''' 0 give DAUS.Total 3.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        '----------------------------------------------------------------------------------------------
                        'Obtener Dias de Ausentismos
                        '----------------------------------------------------------------------------------------------
                        If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function
                        Dim mFechaIni As Date
                        Dim mFechaFin As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaIni = mPERIODO.FechaCorteInicial
                            mFechaFin = mPERIODO.FechaCorteFinal
                        Else
                            mFechaIni = mPERIODO.FechaInicial
                            mFechaFin = mPERIODO.FechaFinal
                        End If

                        If (mTRABAJADOR.FechaUltimoMov >= mFechaIni) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                            mFechaIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        'PERIODO 2011-11B EN ADELANTE :

                        mCONCEPTOS!DAUS.Cap1 = mCONCEPTOS!DIASF.Cap1 + mCONCEPTOS!DIASO.Cap1 + mCONCEPTOS!DIASP.Cap1 + mCONCEPTOS!DIASR.Cap1 + mCONCEPTOS!DIASS.Cap1
                        mCONCEPTOS!DAUS.Total = mCONCEPTOS!DIASF.Total + mCONCEPTOS!DIASO.Total + mCONCEPTOS!DIASP.Total + mCONCEPTOS!DIASR.Total + mCONCEPTOS!DIASS.Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any failure is reported with the method name and not rethrown, so the calculation
            ' carries on with DAUS as it stands.
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts special permission days of type 'PE' from the worker's own absence table over the
    ''' period's regular start and end, without the PagoVigencia gate or cut-type choice that the
    ''' other absence counters apply.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Starts at zero so a worker with no absence table gets DPE.Total 0 rather than a stale
        ' value.
        Dim DPE As Integer = 0
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        '----------------------------------------------------------------------------------------------
                        'Obtener Dias de Permiso Especial
                        '----------------------------------------------------------------------------------------------

                        If mCONCEPTOS!DPE.Capturado Then
                            ' A captured value wins: Cap1 is copied into Total and the count below
                            ' is skipped.
                            mCONCEPTOS!DPE.Total = mCONCEPTOS!DPE.Cap1
                            Exit Function
                        End If

                        ' GetAusentismos may return Nothing; the check below then leaves DPE at 0.
                        Dim mTbl As DataTable = mTRABAJADOR.GetAusentismos
                        Dim mFiltro As String

                        If mTbl IsNot Nothing Then
                            ' Dates go in as # literals, which DataTable filter expressions read
                            ' month-first regardless of the machine's culture, hence MM/dd/yyyy.
                            ' Both ends are inclusive and each matching row counts as one day, so
                            ' a period from the 1st to the 15th with PE rows on the 3rd and 4th
                            ' gives 2.
                            mFiltro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                            DPE = mTbl.Select(mFiltro).Length
                        End If
                        mCONCEPTOS!DPE.Total = DPE

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-permission days as rows of tipo 'C' for this worker in the shared
    ''' gdtAUSENTISMOSc table within the window built below. Past the capture check it runs only
    ''' when PagoVigencia is "NO"; otherwise DIASC keeps its prior Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIASC As Integer = 0
                        '----------------------------------------------
                        'Obtener Dias de Permisos con Sueldo
                        '----------------------------------------------
                        If mCONCEPTOS!DIASC.Capturado Then
                            mCONCEPTOS!DIASC.Total = mCONCEPTOS!DIASC.Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                        Dim mFechaIni As Date
                        Dim mFechaFin As Date

                        ' TipoCorteAusentismo "A" selects the period's cut dates; any other value
                        ' selects its regular start and end.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaIni = .FechaCorteInicial
                            mFechaFin = .FechaCorteFinal
                        Else
                            mFechaIni = .FechaInicial
                            mFechaFin = .FechaFinal
                        End If

                        ' When FechaUltimoMov falls inside the window, inclusive at both ends, the
                        ' window starts on it instead; a window from the 1st to the 15th with
                        ' FechaUltimoMov on the 6th counts from the 6th to the 15th. A date
                        ' outside leaves the window whole.
                        If (mTRABAJADOR.FechaUltimoMov >= mFechaIni) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                            mFechaIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Filters on the worker key column cve146 and the date column fha194;
                        ' doubling apostrophes keeps a key containing one from ending the string
                        ' literal early. The bounds are written as day-first strings in quotes,
                        ' and both ends are inclusive.
                        Dim mSQL As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                        "(fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and " &
                        "fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and " &
                        "(tipo ='C')"

                        ' The result is the number of matching rows, not a sum of any quantity
                        ' column.
                        DIASC = gdtAUSENTISMOSc.Select(mSQL).Length

                        mCONCEPTOS!DIASC.Total = DIASC
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days the same way c_DIASC_DiasPermisoConSueldo counts paid permissions, with the
    ''' same capture check, PagoVigencia gate and window, but matching tipo 'D' and writing DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DDESC As Integer = 0
                        '----------------------------------------------
                        'Obtener Dias de Descanso
                        '----------------------------------------------
                        If mCONCEPTOS!DDESC.Capturado Then
                            mCONCEPTOS!DDESC.Total = mCONCEPTOS!DDESC.Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                        Dim mFechaIni As Date
                        Dim mFechaFin As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaIni = .FechaCorteInicial
                            mFechaFin = .FechaCorteFinal
                        Else
                            mFechaIni = .FechaInicial
                            mFechaFin = .FechaFinal
                        End If

                        If (mTRABAJADOR.FechaUltimoMov >= mFechaIni) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                            mFechaIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Only the tipo letter differs from the paid-permission filter; the same
                        ' day-first bounds and key escaping apply.
                        Dim mSQL As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                        "(fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and " &
                        "fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and " &
                        "(tipo ='D')"

                        DDESC = gdtAUSENTISMOSc.Select(mSQL).Length

                        mCONCEPTOS!DDESC.Total = DDESC
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting as c_DDESC_DiasDeDescanso, matching tipo 'X' and writing DIASX; a worker with
    ''' no 'X' rows in the window gets 0.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DIASX As Integer = 0
                        '----------------------------------------------
                        'Obtener Dias de Descanso x Vacaciones
                        '----------------------------------------------
                        If mCONCEPTOS!DIASX.Capturado Then
                            mCONCEPTOS!DIASX.Total = mCONCEPTOS!DIASX.Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

                        Dim mFechaIni As Date
                        Dim mFechaFin As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaIni = .FechaCorteInicial
                            mFechaFin = .FechaCorteFinal
                        Else
                            mFechaIni = .FechaInicial
                            mFechaFin = .FechaFinal
                        End If

                        If (mTRABAJADOR.FechaUltimoMov >= mFechaIni) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                            mFechaIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim mSQL As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                        "(fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and " &
                        "fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and " &
                        "(tipo ='X')"

                        DIASX = gdtAUSENTISMOSc.Select(mSQL).Length

                        mCONCEPTOS!DIASX.Total = DIASX
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES, a different table with its own column names, and
    ''' unlike the absence counters it runs whatever PagoVigencia holds. Only rows with
    ''' CLAVE_AUSENTISMO 'V' count.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TOT_DVAC As Integer = 0
                        '----------------------------------------------------------------------------------------------
                        'Obtener Dias de Vacaciones
                        '----------------------------------------------------------------------------------------------

                        If mCONCEPTOS!DVAC.Capturado Then
                            mCONCEPTOS!DVAC.Total = mCONCEPTOS!DVAC.Cap1
                            Exit Function
                        End If

                        Dim mFechaIni As Date
                        Dim mFechaFin As Date

                        ' The window follows TipoCorteVacaciones, a switch separate from the
                        ' absence cut type, so vacations and absences can be cut on different
                        ' dates.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            mFechaIni = .FechaCorteInicial
                            mFechaFin = .FechaCorteFinal
                        Else
                            mFechaIni = .FechaInicial
                            mFechaFin = .FechaFinal
                        End If

                        If (mTRABAJADOR.FechaUltimoMov >= mFechaIni) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                            mFechaIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim mSQL As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                     "(FECHA>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and " &
                                     "FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and " &
                                     "(CLAVE_AUSENTISMO ='V')"

                        ' Each matching row counts as one day; 'V' rows on the 8th, 9th and 10th
                        ' inside the window give DVAC 3.
                        TOT_DVAC = gdtVACACIONES.Select(mSQL).Length

                        mCONCEPTOS!DVAC.Total = TOT_DVAC
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts advance vacation days from gdtVACACIONESANTI, filtering by worker key and
    ''' CLAVE_AUSENTISMO 'V' with no date bounds, so every matching row for the worker in that table
    ''' counts.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TOT_DVAA As Integer = 0
                        '----------------------------------------------------------------------------------------------
                        'Obtener Dias de Vacaciones Anticipadas
                        '----------------------------------------------------------------------------------------------

                        If mCONCEPTOS!DVAA.Capturado Then
                            mCONCEPTOS!DVAA.Total = mCONCEPTOS!DVAA.Cap1
                            Exit Function
                        End If

                        Dim mFechaIni As Date
                        Dim mFechaFin As Date

                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            mFechaIni = .FechaCorteInicial
                            mFechaFin = .FechaCorteFinal
                        Else
                            mFechaIni = .FechaInicial
                            mFechaFin = .FechaFinal
                        End If

                        If (mTRABAJADOR.FechaUltimoMov >= mFechaIni) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                            mFechaIni = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim mSQL As String = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                          "(CLAVE_AUSENTISMO ='V')"

                        TOT_DVAA = gdtVACACIONESANTI.Select(mSQL).Length

                        ' Unlike the other counters, the count is also written into Cap1, so both
                        ' fields hold it; c_SEPVA_SepDiaVacAnticipadas later reads DVAA.Total.
                        mCONCEPTOS!DVAA.Cap1 = TOT_DVAA
                        mCONCEPTOS!DVAA.Total = TOT_DVAA
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG from the worker's DiasTrabajados less vacation, paid-permission and DPXP days,
    ''' all read from Totals already in the collection. Example: DiasTrabajados 15, DVAC 2, DIASC 1
    ''' and DPXP 0 give DVIG 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mPERIODO2 As CLS_PERIODO
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS

        Dim DVIG As Double = 0 'Dias trabajados
        Dim DAUS As Double = 0
        Try
            mTRABAJADOR2 = mTRABAJADOR
            mPERIODO2 = mPERIODO
            mCONCEPTOS2 = mCONCEPTOS

            With mTRABAJADOR2
                With mPERIODO2
                    With mCONCEPTOS2
                        '----------------------------------------------
                        'Dias trabajados
                        '----------------------------------------------
                        If !DVIG.Capturado Then
                            !DVIG.Total = !DVIG.Cap1
                            Exit Function
                        End If

                        DVIG = !DVAC.Total + !DIASC.Total + !DPXP.Total
                        ' DAUS sums the same five absence concepts as c_DAUS_DiasDeAusentismos,
                        ' but here only to test the rule below; it is not subtracted from DVIG.
                        DAUS = !DIASF.Total + !DIASO.Total + !DIASP.Total + !DIASR.Total + !DIASS.Total

                        !DVIG.Total = mTRABAJADOR2.DiasTrabajados - DVIG

                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' For a period whose Categoria starts with "Q", 15 or more absence
                            ' days set DVIG to 15, replacing the subtraction above; with fewer
                            ' absence days the subtracted value stands.
                            If Mid(mPERIODO2.Categoria, 1, 1) = "Q" And DAUS >= 15 Then
                                !DVIG.Total = 15
                            End If
                        End If

                        ' More vacation and permission days than DiasTrabajados would give a
                        ' negative count, e.g. 5 - 7 = -2, which becomes 0.
                        If !DVIG.Total < 0 Then !DVIG.Total = 0
                    End With
                End With
            End With

        Catch ex As Exception
            ' The worker key is included in the message so it shows which worker failed.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DNOM by one of three routes: a captured DNOM, which also overwrites DVIG.Total; a
    ''' captured DVIG, which DNOM copies; or a computation chosen by PagoVigencia. A final clamp
    ''' keeps DNOM at or above 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS
        Dim SUMA_VACACIONES As Double = 0
        Dim SUMA_OTROS As Double = 0
        Dim DIAS_TOTAL As Double = 0

        Try
            mTRABAJADOR2 = mTRABAJADOR
            mCONCEPTOS2 = mCONCEPTOS

            With mTRABAJADOR2
                With mCONCEPTOS2
                    '----------------------------------------------
                    'Obtener Dias de Nomina
                    ' para periodos nuevos esta formula se desplaza
                    ' a antes del calculo de PAGO
                    '----------------------------------------------
                    If !DNOM.Capturado Then
                        !DNOM.Total = !DNOM.Cap1
                        !DVIG.Total = !DNOM.Cap1
                    Else
                        ' Reached only when DNOM is not captured; the test is on DVIG.Capturado,
                        ' so a DVIG computed by c_DVIG_DiasTrabajados does not take this route.
                        If !DVIG.Capturado Then
                            !DNOM.Total = !DVIG.Total
                        ElseIf gPARAMS02.PagoVigencia = "SI" Then
                            !DNOM.Total = mTRABAJADOR2.DiasTrabajados - !DVAC.Total
                            ' SUMA_VACACIONES and DIAS_TOTAL are still 0 on this path, so the next
                            ' line reduces to DiasTrabajados - DVAC + SEPD; 15 - 2 + 2.5 gives
                            ' 15.5.
                            SUMA_OTROS = !DNOM.Total
                            !DNOM.Total = SUMA_OTROS - (SUMA_VACACIONES + DIAS_TOTAL) + !SEPD.Total
                        Else
                            'Normal
                            SUMA_OTROS = mTRABAJADOR2.DiasTrabajados + !SEPD.Total
                            ' The normal path subtracts vacation and paid permission from worked
                            ' days plus the seventh day, clamps, then subtracts all eight absence
                            ' kinds. Example: DiasTrabajados 15, SEPD 2.5, DVAC 3 and DIASC 0 give
                            ' 14.5; with DIASF 1 and DINCAP 2, DAUS is 3 and DNOM 11.5.
                            SUMA_VACACIONES = !DVAC.Total + !DIASC.Total
                            ' These are the eight absences used for DAUS below, three more than
                            ' c_DAUS_DiasDeAusentismos sums: DINCAP, DIASM and DIAST. After the
                            ' first clamp each of the eight Totals is also copied into its Cap1,
                            ' so both fields agree before DAUS is rebuilt.
                            DIAS_TOTAL = !DIASF.Total + !DINCAP.Total + !DIASM.Total + !DIAST.Total + !DIASO.Total + !DIASP.Total + !DIASR.Total + !DIASS.Total

                            !DNOM.Total = SUMA_OTROS - SUMA_VACACIONES
                            'CAMBIO AGOSTO 2010
                            If !DNOM.Total < 0 Then !DNOM.Total = 0
                            !DIASF.Cap1 = !DIASF.Total
                            !DINCAP.Cap1 = !DINCAP.Total
                            !DIASM.Cap1 = !DIASM.Total
                            !DIAST.Cap1 = !DIAST.Total
                            !DIASO.Cap1 = !DIASO.Total
                            !DIASP.Cap1 = !DIASP.Total
                            !DIASR.Cap1 = !DIASR.Total
                            !DIASS.Cap1 = !DIASS.Total

                            !DAUS.Cap1 = !DINCAP.Cap1 + !DIASM.Cap1 + !DIAST.Cap1 + !DIASF.Cap1 + !DIASO.Cap1 + !DIASP.Cap1 + !DIASR.Cap1 + !DIASS.Cap1
                            !DAUS.Total = !DINCAP.Total + !DIASM.Total + !DIAST.Total + !DIASF.Total + !DIASO.Total + !DIASP.Total + !DIASR.Total + !DIASS.Total
                            !DAUS.Total = !DIASF.Total + !DINCAP.Total + !DIASM.Total + !DIAST.Total + !DIASO.Total + !DIASP.Total + !DIASR.Total + !DIASS.Total
                            !DNOM.Total = !DNOM.Total - !DAUS.Total
                        End If
                    End If
                    ' Final clamp for every route, including a captured negative Cap1.
                    If !DNOM.Total < 0 Then !DNOM.Total = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD to one sixth of DNOM when PagoVigencia is "NO" and of DVIG otherwise, so the
    ''' chosen entry must be filled first; DNOM 12 gives SEPD 2. When PagoVigencia is "NO" it then
    ''' rebuilds DAUS.Total from the eight absence concepts, whether or not SEPD was captured.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc

        Try
            mTRABAJADOR2 = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    '----------------------------------------------
                    'Determinacion de dias de septimo de pago directo
                    ' En calculo por periodo normal
                    '----------------------------------------------
                    If !SEPD.Capturado Then
                        !SEPD.Total = !SEPD.Cap1
                    Else
                        ' Object holds the Double quotient; CDbl writes Cap1 as a Double, and
                        ' Total receives the same value through late binding under Option Strict
                        ' Off.
                        Dim mSepd As Object
                        If gPARAMS02.PagoVigencia = "NO" Then
                            mSepd = (!DNOM.Total / 6)
                        Else
                            mSepd = (!DVIG.Total / 6)
                        End If
                        !SEPD.Cap1 = CDbl(mSepd)
                        !SEPD.Total = mSepd
                        ' The 7-day test runs after the division, so for a period of exactly 7
                        ' Dias the computed share is discarded; DNOM 6 gives 1, then 0.
                        If mPERIODO.Dias = 7 Then
                            !SEPD.Cap1 = 0
                            !SEPD.Total = 0
                        End If
                    End If
                End With
            End With

            ' This step sits outside the capture check, so a captured SEPD still gets DAUS
            ' refreshed.
            If gPARAMS02.PagoVigencia = "NO" Then
                With mCONCEPTOS
                    !DAUS.Total = !DIASF.Total + !DINCAP.Total + !DIASM.Total + !DIAST.Total + !DIASO.Total + !DIASP.Total + !DIASR.Total + !DIASS.Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPVA to one sixth of DVAA.Total, so c_DVAA_DiasDeVacAnticipadas must run first; DVAA 3
    ''' gives SEPVA 0.5. Unlike c_SEPD_SeptimoDia there is no 7-day override, and Cap1 is left as it
    ''' was.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc

        Try
            mTRABAJADOR2 = mTRABAJADOR
            With mCONCEPTOS
                '----------------------------------------------
                'Determinacion de dias de septimo de pago directo
                ' En calculo por periodo normal
                '----------------------------------------------
                If !SEPVA.Capturado Then
                    !SEPVA.Total = !SEPVA.Cap1
                    Exit Function
                End If
                !SEPVA.Total = !DVAA.Total / 6
            End With

        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Total of each perception whose key is in the comma-separated
    ''' ConceptosPrevisionSocial list into concept "49", then copies that sum into EX49. Spaces are
    ''' removed from the list first, so "10, 12" matches keys 10 and 12. The sum builds on whatever
    ''' 49.Total holds on entry.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                    Dim mClave As String = "," & mCONCEPTO.Clave.Trim & ","
                    ' InStr gives the match position or 0, and under Option Strict Off "And"
                    ' with the Boolean works bitwise. A nonzero position And True stays
                    ' nonzero, so only a listed perception ("P") passes. The commas around
                    ' the key and the list match whole entries of the comma-separated list.
                    If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", mClave) And (mCONCEPTO.TipoConcepto.Trim = "P")) Then
                        mCONCEPTOS("49").Total += mCONCEPTO.Total
                    End If
                Next mCONCEPTO
                '---------------------------------------------------
                'Conceptos que pasan a EXEN
                !EX49.Total = mCONCEPTOS("49").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds EXEN as the sum of Exento over every perception with a nonzero Total, plus concept 49
    ''' whatever its type or Total. With Boolean operands under Option Strict Off, And and Or act
    ''' logically but always evaluate both sides. Example: perceptions with Exento 100 and 50 and a
    ''' 49 with Exento 30 give EXEN 180.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTotalExento As Double

            mTotalExento = 0
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    mTotalExento += mCONCEPTO.Exento
                End If
            Next mCONCEPTO
            ' Assigned, not added, so EXEN is rebuilt from scratch on each call.
            mCONCEPTOS("EXEN").Total = mTotalExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part, EXDED, at FactorSubcidio percent, and the remainder,
    ''' EXNDE; FactorSubcidio 30 with EXEN 1000 gives 300 and 700. A factor of 0 exits before
    ''' writing and leaves both entries as they were. EXEN must already be set by
    ''' c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio = 0 Then Exit Function
                Dim mFact As Double = gPARAMS02.FactorSubcidio / 100
                Dim mDeducible As Double = !EXEN.Total * mFact
                Dim mExento As Double = !EXEN.Total - mDeducible
                !EXDED.Total = mDeducible
                !EXNDE.Total = mExento
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the same three objects to MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_ for the taxable
    ''' perception; this wrapper only adds its own name to any error message.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

End Class
