' Computes payroll provisions and totals for one worker and one period. Each function reads the
' worker, the period, the concept collection and shared DataTables, and writes its result back as
' the Total of one or more concepts. The provisions take rates and day entitlements from global
' tables: IMSS rate rows, employer registrations, and integration factors keyed by worker type and
' seniority. They take day counts from concepts such as DAUS, DINCAP, DVIG, DIAS and DPEND, so
' those concepts need their values before the provisions run. PERC and DEDU are rebuilt as sums,
' and the net-pay functions subtract one from the other, so those two sums must run first; EXEN
' likewise feeds the deductible split. Each function catches its own exceptions and shows them in
' a message box, keeping whatever totals were already written.
#Region "Imports"

Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_SQL
#End Region

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

#Region "Functions"

    ''' <summary>
    ''' Builds the IMSS provision from several parts. Each part is a daily base times a day count
    ''' times a percentage from the newest rate row. The parts are then added into PIMSP, and two of
    ''' them are also stored alone in PROIV and PROCV. The function declares no return type, so its
    ''' effect is only on the concept totals.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dr As DataRow()
            Dim drw As DataRow

            ' IIf evaluates both parameters before choosing. When the PIMSP concept has AplicaUma
            ' "SI" the base is UMA_Diario; for any other value it is SalarioMinimoDf.
            Dim SueldoBaseCotizacion As Double = IIf(cCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Derived thresholds: with a base of 100, CPP is 2500 and GV is 300. GV is where the
            ' excess quota starts, and CPP is where the invalidity bases switch to a fixed base.
            Dim SueldoBaseCotizacionCPP As Double = SueldoBaseCotizacion * 25
            Dim SueldoBaseCotizacionGV As Double = SueldoBaseCotizacion * 3

            ' The newest rate row dated on or before the period's end wins. With no such row
            ' every rate stays 0, and the provision comes out as 0.
            dr = dbPORCIMSS.Select("FECHA<='" & cPERIODO.FechaFinal & "'", "FECHA DESC")
            Dim PorcentajeCF As Double
            Dim PorcentajeCP As Double
            Dim PorcentajePD As Double
            Dim PorcentajeCRP As Double
            Dim PorcentajeRT As Double
            Dim PorcentajeIV As Double
            Dim PorcentajeGAR As Double
            Dim PorcentajeIVST As Double
            Dim PorcentajeRET As Double
            Dim porCVP As Double
            Dim porAPI As Double

            If dr.Length > 0 Then
                drw = dr(0)
                PorcentajeCF = drw("cfp")
                PorcentajeCP = drw("cpp")
                PorcentajePD = drw("pdp")
                PorcentajeCRP = drw("crpp")
                PorcentajeIV = drw("ivp")
                PorcentajeGAR = drw("guard")
                PorcentajeIVST = drw("ivst")
                ' Only retiro, cvp and APINF are guarded against DBNull. A null in any other rate
                ' column makes the assignment throw, and the catch below skips every total.
                PorcentajeRET = IIf(Not IsDBNull(drw("retiro")), drw("retiro"), 0)
                porCVP = IIf(Not IsDBNull(drw("cvp")), drw("cvp"), 0)
                porAPI = IIf(Not IsDBNull(drw("APINF")), drw("APINF"), 0)
            End If

            ' CInt rounds to the nearest integer, with halves going to the even value, so 2.5
            ' incapacity days counts as 2.
            Dim diasIncapacidadUas As Integer = CInt(cCONCEPTOS("DAUS").Total)
            Dim diasIncapacidadPat As Integer = CInt(cCONCEPTOS("DINCAP").Total)

            ' The risk rate comes from the first employer registration row whose CLAVE_TRABAJADOR
            ' equals the worker key. A worker with no row gets a risk provision of 0.
            dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            Dim drWRegistro As DataRow

            Dim PorcentajeRT2 As Double ''' Riesgo de IMSS

            If dr.Length > 0 Then
                drWRegistro = dr(0)
                PorcentajeRT2 = drWRegistro("RIESGO_TRABAJO")
            Else
                PorcentajeRT2 = 0
            End If

            ' The fixed quota and the next three parts discount only the DINCAP days, while the
            ' risk and invalidity parts further down discount both DINCAP and DAUS days.
            Dim ProvisionCuotaFija As Double = SueldoBaseCotizacion * (cPERIODO.Dias - diasIncapacidadPat) * (PorcentajeCF / 100)
            Dim ProvisionCuotaExcedente As Double
            ' Only the part of the integrated salary above GV pays this quota. For example, with
            ' GV 300, an integrated salary of 500, 15 period days, 1 DINCAP day and a rate of 1.1,
            ' the quota is 200 * 14 * 0.011 = 30.8; at or below GV it is 0.
            If mTRABAJADOR.SueldoIntegrado > SueldoBaseCotizacionGV Then
                ProvisionCuotaExcedente = (mTRABAJADOR.SueldoIntegrado - SueldoBaseCotizacionGV) * (cPERIODO.Dias - diasIncapacidadPat) * (PorcentajeCP / 100)
            Else
                ProvisionCuotaExcedente = 0
            End If

            Dim ProvisionPrestacionesDinero As Double = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - diasIncapacidadPat) * (PorcentajePD / 100)
            Dim ProvisionGastosMedicosPesionados As Double = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - diasIncapacidadPat) * (PorcentajeCRP / 100)
            Dim ProvisionRiesgoTrabajo As Double = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (diasIncapacidadPat + diasIncapacidadUas)) * (PorcentajeRT2 / 100)

            Dim ProvisionCuotaInvalidezVida As Double
            Dim ProvisionCuotaInvalidezVida2 As Double
            Dim ProvisionCuotaInvalidezVida3 As Double

            ' At or above CPP, the salary is replaced by the base times the ivst column value, so
            ' higher salaries do not raise this part. Below CPP, the worker's integrated salary is
            ' used as is.
            If mTRABAJADOR.SueldoIntegrado >= SueldoBaseCotizacionCPP Then
                ProvisionCuotaInvalidezVida = SueldoBaseCotizacion * PorcentajeIVST * (cPERIODO.Dias - (diasIncapacidadPat + diasIncapacidadUas)) * (PorcentajeIV / 100)
            Else
                ProvisionCuotaInvalidezVida = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (diasIncapacidadPat + diasIncapacidadUas)) * (PorcentajeIV / 100)
            End If

            ' This part always uses the integrated salary, with no cap.
            ProvisionCuotaInvalidezVida2 = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (diasIncapacidadPat + diasIncapacidadUas)) * (PorcentajeGAR / 100)

            ' Uses the same CPP switch as the invalidity part above, but with the cvp rate. The
            ' locals declared in each branch are not read afterwards.
            If mTRABAJADOR.SueldoIntegrado >= SueldoBaseCotizacionCPP Then
                ProvisionCuotaInvalidezVida3 = SueldoBaseCotizacion * PorcentajeIVST * (cPERIODO.Dias - (diasIncapacidadPat + diasIncapacidadUas)) * (porCVP / 100)
                Dim SalarioDevengado = cCONCEPTOS("DVIG").Total
                Dim DiasBimestre = cCONCEPTOS("DIAS").Total
                Dim DiasPendientesPago = cCONCEPTOS("DPEND").Total
                Dim PorcentajeInfonavit = porAPI / 100
            Else
                ProvisionCuotaInvalidezVida3 = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias - (diasIncapacidadPat + diasIncapacidadUas)) * (porCVP / 100)
                Dim SueldoBase = mTRABAJADOR.SueldoIntegrado
                Dim SalarioDevengado = cCONCEPTOS("DVIG").Total
                Dim DiasBimestre = cCONCEPTOS("DIAS").Total
                Dim DiasPendientesPago = cCONCEPTOS("DPEND").Total
                Dim PorcentajeInfonavit = porAPI / 100
            End If

            ' PIMSP receives the sum of all eight parts, so PROIV and PROCV are subtotals already
            ' contained in it.
            cCONCEPTOS("PROIV").Total = ProvisionCuotaInvalidezVida
            cCONCEPTOS("PROCV").Total = ProvisionCuotaInvalidezVida3
            cCONCEPTOS("PIMSP").Total = ProvisionCuotaFija + ProvisionCuotaExcedente + ProvisionPrestacionesDinero + ProvisionGastosMedicosPesionados + ProvisionRiesgoTrabajo + ProvisionCuotaInvalidezVida + ProvisionCuotaInvalidezVida2 + ProvisionCuotaInvalidezVida3

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT provision: 5% of the integrated salary for the period days less DAUS days. For
    ''' example, 400 * (15 - 0) * 0.05 = 300. DINCAP days are not subtracted here.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim diasIncapacidad As Integer = CInt(cCONCEPTOS("DAUS").Total)
            cCONCEPTOS("PINFP").Total = cTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - diasIncapacidad) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bonus provision: the dias_aguinaldo entitlement spread over 365 days, applied to the days in
    ''' DVIG + DIAS + DPEND and the daily salary. For example, 15 / 365 * 30 * 300 ≈ 369.86. When no
    ''' factor row matches, PROAG is set to 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ProvisionAguinaldo As Double
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasAguinaldo As DataRow()
            ' DateDiff by year counts year boundaries crossed, not full years worked. A hire in
            ' December with a period ending the next January gives 1, so the lookup uses
            ' antiguedad 2.
            Dim antiguedadTrabajador As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The row is matched on the trimmed worker type and the seniority, compared as a
            ' quoted string. Only the first matching row is used.
            DiasAguinaldo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedadTrabajador & "'")
            If DiasAguinaldo.Length > 0 Then
                ProvisionAguinaldo = CInt(DiasAguinaldo(0)("dias_aguinaldo")) / 365 * (cCONCEPTOS("DVIG").Total + cCONCEPTOS("DIAS").Total + cCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTOS("PROAG").Total = ProvisionAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula as the PROAG provision, but stored in AGUI. Seniority here comes from
    ''' AniosCumplidos plus one instead of DateDiff, so the two can pick different factor rows for
    ''' the same worker.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ProvisionAguinaldo As Double
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasAguinaldo As DataRow()
            Dim cantidadBimestres As Integer
            Dim antiguedadTrabajador As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            DiasAguinaldo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedadTrabajador & "'")
            If DiasAguinaldo.Length > 0 Then
                ProvisionAguinaldo = CInt(DiasAguinaldo(0)("dias_aguinaldo")) / 365 * (cCONCEPTOS("DVIG").Total + cCONCEPTOS("DIAS").Total + cCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTOS("AGUI").Total = ProvisionAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: dias_vacaciones over 365, applied to the DVIG + DIAS + DPEND days and
    ''' the daily salary. With no matching factor row, PVAC becomes 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ProvisionVacaciones As Double
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasVacaciones As DataRow()
            Dim antiguedadTrabajador As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            DiasVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedadTrabajador & "'")
            If DiasVacaciones.Length > 0 Then
                ProvisionVacaciones = CInt(DiasVacaciones(0)("dias_vacaciones")) / 365 * (cCONCEPTOS("DVIG").Total + cCONCEPTOS("DIAS").Total + cCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTOS("PVAC").Total = ProvisionVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision: the vacation provision formula scaled by porcentaje_prima. For
    ''' example, 12 days, 30 counted days, a salary of 300 and a 25 percent premium give 12 / 365 *
    ''' 30 * 300 * 0.25 ≈ 73.97. The result is written to PROPV.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ProvisionPrimaVacaciones As Double
            Dim ProvisionVacaciones As Double
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasPrimaVacaciones As DataRow()
            Dim antiguedadTrabajador As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            DiasPrimaVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedadTrabajador & "'")
            If DiasPrimaVacaciones.Length > 0 Then
                Dim numeroDiasVacaciones As Integer = CInt(DiasPrimaVacaciones(0)("dias_vacaciones"))
                Dim porcentajePrimaVacacional As Double = DiasPrimaVacaciones(0)("porcentaje_prima")
                ProvisionVacaciones = numeroDiasVacaciones / 365 * (cCONCEPTOS("DVIG").Total + cCONCEPTOS("DIAS").Total + cCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentajePrimaVacacional / 100)
            End If
            cCONCEPTOS("PROPV").Total = ProvisionVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision: 2% of the integrated salary for the period days less DAUS days. For example,
    ''' 400 * 15 * 0.02 = 120.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim diasIncapacidad As Integer = CInt(cCONCEPTOS("DAUS").Total)
            Dim ProvisionSAR As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - diasIncapacidad) * 0.02
            cCONCEPTOS("SAR").Total = ProvisionSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC and NOGR from zero on every call, so repeated runs do not accumulate. PERC
    ''' sums type P concepts flagged Totaliza. NOGR sums type P concepts of class AJUSTE whether or
    ''' not they totalize, so a concept can count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each concepto In mCONCEPTOS
                ' VB And does not short-circuit, so TipoConcepto and ClaseCon are trimmed for
                ' every concept in the collection.
                If concepto.TipoConcepto.Trim = "P" And concepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += concepto.Total
                End If
                If concepto.TipoConcepto.Trim = "P" And concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of the totals of every type D concept flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "D" And concepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the net pay for card and cheque workers. A captured CHEQ value takes priority;
    ''' otherwise PERC minus DEDU goes to CHEQ, or to TOTA in the case tested below. PERC and DEDU
    ''' must already be computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim strSQL As String
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim da As SqlDataAdapter = Nothing
        Dim dt As New DataTable
        Try
            cCONCEPTOS = mCONCEPTOS
            If cCONCEPTOS("CHEQ").Capturado Then
                ' Takes the first non-zero of Cap1, Cap2 and Cap3. When all three are 0, the last
                ' branch matches and Total becomes 0.
                If cCONCEPTOS("CHEQ").Cap1 <> 0 Then
                    cCONCEPTOS("CHEQ").Total = cCONCEPTOS("CHEQ").Cap1
                ElseIf cCONCEPTOS("CHEQ").Cap2 <> 0 Then
                    cCONCEPTOS("CHEQ").Total = cCONCEPTOS("CHEQ").Cap2
                ElseIf cCONCEPTOS("CHEQ").Cap3 <> 0 Then
                    cCONCEPTOS("CHEQ").Total = cCONCEPTOS("CHEQ").Cap3
                ElseIf cCONCEPTOS("CHEQ").Cap1 = 0 Then
                    cCONCEPTOS("CHEQ").Total = cCONCEPTOS("CHEQ").Cap1
                End If
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                If mPERIODO.IsPtu Then
                    ' In a PTU period, the system database is asked for rows where cve107 is the
                    ' worker key and cve343 is 'NO'. The key is passed as a parameter.
                    strSQL = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @clave) and (T.cve343 = 'NO')"
                    conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                    conn.Open()
                    cmd = New SqlCommand
                    cmd.Connection = conn
                    cmd.CommandTimeout = 180
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = strSQL
                    cmd.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)
                    da = New SqlDataAdapter(cmd)
                    da.Fill(dt)
                    ' Exactly one such row sends the net to TOTA and leaves CHEQ unchanged. Zero
                    ' rows, or more than one, send it to CHEQ.
                    If dt.Rows.Count = 1 Then
                        cCONCEPTOS("TOTA").Total = cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total
                    Else
                        cCONCEPTOS("CHEQ").Total = cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total
                    End If
                    conn.Close()
                    cmd.Dispose()
                    dt.Dispose()
                    da.Dispose()
                    conn.Dispose()
                Else
                    cCONCEPTOS("CHEQ").Total = cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        Finally
            ' Releases the ADO.NET objects also when an exception skipped the cleanup inside the
            ' PTU branch.
            If da IsNot Nothing Then da.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
            dt.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque workers, CHEQ1 is PERC minus the totals of concepts 51, 59, 65 and REDO,
    ''' not minus DEDU. Other pay types keep their previous CHEQ1.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                cCONCEPTOS("CHEQ1").Total = cCONCEPTOS("PERC").Total - (cCONCEPTOS("51").Total + cCONCEPTOS("59").Total + cCONCEPTOS("65").Total + cCONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash workers get PERC minus DEDU in TOTA. For any other pay type TOTA is not touched here.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                cCONCEPTOS("TOTA").Total = cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes CHEQ, TOTA and TARJ, then puts the net into the one matching the pay type. For
    ''' example, PERC 10000 and DEDU 1500 put 8500 in TARJ for TARJETA. An unrecognised pay type
    ''' leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim neto As Double = cCONCEPTOS("PERC").Total - cCONCEPTOS("DEDU").Total
            cCONCEPTOS("CHEQ").Total = 0
            cCONCEPTOS("TOTA").Total = 0
            cCONCEPTOS("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                cCONCEPTOS("TARJ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                cCONCEPTOS("CHEQ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                cCONCEPTOS("TOTA").Total = neto
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Exento amounts of type P concepts with a non-zero Total into EXEN. A zero-total
    ''' perception contributes nothing even if it has an exempt amount.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_CONCEPTO
        Dim totalExento As Double
        Try
            totalExento = 0
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "P" And Not concepto.Total = 0 Then
                    totalExento += concepto.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = totalExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percentage. For example, an EXEN of 1000 with a
    ''' factor of 47 gives 470 in EXDED and 530 in EXNDE. With a factor of 0, both concepts keep
    ''' their earlier values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim factor As Double = gPARAMS02.FactorSubcidio / 100
                Dim exentoDeducible As Double = cCONCEPTOS("EXEN").Total * factor
                Dim exentoNoDeducible As Double = cCONCEPTOS("EXEN").Total - exentoDeducible
                cCONCEPTOS("EXDED").Total = exentoDeducible
                cCONCEPTOS("EXNDE").Total = exentoNoDeducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The taxable-perception calculation is done entirely in
    ''' MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_; this wrapper only reports its exceptions.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds 2%SN as the sum, over listed type P concepts that totalize and have a non-zero
    ''' total, of each Total times _2PorcientoSobreNomina.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_CONCEPTO
        Dim clave As String
        Try
            mCONCEPTOS("2%SN").Total = 0
            For Each concepto In mCONCEPTOS
                clave = concepto.Clave.Trim & ","
                ' Membership test: spaces are removed from the Conceptos2pSn list, a comma is put
                ' in front, and ",key," is searched for. With the list "01, 05, 10", key 05 is
                ' found, while key 5 is not found inside 15. InStr returns the match position;
                ' under the bitwise And, a non-zero position combined with true tests counts as
                ' true.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & clave) And concepto.TipoConcepto.Trim = "P" And Not concepto.Total = 0 And concepto.Totaliza Then
                    mCONCEPTOS("2%SN").Total += concepto.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
