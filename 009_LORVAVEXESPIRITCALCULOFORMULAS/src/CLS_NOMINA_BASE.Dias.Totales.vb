' Computes one worker's day counts and exempt-income totals for a payroll period by reading and
' writing entries in a concept collection keyed by concept code. Most calculations first honour a
' manually captured value (Capturado) by copying Cap1 into Total, and otherwise derive Total from
' absence tables filtered by worker and date window, from the worker's days worked, or from other
' concepts' Totals. Because the functions read each other's results (DVAC, DIASC and DPXP for
' DVIG; DNOM and SEPD for each other; EXEN for the deductible split), the caller's order decides
' which values are used. Settings in gPARAMS02, chiefly PagoVigencia, switch between formulas.
' Errors are shown in a message box with the function name and then swallowed, so the run
' continues with whatever Totals were already set.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports ESPIRIT_CONSTANTES.CONSTANTES

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO

    ''' <summary>
    ''' When PagoVigencia is "NO", sets DAUS to the sum of the five concepts DIASF, DIASO, DIASP,
    ''' DIASR and DIASS; with any other setting DAUS is left as it was. c_DNOM_DiasDeNomina and
    ''' c_SEPD_SeptimoDia also write DAUS with an eight-concept sum that adds DINCAP, DIASM and
    ''' DIAST, so whichever of them runs last decides the value.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO


            '-><- Se Controla cuando no existe vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim fechaAusentismoInicial As Date '28042022 - Bloque agregado
                Dim fechaAusentismoFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaAusentismoInicial = PERIODO.FechaCorteInicial
                    fechaAusentismoFinal = PERIODO.FechaCorteFinal
                Else
                    fechaAusentismoInicial = PERIODO.FechaInicial
                    fechaAusentismoFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= fechaAusentismoInicial And TRABAJADOR.FechaUltimoMov <= fechaAusentismoFinal) Then
                    fechaAusentismoInicial = TRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 is summed from the components' Cap1 and Total from their Total, so the two
                ' columns can differ; e.g. DIASF 1, DIASO 0, DIASP 2, DIASR 0, DIASS 1 gives 4.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 +
                                             CONCEPTOS("DIASO").Cap1 +
                                             CONCEPTOS("DIASP").Cap1 +
                                             CONCEPTOS("DIASR").Cap1 +
                                             CONCEPTOS("DIASS").Cap1

                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total +
                                              CONCEPTOS("DIASO").Total +
                                              CONCEPTOS("DIASP").Total +
                                              CONCEPTOS("DIASR").Total +
                                              CONCEPTOS("DIASS").Total
            End If

            '******
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts special-permission days: a captured value wins; otherwise each row of the worker's
    ''' own absence table with fecha_ausentismo from FechaInicial to FechaFinal (both inclusive) and
    ''' tipo_ausentismo PE counts as one day. Unlike the other absence counters here it ignores
    ''' PagoVigencia, TipoCorteAusentismo and the last-movement date.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim dtAusentismos As DataTable
        Dim strFilter As String
        Dim intDPE As Integer = 0
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            If CONCEPTOS("DPE").Capturado = True Then
                CONCEPTOS("DPE").Total = CONCEPTOS("DPE").Cap1
            Else
                dtAusentismos = TRABAJADOR.GetAusentismos()
                ' With no absence table intDPE stays 0, so DPE's Total is set to 0 rather than
                ' left unchanged.
                If dtAusentismos IsNot Nothing Then
                    ' Dates go in as #MM/dd/yyyy# literals, the form DataTable.Select reads date
                    ' literals in regardless of the machine's culture.
                    strFilter = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                        "(tipo_ausentismo IN ('PE'))"
                    intDPE = dtAusentismos.Select(strFilter).Length
                End If
                CONCEPTOS("DPE").Total = intDPE
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paid-permission days (tipo C) for the worker from the shared table gdtAUSENTISMOSc. A
    ''' captured value is copied; otherwise the count is made only when PagoVigencia is "NO", and
    ''' with any other setting the Total is left untouched. c_DVIG_DiasTrabajados and
    ''' c_DNOM_DiasDeNomina subtract this Total, so it has to be set before they run.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim StrExpression As String
            Dim DIASC As Integer = 0

            If CONCEPTOS("DIASC").Capturado = True Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            Else
                '-><- Se Controla cuando no existe vigencia
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaParaCalculoAusentismos As Date
                    Dim FechaFinCalculoAusentismos As Date

                    ' Window choice: "A" uses the period's cut-off dates, any other value the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaParaCalculoAusentismos = PERIODO.FechaCorteInicial
                        FechaFinCalculoAusentismos = PERIODO.FechaCorteFinal
                    Else
                        FechaParaCalculoAusentismos = PERIODO.FechaInicial
                        FechaFinCalculoAusentismos = PERIODO.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the window, counting starts from
                    ' that date; e.g. a window of days 1 to 15 with a last movement on day 5
                    ' counts only days 5 to 15.
                    If (TRABAJADOR.FechaUltimoMov >= FechaParaCalculoAusentismos And TRABAJADOR.FechaUltimoMov <= FechaFinCalculoAusentismos) Then
                        FechaParaCalculoAusentismos = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Matches rows by the trimmed worker key in cve146 and fha194 between the two
                    ' dates inclusive; dates are written as quoted dd/MM/yyyy text rather than the
                    ' #MM/dd/yyyy# literals of c_DPE_DiasPermisoEspecial, the same text form every
                    ' filter on gdtAUSENTISMOSc uses.
                    StrExpression = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaParaCalculoAusentismos, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinCalculoAusentismos, "dd/MM/yyyy") & "') and (tipo ='C')"

                    ' Each matching row counts as one day, so the Total is a plain row count.
                    DIASC = gdtAUSENTISMOSc.Select(StrExpression).Length
                    CONCEPTOS("DIASC").Total = DIASC
                End If
            End If
            '******
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same window and filter as c_DIASC_DiasPermisoConSueldo, but counts rest days (tipo D) into
    ''' DDESC; no function in this file reads DDESC's Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim StrExpression As String
            Dim DDESC As Integer = 0

            If CONCEPTOS("DDESC").Capturado = True Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            Else
                '-><- Se Controla cuando no existe vigencia
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaParaCalculoAusentismos As Date
                    Dim FechaFinCalculoAusentismos As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaParaCalculoAusentismos = PERIODO.FechaCorteInicial
                        FechaFinCalculoAusentismos = PERIODO.FechaCorteFinal
                    Else
                        FechaParaCalculoAusentismos = PERIODO.FechaInicial
                        FechaFinCalculoAusentismos = PERIODO.FechaFinal
                    End If

                    If (TRABAJADOR.FechaUltimoMov >= FechaParaCalculoAusentismos And TRABAJADOR.FechaUltimoMov <= FechaFinCalculoAusentismos) Then
                        FechaParaCalculoAusentismos = TRABAJADOR.FechaUltimoMov
                    End If

                    ' Only the tipo literal differs from the other counters on gdtAUSENTISMOSc, so
                    ' a change to the window or date logic has to be repeated in each of them.
                    StrExpression = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaParaCalculoAusentismos, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinCalculoAusentismos, "dd/MM/yyyy") & "') and (tipo ='D')"

                    DDESC = gdtAUSENTISMOSc.Select(StrExpression).Length
                    CONCEPTOS("DDESC").Total = DDESC
                End If
            End If
            '******
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same window and filter as c_DIASC_DiasPermisoConSueldo for tipo X, storing the row count as
    ''' DIASX; with PagoVigencia other than "NO" and no capture, DIASX keeps its previous Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim StrExpression As String
            Dim DIASX As Integer = 0

            If CONCEPTOS("DIASX").Capturado = True Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            Else
                '-><- Se Controla cuando no existe vigencia
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaParaCalculoAusentismos As Date
                    Dim FechaFinCalculoAusentismos As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaParaCalculoAusentismos = PERIODO.FechaCorteInicial
                        FechaFinCalculoAusentismos = PERIODO.FechaCorteFinal
                    Else
                        FechaParaCalculoAusentismos = PERIODO.FechaInicial
                        FechaFinCalculoAusentismos = PERIODO.FechaFinal
                    End If

                    If (TRABAJADOR.FechaUltimoMov >= FechaParaCalculoAusentismos And TRABAJADOR.FechaUltimoMov <= FechaFinCalculoAusentismos) Then
                        FechaParaCalculoAusentismos = TRABAJADOR.FechaUltimoMov
                    End If

                    StrExpression = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaParaCalculoAusentismos, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinCalculoAusentismos, "dd/MM/yyyy") & "') and (tipo ='X')"

                    DIASX = gdtAUSENTISMOSc.Select(StrExpression).Length
                    CONCEPTOS("DIASX").Total = DIASX
                End If
            End If
            '******
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days (CLAVE_AUSENTISMO V) for the worker from gdtVACACIONES. Unlike the
    ''' absence counters it runs whatever PagoVigencia is, and picks its window with
    ''' TipoCorteVacaciones rather than TipoCorteAusentismo. The resulting Total is subtracted in
    ''' both c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*******************************************************************************************
        '*******************************************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim StrExpression As String
            Dim DVAC As Integer = 0

            If CONCEPTOS("DVAC").Capturado = True Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                Dim FechaParaCalculoVacaciones As Date
                Dim FechaFinCalculoVacaciones As Date

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaParaCalculoVacaciones = PERIODO.FechaCorteInicial
                    FechaFinCalculoVacaciones = PERIODO.FechaCorteFinal
                Else
                    FechaParaCalculoVacaciones = PERIODO.FechaInicial
                    FechaFinCalculoVacaciones = PERIODO.FechaFinal
                End If

                ' A last movement inside the window moves the start forward to it, as in the
                ' absence counters.
                If (TRABAJADOR.FechaUltimoMov >= FechaParaCalculoVacaciones And TRABAJADOR.FechaUltimoMov <= FechaFinCalculoVacaciones) Then
                    FechaParaCalculoVacaciones = TRABAJADOR.FechaUltimoMov
                End If

                ' Column names differ from gdtAUSENTISMOSc (CLAVE_TRABAJADOR, FECHA,
                ' CLAVE_AUSENTISMO), but the dates use the same quoted dd/MM/yyyy text.
                StrExpression = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " &
                                       "(FECHA>='" & Format(FechaParaCalculoVacaciones, "dd/MM/yyyy") & "' and " &
                                       "FECHA<='" & Format(FechaFinCalculoVacaciones, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                DVAC = gdtVACACIONES.Select(StrExpression).Length
                CONCEPTOS("DVAC").Total = DVAC
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts advance-vacation rows for the worker in gdtVACACIONESANTI, writing the count to both
    ''' Cap1 and Total so later reads of either column see it. c_SEPVA_SepDiaVacAnticipadas divides
    ''' this Total by six.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*******************************************************************************************
        '*******************************************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim StrExpression As String
            Dim DVAA As Integer = 0

            If CONCEPTOS("DVAA").Capturado = True Then
                CONCEPTOS("DVAA").Total = CONCEPTOS("DVAA").Cap1
            Else
                Dim FechaParaCalculoVacaciones As Date
                Dim FechaFinCalculoVacaciones As Date

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaParaCalculoVacaciones = PERIODO.FechaCorteInicial
                    FechaFinCalculoVacaciones = PERIODO.FechaCorteFinal
                Else
                    FechaParaCalculoVacaciones = PERIODO.FechaInicial
                    FechaFinCalculoVacaciones = PERIODO.FechaFinal
                End If

                If (TRABAJADOR.FechaUltimoMov >= FechaParaCalculoVacaciones And TRABAJADOR.FechaUltimoMov <= FechaFinCalculoVacaciones) Then
                    FechaParaCalculoVacaciones = TRABAJADOR.FechaUltimoMov
                End If

                ' The filter has no date condition, so every row with this worker key and clave V
                ' counts, whatever its date.
                StrExpression = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"

                DVAA = gdtVACACIONESANTI.Select(StrExpression).Length
                CONCEPTOS("DVAA").Cap1 = DVAA
                CONCEPTOS("DVAA").Total = DVAA
            End If
            '******
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked net of vacation, paid permission and DPXP: DVIG = DiasTrabajados − (DVAC + DIASC
    ''' + DPXP), floored at zero. The three Totals are read as they stand, so they must be computed
    ''' first. Example: 15 days worked, DVAC 3, DIASC 1, DPXP 0 gives 11.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************************************************
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DVAC As Double = 0
        Dim DVIG_SALE_DIAS_PERIODO As Double
        Dim DNOM_DIAS_CALCULO As Double = 0
        Dim DIASC As Double = 0


        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                DVAC = CONCEPTOS("DVAC").Total
                DIASC = CONCEPTOS("DIASC").Total


                ' Sum of the five absence concepts that c_DAUS_DiasDeAusentismos also adds; here
                ' it only decides the fortnight cap below.
                DNOM_DIAS_CALCULO = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total


                DVIG_SALE_DIAS_PERIODO = CONCEPTOS("DPXP").Total

                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - (DVAC + DIASC + DVIG_SALE_DIAS_PERIODO)

                '-><- Se Controla cuando no existe vigencia
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For a period whose Categoria begins with Q and absences of 15 days or more,
                    ' DVIG is forced to 15, replacing the subtraction; e.g. 16 absence days in a Q
                    ' period give 15 even if the subtraction gave 0.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And DNOM_DIAS_CALCULO >= 15 Then
                        CONCEPTOS("DVIG").Total = 15
                    End If
                End If


                ' The floor runs after the cap, so a negative result such as 10 − (8 + 4 + 0) = −2
                ' is stored as 0.
                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_" & " (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Payroll days. A captured DNOM is copied to both DNOM and DVIG; otherwise a captured DVIG is
    ''' taken from DVIG's Total, which c_DVIG_DiasTrabajados fills from its Cap1. Without capture,
    ''' PagoVigencia "SI" gives DiasTrabajados − DVAC + SEPD, and any other setting also removes
    ''' paid permission and eight absence concepts through DAUS. Every branch is floored at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '***********************************************************************************
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim TEMP_DDESC As Double = 0
        Dim TEMP_DNOM_SALE_DIAS_PERIODO As Double = 0
        Dim TEMP_DNOM_DESCUENTOS As Double = 0
        Dim dblValorPago As Double = 0


        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DNOM").Capturado = True Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            ElseIf CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
            Else
                ' In this branch both temporaries are still zero, so the second assignment only
                ' adds SEPD; e.g. 15 worked, DVAC 2, SEPD 2.5 gives 15.5.
                If gPARAMS02.PagoVigencia = "SI" Then
                    CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                    dblValorPago = CONCEPTOS("DNOM").Total

                    CONCEPTOS("DNOM").Total = dblValorPago - (TEMP_DDESC + TEMP_DNOM_SALE_DIAS_PERIODO) + CONCEPTOS("SEPD").Total
                Else
                    ' Starts from days worked plus SEPD, which c_SEPD_SeptimoDia derives from DNOM
                    ' itself, so the SEPD used is whatever that concept held when this runs.
                    TEMP_DNOM_SALE_DIAS_PERIODO = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total

                    TEMP_DDESC = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                    TEMP_DNOM_DESCUENTOS = CONCEPTOS("DIASF").Total +
                                           CONCEPTOS("DINCAP").Total +
                                           CONCEPTOS("DIASM").Total +
                                           CONCEPTOS("DIAST").Total +
                                           CONCEPTOS("DIASO").Total +
                                           CONCEPTOS("DIASP").Total +
                                           CONCEPTOS("DIASR").Total +
                                           CONCEPTOS("DIASS").Total

                    ' Example: 15 worked + SEPD 2.5 − (DVAC 2 + DIASC 1) = 14.5 before absences
                    ' are removed.
                    CONCEPTOS("DNOM").Total = TEMP_DNOM_SALE_DIAS_PERIODO - TEMP_DDESC


                    '-><- Se Controla cuando no existe vigencia
                    If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0


                    ' Copies each absence Total into its Cap1 so the Cap1-based DAUS sum below
                    ' matches the Total-based one.
                    CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                    CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                    CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                    CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                    CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                    CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                    CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                    CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total


                    ' DAUS here sums eight concepts, including DINCAP, DIASM and DIAST,
                    ' overwriting the five-concept value c_DAUS_DiasDeAusentismos may have set.
                    CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                    CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                    CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total +
                                              CONCEPTOS("DINCAP").Total +
                                              CONCEPTOS("DIASM").Total +
                                              CONCEPTOS("DIAST").Total +
                                              CONCEPTOS("DIASO").Total +
                                              CONCEPTOS("DIASP").Total +
                                              CONCEPTOS("DIASR").Total +
                                              CONCEPTOS("DIASS").Total

                    ' Removes all absence days; continuing the example, DIASF 1 and DINCAP 2 give
                    ' DAUS 3 and DNOM 14.5 − 3 = 11.5.
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                End If
            End If

            ' This floor covers every branch, including a negative captured value.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina" & "(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day days: one sixth of DNOM when PagoVigencia is "NO", else one sixth of DVIG, e.g.
    ''' DNOM 12 gives 2. Because c_DNOM_DiasDeNomina adds SEPD while this divides DNOM, each uses
    ''' the value the other left, so the calling order fixes the result.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '****************************************************************************************************
        '-><- Se Controla cuando no existe vigencia
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        ' Declared As Object, so the quotient is stored unrounded, e.g. 14 / 6 ≈ 2.333.
        Dim SEPD As Object

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("SEPD").Capturado = True Then
                CONCEPTOS("SEPD").Total = CONCEPTOS("SEPD").Cap1
            Else
                ''-><- Se Controla cuando no existe vigencia
                If gPARAMS02.PagoVigencia = "NO" Then
                    SEPD = CONCEPTOS("DNOM").Total / 6
                Else
                    SEPD = CONCEPTOS("DVIG").Total / 6
                End If

                CONCEPTOS("SEPD").Cap1 = SEPD
                CONCEPTOS("SEPD").Total = SEPD

                ' A period of exactly 7 days overrides the computed value with 0 in both columns.
                If PERIODO.Dias = 7 Then
                    CONCEPTOS("SEPD").Cap1 = 0
                    CONCEPTOS("SEPD").Total = 0
                End If
            End If

            ''-><- Se Controla cuando no existe vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                ' When PagoVigencia is "NO" this runs on every call, even with a captured SEPD,
                ' and uses the same eight-concept sum as c_DNOM_DiasDeNomina; DAUS's Cap1 is not
                ' touched here.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total +
                                              CONCEPTOS("DINCAP").Total +
                                              CONCEPTOS("DIASM").Total +
                                              CONCEPTOS("DIAST").Total +
                                              CONCEPTOS("DIASO").Total +
                                              CONCEPTOS("DIASP").Total +
                                              CONCEPTOS("DIASR").Total +
                                              CONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia" & " (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seventh-day share for advance vacations: DVAA's Total divided by six, e.g. 6 days give 1.
    ''' Unlike c_SEPD_SeptimoDia it has no 7-day-period exception and does not look at PagoVigencia.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '****************************************************************************************************
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("SEPVA").Capturado = True Then
                CONCEPTOS("SEPVA").Total = CONCEPTOS("SEPVA").Cap1
            Else
                CONCEPTOS("SEPVA").Total = CONCEPTOS("DVAA").Total / 6
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas" & " (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds into concept 49 the Totals of each perception (TipoConcepto P) whose key appears in the
    ''' comma-separated list gPARAMS02.ConceptosPrevisionSocial, then copies the result to EX49. The
    ''' sum is added onto whatever 49 already holds, since it is not reset before the loop.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTO As CLS_CONCEPTO
        Dim strClaveConcepto As String

        Try
            CONCEPTOS = mCONCEPTOS

            For Each CONCEPTO In mCONCEPTOS
                strClaveConcepto = CONCEPTO.Clave.Trim & ","
                ' Spaces are stripped and both sides wrapped in commas so only whole keys match:
                ' list "3, 12, 5" becomes ",3,12,5"; key 12 searches ",12," and matches, key 1
                ' searches ",1," and does not. InStr's position meets the type test through
                ' bitwise And: True is −1, so a nonzero position survives only when the type is P.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & strClaveConcepto) And CONCEPTO.TipoConcepto.Trim = "P" Then
                    CONCEPTOS("49").Total += CONCEPTO.Total
                End If
            Next CONCEPTO

            ' EX49 mirrors concept 49's Total after the loop.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total exempt amount: adds the Exento of each concept passing the test below and stores it in
    ''' EXEN, which c_EXEN_DEDUCIBLE_ then splits. The sum starts from zero on every call.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '******************************************************************************************************
        Dim CONCEPTO As CLS_CONCEPTO
        Dim sumaExentos As Double

        '-><- Param10a
        Try
            sumaExentos = 0

            For Each CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so the test is (perception with a nonzero Total) or
                ' key 49, and concept 49's Exento counts whatever its type or Total.
                If CONCEPTO.TipoConcepto.Trim = "P" And
                   CONCEPTO.Total <> 0 Or
                   CONCEPTO.Clave.Trim = "49" Then
                    sumaExentos += CONCEPTO.Exento
                End If
            Next CONCEPTO
            mCONCEPTOS("EXEN").Total = sumaExentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by the percentage in gPARAMS02.FactorSubcidio: EXEN 1000 with factor 30 gives
    ''' EXDED 300 and EXNDE 700. With a factor of zero nothing is written and both concepts keep
    ''' their previous Totals. EXEN has to be computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '****************************************************************************************************
        Dim FactorSubcidio As Double
        Dim Deducible As Double
        Dim NoDeducible As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                FactorSubcidio = gPARAMS02.FactorSubcidio / 100
                Deducible = CONCEPTOS("EXEN").Total * FactorSubcidio
                NoDeducible = CONCEPTOS("EXEN").Total - Deducible
                CONCEPTOS("EXDED").Total = Deducible
                CONCEPTOS("EXNDE").Total = NoDeducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes its three arguments on to GENERA_PERCEPCION_GRAVADA_; an exception from it is
    ''' reported under this function's name and then dropped.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'GENERA Columnas Especiales de Percepciones Gravadas Para Calculo ISPT
        '****************************************************************************************************
        '-><- Param11a
        Try
            'GENERA Columnas Especiales de Percepciones Gravadas Para Calculo ISPT
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

End Class
