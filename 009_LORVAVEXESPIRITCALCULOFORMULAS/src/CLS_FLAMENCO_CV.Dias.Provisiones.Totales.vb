' Computes payroll concept totals for one worker and one period inside a shared concept
' collection. It covers the day counts (DIAS, DPXP, DVIG, DAUS, DDESC, DINCAP), the employer
' provisions (PIMSP, PINFP, PROAG, AGUI, PVAC, PROPV, SAR), the PERC/NOGR and DEDU sums, and the
' net CHEQ or TOTA amount. Every method takes the same worker, period and collection and writes
' into concept Total fields, so later methods read totals set by earlier ones. DVIG subtracts DIAS
' and DPXP, then DAUS and DINCAP subtract from DVIG, the provisions read DVIG, DIAS, DPEND, DAUS
' and DINCAP, and CHEQ reads PERC and DEDU. Errors are shown in a message box instead of
' propagating, which leaves any totals already written.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_FLAMENCO_CV : Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DIAS from a captured value or from the worker's vacation days. Total is only written
    ''' when the chosen source is non-zero; otherwise it keeps whatever value it already held.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured entry wins and returns here even when Cap1 is zero, and in that
                    ' case Total is left untouched rather than set to zero.
                    If .Item("DIAS").Capturado Then
                        If .Item("DIAS").Cap1 <> 0 Then
                            .Item("DIAS").Total = .Item("DIAS").Cap1
                        End If
                        Return Nothing
                    End If
                    'Busca los días de vacaciones según el tipo de trabajador
                    Dim vDias As Integer = mTRABAJADOR.DiasVacaciones
                    ' Zero or negative vacation days leave DIAS.Total unchanged, so DiasVacaciones
                    ' = 0 does not reset a previous value.
                    If vDias > 0 Then
                        mCONCEPTOS.Item("DIAS").Total = vDias
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the absence rows of type PP for this worker inside the period window and stores that
    ''' row count in both Cap1 and Total of DPXP, so each matching row counts as one.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vPermisoPaternidad As Integer = 0
                        ' A captured DPXP copies Cap1 straight to Total, even when it is zero, and
                        ' skips the lookup entirely.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Return Nothing
                        End If

                        Dim vFechaInicial As DateTime
                        Dim vFechaFinal As DateTime

                        ' The window uses the period's cut-off dates when the global absence
                        ' cut-off type is A, otherwise the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFechaInicial = mPERIODO.FechaCorteInicial
                            vFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            vFechaInicial = mPERIODO.FechaInicial
                            vFechaFinal = mPERIODO.FechaFinal
                        End If

                        'Se verifica si el trabajador existe en los ausentismos con sus respectivas fechas
                        If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                            ' When the worker's last movement falls inside the window, counting
                            ' starts at that date, so earlier absences are dropped. For example,
                            ' with a window from the 1st to the 15th and a last movement on the
                            ' 6th, only the 6th through the 15th are counted.
                            vFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Both date bounds are inclusive, the dates are written into the filter as
                        ' dd/MM/yyyy text, and the worker key is trimmed before comparison.
                        Dim var As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        vPermisoPaternidad = gdtAUSENTISMOSc.Select(var).Length

                        mCONCEPTOS.Item("DPXP").Cap1 = vPermisoPaternidad
                        mCONCEPTOS.Item("DPXP").Total = vPermisoPaternidad

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives DVIG, the worked days net of DIAS and DPXP, with captured values and a fixed 15
    ''' taking precedence. It reads the DIAS and DPXP totals, so those methods must run first.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            Try
                With mPERIODO
                    With mCONCEPTOS
                        'Se almacena la cantidad capturada en cap1 y se asigna a total
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                            ' A non-zero Cap1 or a set Capturado flag makes Cap1 the result, even
                            ' when a captured value is zero.
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        ElseIf .Item("50").Capturado Then
                            ' When concept 50 is captured and DVIG is not, DVIG becomes a fixed 15
                            ' days whatever the days worked.
                            .Item("DVIG").Total = 15
                        ElseIf gPARAMS02.PagoConfianza Then
                            ' These branches compute DiasTrabajados minus the DIAS and DPXP
                            ' totals. For example, 15 days worked, 2 vacation days and 1 paternity
                            ' day give 12.
                            If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then
                                If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)
                            End If
                            ' A worker hired within the period instead gets DiasTrabajados minus
                            ' DiasAusentismo, which replaces the DIAS and DPXP subtraction. For
                            ' example, 10 days worked with 1 absence gives 9.
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mTRABAJADOR.DiasAusentismo
                            End If
                        Else
                            ' Without PagoConfianza the same two rules apply to every worker type:
                            ' subtract DIAS and DPXP, then override the result for hires within
                            ' the period.
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)
                            If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mTRABAJADOR.DiasAusentismo
                            End If
                        End If
                        ' Negative results are clamped to zero, captured values included. For
                        ' example, 3 days worked with 5 vacation days gives 0 rather than -2.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            Catch ex As Exception
                ' The message includes the worker key; .Clave resolves against the outer With on
                ' mTRABAJADOR.
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Sets DAUS from the worker's absence days, adding any captured Cap1 on top. Captured days are
    ''' also taken out of DVIG, so this must run after DVIG has been computed.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'Se almacena la cantidad capturada en cap1 y se asigna a total
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        ' Captured days add to the recorded absences. For example, Cap1 = 2 with 1
                        ' recorded absence gives DAUS 3, and DVIG loses only the 2 captured days.
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else
                        ' In this branch recorded absences are not subtracted from DVIG.
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies the worker's rest days into DDESC; there is no capture override for this
                ' concept.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DINCAP from a captured value or from the worker's incapacity days, and in some cases
    ''' removes those days from DVIG. Like DAUS, it depends on DVIG already being set.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Se almacena la cantidad capturada en cap1 y se asigna a total
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    ' Captured incapacity days are always removed from DVIG. For example, DVIG 12
                    ' with Cap1 = 3 leaves 9.
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                    ' Recorded incapacity days reduce DVIG only for workers hired within the
                    ' period, and that result is clamped at zero. For all other workers DVIG stays
                    ' as computed.
                    If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                        .Item("DVIG").Total -= mTRABAJADOR.DiasIncapacidad
                        If .Item("DVIG").Total <= 0 Then .Item("DVIG").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the employer provision PIMSP as the sum of eight amounts, using the newest rate row
    ''' and the worker's risk rate. Two of those amounts are also stored in PROIV and PROCV. It
    ''' reads DAUS, DINCAP, DVIG, DIAS and DPEND, so those must already be computed.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Conceptos para Patrón
        Dim vPromedioDias As Double                                   'Promedio de dias para el calculo si es globalizado

        Try
            With mPERIODO
                With mCONCEPTOS
                    ' The pivot salary is the global UMA_Diario when the concept's AplicaUma is
                    ' SI, otherwise SalarioMinimoDf. The two limits below are 25 and 3 times that
                    ' pivot.
                    Dim vSalarioPivote As Double = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim vLimiteSP3 As Double = vSalarioPivote * 25
                    Dim vLimiteSP6 As Double = vSalarioPivote * 3
                    Dim mdrPORCIMSS As DataRow()
                    ' Rows dated up to the current clock are sorted newest first, so index 0 is
                    ' the latest rate row. The period dates play no part in choosing it. If no row
                    ' qualifies, every rate stays zero and the rate-based amounts come out zero.
                    mdrPORCIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    Dim vTarifaRT As Double                                       'Tarifa del Riesgo de Trabajo
                    Dim mdrGlobales As DataRow()
                    Dim vTarifaCNT As Double      'Cuota fija
                    Dim vTarifaEE As Double       'Excedete
                    Dim vTarifaPD As Double         'Prestaciones en Dinero
                    Dim vTarifaGPP As Double      'Gastos Médicos Pensionados
                    Dim vTarifaIVG As Double      'Invalidez/Vida
                    Dim vTarifaGuard As Double
                    Dim vTarifaRTr As Double
                    Dim vTarifaICV As Double
                    Dim vTarifaAPI As Double
                    If mdrPORCIMSS.Length > 0 Then

                        ' The columns read here without an IsDBNull check would throw on a null
                        ' value. That sends control to the catch and leaves PIMSP, PROIV and PROCV
                        ' unchanged.
                        With mdrPORCIMSS(0)
                            vTarifaCNT = .Item("cfp")
                            vTarifaEE = .Item("cpp")
                            vTarifaPD = .Item("pdp")
                            vTarifaGPP = .Item("crpp")
                            vTarifaIVG = .Item("ivp")

                            vTarifaGuard = .Item("guard")
                            vTarifaRTr = .Item("ivst")
                            Dim vTarifaRT1 As Double = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                            vTarifaICV = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                            vTarifaAPI = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)

                        End With

                    End If
                    ' CInt rounds the absence and incapacity totals to whole days; it does not
                    ' truncate them.
                    Dim vCantidadAusentismo = CInt(.Item("DAUS").Total)

                    Dim vCantidadIncap = CInt(.Item("DINCAP").Total)
                    ' The risk rate comes from the first gdtREgPATRONALES row for this worker key.
                    ' With no such row the rate is zero, which makes vValor5PC1 zero.
                    mdrGlobales = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If mdrGlobales.Length > 0 Then
                        With mdrGlobales(0)
                            vTarifaRT = .Item("RIESGO_TRABAJO")
                        End With
                    Else
                        vTarifaRT = 0
                    End If
                    'Se Calcula el Costo Social Porcentaje de Cuota Fija
                    Dim vValor1PC1 As Double = vSalarioPivote * (mPERIODO.Dias - vCantidadIncap) * (vTarifaCNT / 100)
                    'Se Calcula el Costo Social Porcentaje de Cuota Excedente
                    Dim vValor2PC1 As Double
                    ' The excess amount covers only the part of SueldoIntegrado above three times
                    ' the pivot. For example, pivot 100, SueldoIntegrado 450, 15 days, no
                    ' incapacity and rate 1.1 give (450 − 300) × 15 × 0.011 = 24.75.
                    If mTRABAJADOR.SueldoIntegrado > vLimiteSP6 Then
                        vValor2PC1 = (mTRABAJADOR.SueldoIntegrado - vLimiteSP6) * (mPERIODO.Dias - vCantidadIncap) * (vTarifaEE / 100)
                    Else
                        vValor2PC1 = 0
                    End If
                    'Se Calcula el Costo Social Porcentaje de Cuota Prestaciones en Dinero
                    Dim vValor3PC1 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vCantidadIncap) * (vTarifaPD / 100)
                    'Se Calcula el Costo Social Porcentaje de Gastos Médicos Pensionados
                    Dim vValor4PC1 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vCantidadIncap) * (vTarifaGPP / 100)
                    'Se Calcula el Costo Social Porcentaje de Cuota del Seguro de Riesgo de Trabajo
                    Dim vValor5PC1 As Double
                    ' From here on the day factor subtracts both incapacity and absence days,
                    ' while the first four amounts subtract only incapacity. For example, 15
                    ' period days, 1 incapacity and 2 absences give 12 days here versus 14 above.
                    vValor5PC1 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (vCantidadIncap + vCantidadAusentismo)) * (vTarifaRT / 100)
                    Dim vValor6PC1 As Double
                    'Se Calcula el Costo Social Porcentaje de Cuota del seguro de Invalidez y Vida
                    If mTRABAJADOR.SueldoIntegrado >= vLimiteSP3 Then
                        ' At or above 25 times the pivot, the base switches from SueldoIntegrado
                        ' to the pivot multiplied by the ivst column value.
                        vValor6PC1 = vSalarioPivote * vTarifaRTr * (mPERIODO.Dias - (vCantidadIncap + vCantidadAusentismo)) * (vTarifaIVG / 100)
                    Else
                        vValor6PC1 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (vCantidadIncap + vCantidadAusentismo)) * (vTarifaIVG / 100)
                    End If
                    'Se Calcula el Costo Social Porcentaje de Cuota de Guarderias y Prestaciones
                    Dim vValor7PC1 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (vCantidadIncap + vCantidadAusentismo)) * (vTarifaGuard / 100)
                    Dim vCuotaFija As Double
                    'Se Calcula el Costo Social Porcentaje de Cuota Fija
                    If mTRABAJADOR.SueldoIntegrado >= vLimiteSP3 Then
                        ' The same threshold switch applies to vCuotaFija, which uses the cvp rate
                        ' instead of ivp.
                        vCuotaFija = vSalarioPivote * vTarifaRTr * (mPERIODO.Dias - (vCantidadIncap + vCantidadAusentismo)) * (vTarifaICV / 100)
                        vPromedioDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPEND").Total
                        Dim vSueldoBase As Double = vPromedioDias * (vTarifaAPI / 100)
                    Else
                        vCuotaFija = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (vCantidadIncap + vCantidadAusentismo)) * (vTarifaICV / 100)
                        vPromedioDias = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPEND").Total)
                        Dim vSueldoBase As Double = vPromedioDias * (vTarifaAPI / 100)
                    End If
                    'Se asignan los resultados a los conceptos de Provisión
                    mCONCEPTOS.Item("PROIV").Total = vValor6PC1
                    ' PROIV and PROCV get the vValor6PC1 and vCuotaFija amounts separately, and
                    ' both amounts are also part of the PIMSP sum below.
                    mCONCEPTOS.Item("PROCV").Total = vCuotaFija
                    mCONCEPTOS.Item("PIMSP").Total = vValor1PC1 + vValor2PC1 + vValor3PC1 + vValor4PC1 + vValor5PC1 + vValor6PC1 + vValor7PC1 + vCuotaFija
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim vAusentismo As Integer
                    vAusentismo = mCONCEPTOS.Item("DAUS").Total
                    ' PINFP is 5 percent of SueldoIntegrado over the period days less DAUS. For
                    ' example, 400 × (15 − 1) × 0.05 = 280. DAUS must be computed first; assigning
                    ' its Total to an Integer rounds it to whole days.
                    mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vAusentismo) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates the yearly dias_aguinaldo from dbTIPOSINTEGRACION over the days in DVIG, DIAS and
    ''' DPEND, at the daily salary. An unmatched worker type or seniority gives zero.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' DateDiff by year counts calendar-year boundaries, plus one here. A hire in
                ' December with a period ending in January therefore already yields 2.
                Dim vAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mdrTiposIntegracion() As DataRow
                ' The seniority is compared as quoted text against the antiguedad column, and only
                ' the first matching row is used.
                mdrTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'")
                Dim vProvAguinaldo As Double
                If mdrTiposIntegracion.Length > 0 Then
                    ' For example, 15 aguinaldo days, 15 counted days and a daily salary of 365
                    ' give 15 / 365 × 15 × 365 = 225.
                    vProvAguinaldo = (CInt(mdrTiposIntegracion(0)("dias_aguinaldo")) / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                Else
                    vProvAguinaldo = 0
                End If
                .Item("PROAG").Total = vProvAguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the same calculation as PROAG but writes the result to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mdrTiposIntegracion() As DataRow
                mdrTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'")
                Dim vProvAguinaldo As Double
                If mdrTiposIntegracion.Length > 0 Then
                    vProvAguinaldo = (CInt(mdrTiposIntegracion(0)("dias_aguinaldo")) / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                Else
                    vProvAguinaldo = 0
                End If
                .Item("AGUI").Total = vProvAguinaldo
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same prorating as PROAG but reads dias_vacaciones and writes the result to PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mdrTiposIntegracion() As DataRow
                mdrTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'")
                Dim vProvVacaciones As Double
                If mdrTiposIntegracion.Length > 0 Then
                    vProvVacaciones = (CInt(mdrTiposIntegracion(0)("dias_vacaciones")) / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                Else
                    vProvVacaciones = 0
                End If
                .Item("PVAC").Total = vProvVacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies porcentaje_prima to the prorated vacation amount. For example, 12 vacation days, 30
    ''' counted days, a daily salary of 365 and 25 percent give 12 / 365 × 30 × 365 × 0.25 = 90.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mdrTiposIntegracion() As DataRow
                mdrTiposIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'")
                Dim vProvPrimaVac As Double
                If mdrTiposIntegracion.Length > 0 Then
                    Dim vVacaciones As Integer = CInt(mdrTiposIntegracion(0)("dias_vacaciones"))
                    Dim vPrima As Double = CDbl(mdrTiposIntegracion(0)("porcentaje_prima"))
                    vProvPrimaVac = (vVacaciones / 365) * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (vPrima / 100)
                Else
                    vProvPrimaVac = 0
                End If
                .Item("PROPV").Total = vProvPrimaVac
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vAusentismo As Integer = CInt(.Item("DAUS").Total)
                Dim vProvSAR As Double
                ' Uses the same shape as PINFP at 2 percent. For example, 400 × (15 − 1) × 0.02 =
                ' 112.
                vProvSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - vAusentismo) * 0.02
                .Item("SAR").Total = vProvSAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets PERC and NOGR, then scans every concept of type P. PERC takes those flagged Totaliza,
    ''' and NOGR takes those whose class is AJUSTE. A concept meeting both conditions feeds both
    ''' totals, and the scan reads whatever totals earlier methods left.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vConcepto As CLS_CONCEPTO
            ' Zeroing first keeps repeated runs from adding onto previous sums.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each vConcepto In mCONCEPTOS
                If vConcepto.TipoConcepto.Trim = "P" And vConcepto.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += vConcepto.Total
                End If
                If vConcepto.TipoConcepto.Trim = "P" And vConcepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += vConcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets DEDU, then adds every type D concept flagged Totaliza. CHEQ reads this result, so
    ''' this must run before CHEQ.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vConcepto As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each vConcepto In mCONCEPTOS
                If vConcepto.TipoConcepto.Trim = "D" And vConcepto.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += vConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets net pay as PERC minus DEDU, normally in CHEQ, unless a capture overrides it. Only
    ''' workers paid by TARJETA or CHEQUE get a computed value.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ODT As New DataTable
        Try
            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2 and Cap3 becomes the total. When all three are
                ' zero the total is set to zero.
                If .Item("CHEQ").Capturado Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                Else
                    ' The payment type is trimmed and upper-cased before comparison. Any other
                    ' type leaves CHEQ as it was.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        If mPERIODO.IsPtu Then
                            ' When IsPtu is true, the system database is queried with the worker
                            ' key passed as a parameter. Exactly one dbENC77 row whose cve343 is
                            ' NO sends the net amount to TOTA instead of CHEQ; zero or several
                            ' rows send it to CHEQ.
                            Dim vSelect As String = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @Clave) and (T.cve343 = 'NO')"
                            Dim m_OConn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                            Try
                            m_OConn.Open()
                            Dim command As New SqlCommand
                            command.Connection = m_OConn
                            command.CommandTimeout = 180
                            command.CommandType = CommandType.Text
                            command.CommandText = vSelect
                            command.Parameters.AddWithValue("@Clave", mTRABAJADOR.Clave.Trim)

                            Dim aOdata2 As New SqlDataAdapter(command)
                            aOdata2.Fill(ODT)

                            If ODT.Rows.Count = 1 Then
                                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                            Else
                                .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                            End If
                            m_OConn.Close()
                            command.Dispose()
                            ODT.Dispose()
                            aOdata2.Dispose()
                            m_OConn.Dispose()
                            Finally
                                ' Finally disposes the connection even when opening or filling
                                ' fails. The exception then reaches the outer catch, and neither
                                ' CHEQ nor TOTA is written.
                                m_OConn.Dispose()
                            End Try

                        Else
                            ' Outside a PTU period the net amount always goes to CHEQ. For
                            ' example, PERC 5000 and DEDU 1200 give 3800.
                            .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function


End Class
