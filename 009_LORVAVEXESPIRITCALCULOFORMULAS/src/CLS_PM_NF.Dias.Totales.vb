' Computes the day-count and exemption concepts of one worker's payroll for a period, writing each
' result into the Total (and sometimes Cap1) of a concept held in the shared concept collection.
' Each method first honours a captured value: when a concept is marked Capturado, its Cap1 becomes
' its Total and nothing is counted. Otherwise, absence days are counted as matching rows in shared
' DataTables (gdtFALTAS, gdtAUSENTISMOSc, gdtVACACIONES, gdtVACACIONESANTI) inside a date window,
' and the gPARAMS02 settings choose the window and branches. Later methods read the Totals written
' by earlier ones, so the call order matters: absence counts before DAUS, DVIG and DNOM, DVAA
' before SEPVA, and 49 before EXEN before the EXDED/EXNDE split. Every method catches its own
' exceptions and shows them in a MessageBox, so a failure leaves the collection partly updated and
' the run goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math

Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts suspension days ('S' rows in gdtFALTAS) for the worker and stores them in both Cap1
    ''' and Total of DIASS, so later sums that read either field see the count.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            ' A captured value wins: Cap1 is copied to Total and no rows are counted, whatever the
            ' settings.
            If gCONCEPTOS.Item("DIASS").Capturado Then
                gCONCEPTOS.Item("DIASS").Total = gCONCEPTOS.Item("DIASS").Cap1
            Else
                ' Days are counted only when PagoVigencia is "NO"; under any other setting, DIASS
                ' keeps whatever values it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Where As String
                    Dim dFechaI As DateTime
                    Dim dFechaF As DateTime
                    ' Setting "A" takes the period's cut-off dates as the window; any other value
                    ' takes the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = gPERIODO.FechaCorteInicial
                        dFechaF = gPERIODO.FechaCorteFinal
                    Else
                        dFechaI = gPERIODO.FechaInicial
                        dFechaF = gPERIODO.FechaFinal
                    End If

                    ' If the worker's last movement date falls inside the window, the window
                    ' starts there instead; e.g. a window of 01/03–15/03 with a movement on 05/03
                    ' counts only 05/03–15/03, while a movement outside the window leaves it
                    ' unchanged.
                    If gTRABAJADOR.FechaUltimoMov >= dFechaI And gTRABAJADOR.FechaUltimoMov <= dFechaF Then
                        dFechaI = gTRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter matches the worker key in cve146, dates in fha194 within the
                    ' window (written as quoted dd/MM/yyyy text), and type 'S'.
                    Where = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                            "(fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='S')"
                    ' Each matching row counts as one day, so duplicate rows for the same date
                    ' each add a day.
                    DIAS = gdtFALTAS.Select(Where).Length

                    ' For payroll type "1" the count is capped at 6; e.g. 8 matching rows give 6,
                    ' and 4 rows stay 4.
                    If gTRABAJADOR.ClaveTipoNomina.Trim = "1" And DIAS > 6 Then DIAS = 6

                    gCONCEPTOS.Item("DIASS").Cap1 = DIAS
                    gCONCEPTOS.Item("DIASS").Total = DIAS
                End If
            End If
        Catch ex As Exception
            ' The error is shown and the function still returns normally, with DIASS left as it
            ' was before the failing step.
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the individual absence concepts into DAUS, so DIASF, DIASO, DIASP, DIASR and DIASS
    ''' must be computed before it is called.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            ' With any setting other than "NO", DAUS is left untouched here; c_DNOM_DiasDeNomina
            ' and c_SEPD_SeptimoDia also write DAUS.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dFechaI As DateTime
                Dim dFechaF As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dFechaI = gPERIODO.FechaCorteInicial
                    dFechaF = gPERIODO.FechaCorteFinal
                Else
                    dFechaI = gPERIODO.FechaInicial
                    dFechaF = gPERIODO.FechaFinal
                End If

                If gTRABAJADOR.FechaUltimoMov >= dFechaI And gTRABAJADOR.FechaUltimoMov <= dFechaF Then
                    dFechaI = gTRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately, so a concept whose Cap1 was never filled
                ' adds its old Cap1 to DAUS.Cap1 while its Total still counts; e.g. DIASF 2 and
                ' DIASS 1 with the others 0 give DAUS Total 3.
                gCONCEPTOS.Item("DAUS").Cap1 = gCONCEPTOS.Item("DIASF").Cap1 _
                                               + gCONCEPTOS.Item("DIASO").Cap1 _
                                               + gCONCEPTOS.Item("DIASP").Cap1 _
                                               + gCONCEPTOS.Item("DIASR").Cap1 _
                                               + gCONCEPTOS.Item("DIASS").Cap1
                gCONCEPTOS.Item("DAUS").Total = gCONCEPTOS.Item("DIASF").Total _
                                              + gCONCEPTOS.Item("DIASO").Total _
                                              + gCONCEPTOS.Item("DIASP").Total _
                                              + gCONCEPTOS.Item("DIASR").Total _
                                              + gCONCEPTOS.Item("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts special-permit days ('PE' rows) from the worker's own absence table within the
    ''' period's start and end dates; unlike the other counters, it does not look at PagoVigencia,
    ''' the cut-off dates or the last-movement date.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim gTABAUSENTISMOS As DataTable
            Dim Where As String
            Dim Dias As Integer = 0
            If gCONCEPTOS.Item("DPE").Capturado Then
                gCONCEPTOS.Item("DPE").Total = gCONCEPTOS.Item("DPE").Cap1
            Else
                gTABAUSENTISMOS = gTRABAJADOR.GetAusentismos()
                If gTABAUSENTISMOS IsNot Nothing Then
                    ' Dates are written as #MM/dd/yyyy# literals, which DataTable expressions read
                    ' as dates, so fecha_ausentismo is compared as a date here.
                    Where = "(fecha_ausentismo>=#" & Format(gPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(gPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    Dias = gTABAUSENTISMOS.Select(Where).Length
                End If
                ' When the worker has no absence table, Dias stays 0, so DPE.Total becomes 0
                ' rather than keeping an earlier value.
                gCONCEPTOS.Item("DPE").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-permit days ('C' rows in gdtAUSENTISMOSc) with the same window rules as DIASS,
    ''' but without a day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                            ByVal mPERIODO As CLS_PERIODO,
                                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim DIAS As Integer = 0
            If gCONCEPTOS.Item("DIASC").Capturado Then
                gCONCEPTOS.Item("DIASC").Total = gCONCEPTOS.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Where As String
                    Dim dFechaI As DateTime
                    Dim dFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = gPERIODO.FechaCorteInicial
                        dFechaF = gPERIODO.FechaCorteFinal
                    Else
                        dFechaI = gPERIODO.FechaInicial
                        dFechaF = gPERIODO.FechaFinal
                    End If

                    If gTRABAJADOR.FechaUltimoMov >= dFechaI And gTRABAJADOR.FechaUltimoMov <= dFechaF Then
                        dFechaI = gTRABAJADOR.FechaUltimoMov
                    End If

                    Where = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                            "(fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' Only Total is written; DIASC.Cap1 keeps whatever it held before.
                    DIAS = gdtAUSENTISMOSc.Select(Where).Length
                    gCONCEPTOS.Item("DIASC").Total = DIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days ('D' rows in gdtAUSENTISMOSc) with the same window rules as DIASC, writing
    ''' only DDESC.Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            If gCONCEPTOS.Item("DDESC").Capturado Then
                gCONCEPTOS.Item("DDESC").Total = gCONCEPTOS.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Where As String
                    Dim dFechaI As DateTime
                    Dim dFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = gPERIODO.FechaCorteInicial
                        dFechaF = gPERIODO.FechaCorteFinal
                    Else
                        dFechaI = gPERIODO.FechaInicial
                        dFechaF = gPERIODO.FechaFinal
                    End If

                    If gTRABAJADOR.FechaUltimoMov >= dFechaI And gTRABAJADOR.FechaUltimoMov <= dFechaF Then
                        dFechaI = gTRABAJADOR.FechaUltimoMov
                    End If

                    Where = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                            "(fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='D')"
                    Dias = gdtAUSENTISMOSc.Select(Where).Length
                    gCONCEPTOS.Item("DDESC").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest-for-vacation days ('X' rows in gdtAUSENTISMOSc) with the same window rules,
    ''' writing only DIASX.Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            If gCONCEPTOS.Item("DIASX").Capturado Then
                gCONCEPTOS.Item("DIASX").Total = gCONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Where As String
                    Dim dFechaI As DateTime
                    Dim dFechaF As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaI = gPERIODO.FechaCorteInicial
                        dFechaF = gPERIODO.FechaCorteFinal
                    Else
                        dFechaI = gPERIODO.FechaInicial
                        dFechaF = gPERIODO.FechaFinal
                    End If

                    If gTRABAJADOR.FechaUltimoMov >= dFechaI And gTRABAJADOR.FechaUltimoMov <= dFechaF Then
                        dFechaI = gTRABAJADOR.FechaUltimoMov
                    End If

                    Where = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                            "(fha194>='" & Format(dFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaF, "dd/MM/yyyy") & "') and (tipo ='X')"
                    Dias = gdtAUSENTISMOSc.Select(Where).Length
                    gCONCEPTOS.Item("DIASX").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days ('V' rows in gdtVACACIONES) and, unlike the absence counters, runs
    ''' under every PagoVigencia setting.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0
            If gCONCEPTOS.Item("DVAC").Capturado Then
                gCONCEPTOS.Item("DVAC").Total = gCONCEPTOS.Item("DVAC").Cap1
            Else
                Dim Where As String
                Dim dFechaInicio As DateTime
                Dim dFechaFinal As DateTime

                ' The window comes from TipoCorteVacaciones, not TipoCorteAusentismo, so vacations
                ' and absences can use different date ranges.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    dFechaInicio = gPERIODO.FechaCorteInicial
                    dFechaFinal = gPERIODO.FechaCorteFinal
                Else
                    dFechaInicio = gPERIODO.FechaInicial
                    dFechaFinal = gPERIODO.FechaFinal
                End If

                ' A last-movement date inside the window moves its start forward, exactly as in
                ' the absence counters.
                If gTRABAJADOR.FechaUltimoMov >= dFechaInicio And gTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                    dFechaInicio = gTRABAJADOR.FechaUltimoMov
                End If

                ' This table uses its own column names: CLAVE_TRABAJADOR, FECHA and
                ' CLAVE_AUSENTISMO.
                Where = "(CLAVE_TRABAJADOR='" & gTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(dFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                Dias = gdtVACACIONES.Select(Where).Length
                gCONCEPTOS.Item("DVAC").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts advance-vacation rows in gdtVACACIONESANTI and stores the count in both Cap1 and
    ''' Total of DVAA, which c_SEPVA_SepDiaVacAnticipadas later divides.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0
            If gCONCEPTOS.Item("DVAA").Capturado Then
                gCONCEPTOS.Item("DVAA").Total = gCONCEPTOS.Item("DVAA").Cap1
            Else
                Dim Where As String
                Dim dFechaInicio As DateTime
                Dim dFechaFinal As DateTime

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    dFechaInicio = gPERIODO.FechaCorteInicial
                    dFechaFinal = gPERIODO.FechaCorteFinal
                Else
                    dFechaInicio = gPERIODO.FechaInicial
                    dFechaFinal = gPERIODO.FechaFinal
                End If

                If gTRABAJADOR.FechaUltimoMov >= dFechaInicio And gTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                    dFechaInicio = gTRABAJADOR.FechaUltimoMov
                End If

                ' The filter has no date condition, so every 'V' row for the worker in the table
                ' counts, whatever the window computed above.
                Where = "(CLAVE_TRABAJADOR = '" & gTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                Dias = gdtVACACIONESANTI.Select(Where).Length
                gCONCEPTOS.Item("DVAA").Cap1 = Dias
                gCONCEPTOS.Item("DVAA").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives the days in force (DVIG) as the worker's worked days minus vacation, paid-permit and
    ''' DPXP days; it therefore needs DVAC, DIASC and DPXP already computed.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vDias_No_Trabajados As Double = 0
        Dim sAusentismos As Double = 0

        Try
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS

            If gCONCEPTOS.Item("DVIG").Capturado Then
                gCONCEPTOS.Item("DVIG").Total = gCONCEPTOS.Item("DVIG").Cap1
            Else
                ' These three concepts reduce DVIG directly.
                sAusentismos = gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("DIASC").Total + gCONCEPTOS.Item("DPXP").Total
                ' These five are summed only to test the fortnight rule below; they are not
                ' subtracted.
                vDias_No_Trabajados = gCONCEPTOS.Item("DIASF").Total + gCONCEPTOS.Item("DIASO").Total + gCONCEPTOS.Item("DIASP").Total + gCONCEPTOS.Item("DIASR").Total + gCONCEPTOS.Item("DIASS").Total

                ' Example: DiasTrabajados 15, DVAC 3, DIASC 1, DPXP 0 give DVIG 11.
                gCONCEPTOS.Item("DVIG").Total = gTRABAJADOR.DiasTrabajados - (sAusentismos)

                ' In a period whose category starts with "Q", under "NO", 15 or more of the
                ' absence days above force DVIG to 15, replacing the subtraction result.
                If gPARAMS02.PagoVigencia = "NO" AndAlso
                   (Mid(gPERIODO.Categoria, 1, 1) = "Q" And vDias_No_Trabajados >= 15) Then
                    gCONCEPTOS.Item("DVIG").Total = 15
                End If

                ' Negative results, e.g. 2 worked days with 3 vacation days, are clamped to 0.
                If gCONCEPTOS.Item("DVIG").Total < 0 Then
                    gCONCEPTOS.Item("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The worker key in the message comes from gTRABAJADOR, which is assigned inside the
            ' Try as its first step.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives payroll days (DNOM) from worked days, the seventh-day concept SEPD and the vacation
    ''' and absence concepts, and on the "NO" path also refreshes the Cap1 copies and the DAUS
    ''' totals.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim vDias_Trabajados As Double = 0
        Dim vDias_Vacaciones As Double = 0
        Dim vDias_Ausentismos As Double = 0


        Try
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG.Total, so both concepts carry the same captured
            ' value.
            If gCONCEPTOS.Item("DNOM").Capturado Then
                gCONCEPTOS.Item("DNOM").Total = gCONCEPTOS.Item("DNOM").Cap1
                gCONCEPTOS.Item("DVIG").Total = gCONCEPTOS.Item("DNOM").Cap1
            Else
                ' A captured DVIG is used as DNOM unchanged, skipping every subtraction.
                If gCONCEPTOS.Item("DVIG").Capturado Then
                    gCONCEPTOS.Item("DNOM").Total = gCONCEPTOS.Item("DVIG").Total
                Else
                    ' Under "SI", the two sums stay at 0, so the result is DiasTrabajados − DVAC +
                    ' SEPD; e.g. 15 − 2 + 2.5 gives 14.5.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        gCONCEPTOS.Item("DNOM").Total = gTRABAJADOR.DiasTrabajados - gCONCEPTOS.Item("DVAC").Total
                        vDias_Trabajados = gCONCEPTOS.Item("DNOM").Total
                        gCONCEPTOS.Item("DNOM").Total = vDias_Trabajados - (vDias_Vacaciones + vDias_Ausentismos) + gCONCEPTOS.Item("SEPD").Total
                    Else
                        ' Under any setting other than "SI", SEPD is added to the worked days
                        ' before vacations and absences are taken off.
                        vDias_Trabajados = gTRABAJADOR.DiasTrabajados + gCONCEPTOS.Item("SEPD").Total
                        vDias_Vacaciones = gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("DIASC").Total
                        vDias_Ausentismos = gCONCEPTOS.Item("DIASF").Total _
                                          + gCONCEPTOS.Item("DINCAP").Total _
                                          + gCONCEPTOS.Item("DIASM").Total _
                                          + gCONCEPTOS.Item("DIAST").Total _
                                          + gCONCEPTOS.Item("DIASO").Total _
                                          + gCONCEPTOS.Item("DIASP").Total _
                                          + gCONCEPTOS.Item("DIASR").Total _
                                          + gCONCEPTOS.Item("DIASS").Total

                        ' The intermediate value is clamped at 0 before the absences are
                        ' subtracted; the final clamp below handles the result after they are.
                        gCONCEPTOS.Item("DNOM").Total = vDias_Trabajados - vDias_Vacaciones


                        If gCONCEPTOS.Item("DNOM").Total < 0 Then
                            gCONCEPTOS.Item("DNOM").Total = 0
                        End If

                        ' Each absence Total is copied into its Cap1, so the DAUS.Cap1 sum below
                        ' matches the Totals used here.
                        gCONCEPTOS.Item("DIASF").Cap1 = gCONCEPTOS.Item("DIASF").Total
                        gCONCEPTOS.Item("DINCAP").Cap1 = gCONCEPTOS.Item("DINCAP").Total
                        gCONCEPTOS.Item("DIASM").Cap1 = gCONCEPTOS.Item("DIASM").Total
                        gCONCEPTOS.Item("DIAST").Cap1 = gCONCEPTOS.Item("DIAST").Total
                        gCONCEPTOS.Item("DIASO").Cap1 = gCONCEPTOS.Item("DIASO").Total
                        gCONCEPTOS.Item("DIASP").Cap1 = gCONCEPTOS.Item("DIASP").Total
                        gCONCEPTOS.Item("DIASR").Cap1 = gCONCEPTOS.Item("DIASR").Total
                        gCONCEPTOS.Item("DIASS").Cap1 = gCONCEPTOS.Item("DIASS").Total

                        ' DAUS here includes DINCAP, DIASM and DIAST, which
                        ' c_DAUS_DiasDeAusentismos does not sum.
                        gCONCEPTOS.Item("DAUS").Cap1 = gCONCEPTOS.Item("DINCAP").Cap1 + gCONCEPTOS.Item("DIASM").Cap1 _
                                                     + gCONCEPTOS.Item("DIAST").Cap1 + gCONCEPTOS.Item("DIASF").Cap1 _
                                                     + gCONCEPTOS.Item("DIASO").Cap1 + gCONCEPTOS.Item("DIASP").Cap1 _
                                                     + gCONCEPTOS.Item("DIASR").Cap1 + gCONCEPTOS.Item("DIASS").Cap1

                        gCONCEPTOS.Item("DAUS").Total = gCONCEPTOS.Item("DINCAP").Total + gCONCEPTOS.Item("DIASM").Total _
                                                      + gCONCEPTOS.Item("DIAST").Total + gCONCEPTOS.Item("DIASF").Total _
                                                      + gCONCEPTOS.Item("DIASO").Total + gCONCEPTOS.Item("DIASP").Total _
                                                      + gCONCEPTOS.Item("DIASR").Total + gCONCEPTOS.Item("DIASS").Total

                        ' This sum of the same eight Totals replaces the value just written, so
                        ' DAUS.Total comes out the same.
                        gCONCEPTOS.Item("DAUS").Total = gCONCEPTOS.Item("DIASF").Total + gCONCEPTOS.Item("DINCAP").Total + gCONCEPTOS.Item("DIASM").Total _
                                                      + gCONCEPTOS.Item("DIAST").Total + gCONCEPTOS.Item("DIASO").Total + gCONCEPTOS.Item("DIASP").Total _
                                                      + gCONCEPTOS.Item("DIASR").Total + gCONCEPTOS.Item("DIASS").Total

                        ' Example: DiasTrabajados 6 + SEPD 1 − DVAC 2 − DIASC 0 gives 5; with DAUS
                        ' 1, DNOM becomes 4.
                        gCONCEPTOS.Item("DNOM").Total = gCONCEPTOS.Item("DNOM").Total - gCONCEPTOS.Item("DAUS").Total

                    End If
                End If
            End If
            ' Applied on every path, captured values included, so DNOM.Total never ends below 0.
            If gCONCEPTOS.Item("DNOM").Total < 0 Then
                gCONCEPTOS.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the seventh-day share SEPD as one sixth of DNOM under "NO" or of DVIG otherwise;
    ''' since DNOM also reads SEPD, the caller's order decides which value each one sees.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim Valor As Object
        Try
            gTRABAJADOR = mTRABAJADOR
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gCONCEPTOS.Item("SEPD").Capturado Then
                gCONCEPTOS.Item("SEPD").Total = gCONCEPTOS.Item("SEPD").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Example: DNOM 6 gives SEPD 1, and DNOM 4 gives about 0.667; the value is not
                    ' rounded.
                    Valor = gCONCEPTOS.Item("DNOM").Total / 6
                Else
                    Valor = gCONCEPTOS.Item("DVIG").Total / 6
                End If

                ' Cap1 and Total both take the same value, so later Cap1-based sums include it.
                gCONCEPTOS.Item("SEPD").Cap1 = CDbl(Valor)
                gCONCEPTOS.Item("SEPD").Total = CDbl(Valor)

                ' A 7-day period sets both fields to 0 after the division, so weekly periods get
                ' no extra share.
                If gPERIODO.Dias = 7 Then
                    gCONCEPTOS.Item("SEPD").Cap1 = 0.0
                    gCONCEPTOS.Item("SEPD").Total = 0.0
                End If
            End If
            ' Runs even when SEPD was captured, rewriting DAUS.Total as the same eight-concept sum
            ' used in c_DNOM_DiasDeNomina.
            If gPARAMS02.PagoVigencia = "NO" Then
                gCONCEPTOS.Item("DAUS").Total = gCONCEPTOS.Item("DIASF").Total _
                                              + gCONCEPTOS.Item("DINCAP").Total + gCONCEPTOS.Item("DIASM").Total _
                                              + gCONCEPTOS.Item("DIAST").Total + gCONCEPTOS.Item("DIASO").Total _
                                              + gCONCEPTOS.Item("DIASP").Total + gCONCEPTOS.Item("DIASR").Total _
                                              + gCONCEPTOS.Item("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPVA to one sixth of DVAA, so c_DVAA_DiasDeVacAnticipadas must run first; e.g. 3
    ''' advance days give 0.5.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Try
            gTRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gCONCEPTOS.Item("SEPVA").Capturado Then
                gCONCEPTOS.Item("SEPVA").Total = gCONCEPTOS.Item("SEPVA").Cap1
            Else
                gCONCEPTOS.Item("SEPVA").Total = gCONCEPTOS.Item("DVAA").Total / 6
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Totals of the social-welfare perceptions listed in ConceptosPrevisionSocial into
    ''' concept 49, then copies the result into EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim gCONCEPTO_PREVISION As CLS_CONCEPTO
            Dim Str_Conceptos_Prevision_social As String
            gCONCEPTOS = mCONCEPTOS

            ' Concept 49 itself is checked like any other concept; it is added only if it is
            ' listed and of type "P".
            For Each gCONCEPTO_PREVISION In mCONCEPTOS
                ' The key is wrapped in commas so that one key cannot match inside a longer one,
                ' e.g. "4" inside ",45,".
                Str_Conceptos_Prevision_social = "," & gCONCEPTO_PREVISION.Clave.Trim & ","
                ' Spaces are removed and a leading comma is added to the list, so a key matches
                ' only when a comma follows it in the list; InStr's nonzero position counts as
                ' true in the And test.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), Str_Conceptos_Prevision_social) And gCONCEPTO_PREVISION.TipoConcepto.Trim() = "P" Then
                    ' The sum adds onto whatever 49 already holds, since it is not reset here, so
                    ' running this twice in a row counts each concept twice.
                    gCONCEPTOS.Item("49").Total += gCONCEPTO_PREVISION.Total
                End If
            Next
            gCONCEPTOS.Item("EX49").Total = gCONCEPTOS.Item("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the Exento amounts of every perception with a nonzero Total, plus concept 49 whatever
    ''' its type or Total, into EXEN; it should run after c_49_PREVISION_SOCIAL_.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTO As CLS_CONCEPTO
            Dim ImporteExento As Double

            ImporteExento = 0
            For Each gCONCEPTO In mCONCEPTOS
                ' Each concept is tested once, so concept 49 adds its Exento only once even when
                ' it meets both conditions.
                If (gCONCEPTO.TipoConcepto.Trim = "P" And gCONCEPTO.Total <> 0) Or gCONCEPTO.Clave.Trim = "49" Then
                    ImporteExento = ImporteExento + gCONCEPTO.Exento
                End If
            Next

            ' EXEN is overwritten rather than added to, so repeated runs give the same value.
            mCONCEPTOS.Item("EXEN").Total = ImporteExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and a non-deductible part (EXNDE) by the
    ''' FactorSubcidio percentage, so it needs EXEN computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            gCONCEPTOS = mCONCEPTOS

            ' A factor of 0 skips the split, leaving EXDED and EXNDE with their previous values.
            If gPARAMS02.FactorSubcidio <> 0 Then
                ' The factor is a percentage; e.g. 40 gives 0.4, so an EXEN of 1000 becomes EXDED
                ' 400 and EXNDE 600, and the two parts always add back to EXEN.
                Dim RATIO_SUBSIDIO As Double = gPARAMS02.FactorSubcidio / 100
                Dim EXENTO_DEDUCIBLE As Double = (gCONCEPTOS.Item("EXEN").Total * (RATIO_SUBSIDIO))
                Dim EXENTO_NO_DEDUCIBLE As Double = gCONCEPTOS.Item("EXEN").Total - EXENTO_DEDUCIBLE
                gCONCEPTOS.Item("EXDED").Total = EXENTO_DEDUCIBLE
                gCONCEPTOS.Item("EXNDE").Total = EXENTO_NO_DEDUCIBLE
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the same three arguments to GENERA_PERCEPCION_GRAVADA_ and only adds this method's
    ''' name to any error message.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
End Class
