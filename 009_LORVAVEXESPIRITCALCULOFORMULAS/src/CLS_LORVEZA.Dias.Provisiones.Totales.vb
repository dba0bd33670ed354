' Payroll formulas for the partial CLS_LORVEZA class: each takes a worker, a period and the
' concept collection, and writes its result into one or more concepts' Total rather than returning
' a value. The formulas share state only through that collection and module-level tables
' (gdtFALTAS, dbPORCIMSS, gdtREgPATRONALES, dbTIPOSINTEGRACION, gPARAMS02), so call order matters.
' DAUS and DINC must be filled before PIMSP, PINFP and SAR read them, and DVIG, DVAC and DPEND
' before the aguinaldo and vacation provisions. PERC and DEDU must be filled before CHEQ, TOTA and
' CHEQ1. Each formula catches its own exceptions, shows the message in a MessageBox and returns
' normally, so totals assigned before the failure keep their new values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO

#Region "FORMULAS On Demand"
    ''' <summary>
    ''' Builds the DAUS absence total from four sources: three
    ''' fnGetFaltasPremioPuntualidadAsistencia_* lookups plus a count of matching gdtFALTAS rows.
    ''' The worker's latest "R" movement decides which date window the three lookups use.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRA = mTRABAJADOR
            Dim oCOL = mCONCEPTOS
            Dim oPER = mPERIODO
            Dim vtaFALTAs As Double
            Dim vtaWELDETEC2 As Double
            Dim vtaWELDETEC21 As Double
            Dim vtaWELDETEC22 As Double
            Dim lonFALTAS As Integer = 0
            ' Latest "R" movement on or before the period's end date, or Nothing when the worker
            ' has none.
            Dim vRowTMovimiento As DataRow = oTRA.GetUltimoMovimiento(oPER.FechaFinal, "R")
            If Not vRowTMovimiento Is Nothing Then
                ' The period's own start and end dates are used only when that movement falls
                ' inside them. In every other case, including no movement at all, the cut-off
                ' dates FechaCorteInicial and FechaCorteFinal are used.
                If vRowTMovimiento.Item("fecha_movimiento") <= oPER.FechaFinal And vRowTMovimiento.Item("fecha_movimiento") >= oPER.FechaInicial Then
                vtaWELDETEC2 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaInicial, mPERIODO.FechaFinal)
                    vtaWELDETEC21 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaInicial, mPERIODO.FechaFinal)
                    vtaWELDETEC22 = fnGetFaltasPremioPuntualidadAsistencia_LORVEZA(mTRABAJADOR.Clave, mPERIODO.FechaInicial, mPERIODO.FechaFinal)
                Else
                vtaWELDETEC2 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                    vtaWELDETEC21 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                    vtaWELDETEC22 = fnGetFaltasPremioPuntualidadAsistencia_LORVEZA(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                End If
            Else
            vtaWELDETEC2 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                vtaWELDETEC21 = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                vtaWELDETEC22 = fnGetFaltasPremioPuntualidadAsistencia_LORVEZA(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            End If
            ' The gdtFALTAS count always uses the cut-off dates, whichever window the lookups
            ' used. Dates are written into the filter text as dd/MM/yyyy, and only rows of tipo
            ' 'O' for the trimmed worker key are counted.
            Dim vstrWHERE = "(cve146='" & oTRA.Clave.Trim & "') and (fha194>='" & Format(oPER.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(oPER.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            ' Each matching row counts as one day. For example, 2 rows plus lookups returning 1, 0
            ' and 1 give a DAUS total of 4.
            lonFALTAS = gdtFALTAS.Select(vstrWHERE).Length
            ' Both branches store the same sum of the three lookups and the row count.
            If vtaWELDETEC2 >= 1 Then
                oCOL("DAUS").Total = vtaWELDETEC21 + vtaWELDETEC2 + lonFALTAS + vtaWELDETEC22
            Else
                oCOL("DAUS").Total = vtaWELDETEC21 + vtaWELDETEC2 + lonFALTAS + vtaWELDETEC22
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's rest days straight into DDESC. The period and the other concepts are not
    ''' read.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DINC with either captured incapacity days or the worker's own DiasIncapacidad.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured value wins when Cap1 is nonzero or Capturado is set. If Capturado is
                ' set with Cap1 = 0, DINC becomes 0.
                If .item("DINC").Cap1 <> 0 Or .item("DINC").Capturado = True Then
                    .item("DINC").Total = .item("DINC").Cap1
                    ' Only the captured path removes the days from DVIG, and it does so with -=.
                    ' Each extra run therefore subtracts again: for example, DVIG 15 with Cap1 2
                    ' becomes 13, then 11. Provisions that read DVIG see the reduced value only if
                    ' they run afterwards.
                    .Item("DVIG").Total -= .item("DINC").Cap1
                Else
                    ' Here DVIG is left untouched.
                    .item("DINC").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rates come from the newest dbPORCIMSS row dated up to the period's end. With no such row every rate stays
    ''' 0, but the work-risk part still uses the worker's RIESGO_TRABAJO.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oPER As CLS_PERIODO = mPERIODO
            Dim oCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Both salary limits scale from the one minimum-wage parameter. With SalarioMinimoDf =
            ' 100, the patronal limit is 2500 and the tabular limit is 300.
            Dim vSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            Dim vLimite_Patronal As Double = vSalarioMinimo * 25
            Dim vLimite_Tabular As Double = vSalarioMinimo * 3
            Dim vTasasIMSS As Double
            Dim vRowTemp As DataRow
            ' The period end date is concatenated into the filter as text. Sorting by FECHA DESC
            ' makes element 0 the newest row that qualifies.
            Dim vstrWHERE = "FECHA<='" & mPERIODO.FechaFinal & "'"
            Dim vstrSORT = "FECHA DESC"
            Dim vrowsTEMP = dbPORCIMSS.Select(vstrWHERE, vstrSORT)
            Dim vCFP As Double
            Dim vCPP As Double
            Dim vPDP As Double
            Dim vCRPP As Double
            Dim vPP As Double
            Dim vIVP As Double
            Dim vGUARD As Double
            Dim vRETIRO As Double
            Dim vIVST As Double
            Dim vClave As String = mTRABAJADOR.Clave
            Dim vCVP As Double
            Dim vAPINF As Double
            If vrowsTEMP.Length > 0 Then
                vRowTemp = vrowsTEMP(0)

                vCFP = vRowTemp.Item("cfp")
                vCPP = vRowTemp.Item("cpp")
                vPDP = vRowTemp.Item("pdp")
                vCRPP = vRowTemp.Item("crpp")
                vIVP = vRowTemp.Item("ivp")
                vGUARD = vRowTemp.Item("guard")
                vIVST = vRowTemp.Item("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. The other columns are read
                ' as they are, so a null there raises an error that the Catch handles.
                vRETIRO = IIf(IsDBNull(vRowTemp.Item("retiro")) = False, vRowTemp.Item("retiro"), 0)
                vCVP = IIf(IsDBNull(vRowTemp.Item("cvp")) = False, vRowTemp.Item("cvp"), 0)
                vAPINF = IIf(IsDBNull(vRowTemp.Item("APINF")) = False, vRowTemp.Item("APINF"), 0)
            End If

            Dim vCuota_Fija As Double
            Dim vExcedente_Patron As Double
            Dim vPrestaciones_Dinero_Patron As Double
            Dim vGFP As Double
            Dim vRiesgo_Trabajo As Double
            Dim vIV As Double
            Dim vGM As Double
            Dim vVejezTabuladoSuma As Double
            Dim vPrestaciones_Especie As Double
            Dim vPrestaciones_Dinero_Empleado As Double

            Dim vVejez As Double


            Dim vPROIV As Double
            Dim vPROCV As Double

            ' Assigning a Double Total to an Integer rounds it to the nearest whole number, with
            ' ties going to the even number: a DAUS of 2.5 becomes 2 and 3.5 becomes 4.
            Dim lonAUSENTISMO As Integer = oCOL("DAUS").Total
            Dim lonINCAPACIDAD As Integer = oCOL("DINC").Total
            ' Only the first registro patronal row for the worker is used. Its RIESGO_TRABAJO is a
            ' percentage; a few lines down, the same variable is overwritten with the computed
            ' amount.
            vstrWHERE = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
            vrowsTEMP = gdtREgPATRONALES.Select(vstrWHERE)
            If vrowsTEMP.Length > 0 Then
                vRowTemp = vrowsTEMP(0)
                vRiesgo_Trabajo = vRowTemp("RIESGO_TRABAJO")
            Else
                vRiesgo_Trabajo = 0
            End If
            ' The fixed quota, the excess, the cash benefits and GFP deduct only incapacity days.
            ' Work risk, IV, GM and Vejez deduct both incapacity and absence days.
            vCuota_Fija = vSalarioMinimo * (oPER.Dias - lonINCAPACIDAD) * (vCFP / 100)
            ' The excess applies only to the part of the integrated salary above three minimum
            ' wages. For example, with a minimum of 100, SDI 400, 15 days, DINC 2 and cpp 1.1:
            ' (400 - 300) * 13 * 0.011 = 14.3.
            If (mTRABAJADOR.SueldoIntegrado > vLimite_Tabular) Then
                vExcedente_Patron = (mTRABAJADOR.SueldoIntegrado - vLimite_Tabular) * (oPER.Dias - lonINCAPACIDAD) * (vCPP / 100)
            Else
                vExcedente_Patron = 0
            End If
            vPrestaciones_Dinero_Patron = (mTRABAJADOR.SueldoIntegrado) * (oPER.Dias - lonINCAPACIDAD) * (vPDP / 100)
            vGFP = (mTRABAJADOR.SueldoIntegrado) * (oPER.Dias - lonINCAPACIDAD) * (vCRPP / 100)
            vRiesgo_Trabajo = (mTRABAJADOR.SueldoIntegrado) * (oPER.Dias - (lonINCAPACIDAD + lonAUSENTISMO)) * (vRiesgo_Trabajo / 100)
            ' At or above 25 minimum wages, the salary base is capped at SalarioMinimo * ivst
            ' instead of the worker's SDI. The same cap is applied to Vejez below.
            If (mTRABAJADOR.SueldoIntegrado >= vLimite_Patronal) Then
                vIV = vSalarioMinimo * (vIVST) * (oPER.Dias - (lonINCAPACIDAD + lonAUSENTISMO)) * (vIVP / 100)
            Else
                vIV = ((mTRABAJADOR.SueldoIntegrado) * (oPER.Dias - (lonINCAPACIDAD + lonAUSENTISMO)) * (vIVP / 100))
            End If
            vGM = (mTRABAJADOR.SueldoIntegrado) * (oPER.Dias - (lonINCAPACIDAD + lonAUSENTISMO)) * (vGUARD / 100)
            If (mTRABAJADOR.SueldoIntegrado >= vLimite_Patronal) Then
                vVejez = (vSalarioMinimo * vIVST) * (oPER.Dias - (lonINCAPACIDAD + lonAUSENTISMO)) * (vCVP / 100)
                vVejezTabuladoSuma = oCOL("DVIG").Total + oCOL("DVAC").Total + oCOL("DPEND").Total
                vPrestaciones_Especie = (vAPINF / 100)
            Else
                vVejez = ((mTRABAJADOR.SueldoIntegrado) * (oPER.Dias - (lonINCAPACIDAD + lonAUSENTISMO)) * (vCVP / 100))
                vVejezTabuladoSuma = mTRABAJADOR.SueldoIntegrado
                vPrestaciones_Especie = oCOL("DVIG").Total + oCOL("DVAC").Total + oCOL("DPEND").Total
                vPrestaciones_Dinero_Empleado = (vAPINF / 100)

            End If

            ' IV and Vejez are also stored on their own in PROIV and PROCV, besides being included
            ' in PIMSP.
            oCOL("PROIV").Total = vIV
            oCOL("PROCV").Total = vVejez

            ' PIMSP is the sum of the eight employer parts computed above. It is overwritten on
            ' every run, not accumulated.
            oCOL("PIMSP").Total = vCuota_Fija + vExcedente_Patron + vPrestaciones_Dinero_Patron + vGFP + vRiesgo_Trabajo + vIV + vGM + vVejez

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SDI times the period days less DAUS, times a fixed 0.05. For example, SDI 400, 15 days and
    ''' DAUS 1 give 400 * 14 * 0.05 = 280. DINC is not deducted here.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lonAUSENTISMO As Integer = oCOL("DAUS").Total
            oCOL("PINFP").Total = oTRA.SueldoIntegrado * (mPERIODO.Dias - lonAUSENTISMO) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provision for aguinaldo days: the yearly dias_aguinaldo of the matching integration row,
    ''' spread over 365 days and scaled by the days worked in the period.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vrows As DataRow()
            Dim vRow As DataRow
            Dim vstrWHERE As String
            Dim vAntiguedad As Integer
            Dim vDias_Aguinaldo As Double = 0
            ' DateDiff by year counts calendar-year changes, not full years. A hire on 15/12/2020
            ' with a period ending 10/01/2021 gives 1, so antiguedad = 2.
            vAntiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The antiguedad value is matched as a quoted text literal against the worker's
            ' trimmed TipoTrabajador. When no row matches, the provision stays 0.
            vstrWHERE = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'"
            vrows = dbTIPOSINTEGRACION.Select(vstrWHERE)
            If vrows.Length > 0 Then
                vRow = vrows(0)
                ' For example, dias_aguinaldo 15, DVIG + DVAC + DPEND = 7 and SueldoDiario 300
                ' give 15 / 365 * 7 * 300 ≈ 86.30.
                vDias_Aguinaldo = ((CInt(vRow.Item("dias_aguinaldo")) / 365) * (oCOL("DVIG").Total + oCOL("DVAC").Total + oCOL("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            oCOL("PROAG").Total = vDias_Aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but the result is stored in AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vrows As DataRow()
            Dim vRow As DataRow
            Dim vstrWHERE As String
            Dim vAntiguedad As Integer
            Dim vDias_Aguinaldo As Double = 0
            vAntiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            vstrWHERE = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'"
            vrows = dbTIPOSINTEGRACION.Select(vstrWHERE)
            If vrows.Length > 0 Then
                vRow = vrows(0)
                vDias_Aguinaldo = ((CInt(vRow.Item("dias_aguinaldo")) / 365) * (oCOL("DVIG").Total + oCOL("DVAC").Total + oCOL("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            oCOL("AGUI").Total = vDias_Aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation-day provision that follows the aguinaldo pattern, using dias_vacaciones from the
    ''' same integration row as antiguedad and worker type.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vrows As DataRow()
            Dim vRow As DataRow
            Dim vstrWHERE As String
            Dim vAntiguedad As Integer
            Dim vDias_Vacaciones As Double = 0
            vAntiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            vstrWHERE = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'"
            vrows = dbTIPOSINTEGRACION.Select(vstrWHERE)
            If vrows.Length > 0 Then
                vRow = vrows(0)
                ' With dias_vacaciones 12, 7 counted days and SueldoDiario 300, this gives 12 /
                ' 365 * 7 * 300 ≈ 69.04.
                vDias_Vacaciones = ((CInt(vRow.Item("dias_vacaciones")) / 365) * (oCOL("DVIG").Total + oCOL("DVAC").Total + oCOL("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If

            oCOL("PVAC").Total = vDias_Vacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium: the vacation provision further scaled by the row's porcentaje_prima.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vrows As DataRow()
            Dim vRow As DataRow
            Dim vstrWHERE As String
            Dim vAntiguedad As Integer
            Dim vDias_Vacaciones As Integer
            Dim vPrima_Vacaciones As Double
            Dim vTOTPRIMA As Double = 0
            vAntiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            vstrWHERE = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'"
            vrows = dbTIPOSINTEGRACION.Select(vstrWHERE)
            If vrows.Length > 0 Then
                vRow = vrows(0)
                vDias_Vacaciones = CInt(vRow.Item("dias_vacaciones"))
                vPrima_Vacaciones = CDbl(vRow.Item("porcentaje_prima"))
                ' For example, 12 vacation days, 7 counted days, SueldoDiario 300 and 25 percent
                ' give 12 / 365 * 7 * 300 * 0.25 ≈ 17.26. Without a matching row, PROPV is set to
                ' 0.
                vTOTPRIMA = (vDias_Vacaciones / 365) * (oCOL("DVIG").Total + oCOL("DVAC").Total + oCOL("DPEND").Total) * (mTRABAJADOR.SueldoDiario) * (vPrima_Vacaciones / 100)
            End If
            oCOL("PROPV").Total = vTOTPRIMA

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lonAUSENTISMO As Integer = oCOL("DAUS").Total
            ' Same base as PINFP but with a fixed 0.02 factor. For example, SDI 400, 15 days and
            ' DAUS 1 give 112.
            oCOL("SAR").Total = oTRA.SueldoIntegrado * (mPERIODO.Dias - lonAUSENTISMO) * 0.02
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total perceptions: either a captured amount or the sum of every concept typed "P" that has
    ''' Totaliza set.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCON As CLS_CONCEPTO
            With mCONCEPTOS
                ' The reset keeps a rerun from adding on top of the previous sum.
                .Item("PERC").Total = 0
                If .Item("PERC").Capturado = True Then
                    .Item("PERC").Total = .Item("PERC").Cap1
                Else
                    ' Summing uses whatever Total each concept holds at this moment, so the
                    ' perception formulas have to run before this one.
                    For Each oCON In mCONCEPTOS
                        If oCON.TipoConcepto.Trim = "P" And oCON.Totaliza = True Then
                            .Item("PERC").Total += oCON.Total
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirror of c_PERC_PERCEPCIONES_ for deductions: a captured Cap1, or the sum of concepts typed
    ''' "D" that have Totaliza set, after resetting DEDU to 0.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCON As CLS_CONCEPTO
            With mCONCEPTOS
                .Item("DEDU").Total = 0
                If .Item("DEDU").Capturado = True Then
                    .Item("DEDU").Total = .Item("DEDU").Cap1
                Else
                    For Each oCON In mCONCEPTOS
                        If oCON.TipoConcepto.Trim = "D" And oCON.Totaliza = True Then
                            .Item("DEDU").Total += oCON.Total
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Decides the net pay for card, cheque and prepaid workers, based on the values in PERC and
    ''' DEDU.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured CHEQ takes the first nonzero of Cap1, Cap2 and Cap3. When all three
                ' are 0, the last branch sets CHEQ to 0.
                If .Item("CHEQ").Capturado = True Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Or UCase(mTRABAJADOR.TipoPago.Trim) = "PREPAGO" Then
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque workers only, stores PERC minus the sum of concepts 51, 59, 65 and REDO
    ''' in CHEQ1. For any other TipoPago, CHEQ1 keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cash net pay, with the same captured Cap1/Cap2/Cap3 cascade as CHEQ.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("TOTA").Capturado = True Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Or UCase(mTRABAJADOR.TipoPago.Trim) = "PREPAGO" Then
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds up the Exento amount of every concept in the collection, whatever its type or Totaliza
    ''' flag, and stores the sum in EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCON As CLS_CONCEPTO
            Dim vEXEN As Double
            vEXEN = 0
            For Each oCON In mCONCEPTOS
                vEXEN += oCON.Exento
            Next
            ' The sum is built in a local variable and assigned once at the end. If reading any
            ' concept fails, EXEN keeps its previous value.
            mCONCEPTOS("EXEN").Total = vEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
