' Computes day counts, employer provision amounts and payroll totals for one worker in one period,
' as part of CLS_CRYSTAL_COL. Each method writes its result into the Total of a named entry in
' mCONCEPTOS rather than returning it. The methods share that collection, so call order matters.
' The DAUS, DINCAP, DNOM and DPEND totals must be filled before the provision methods read them,
' and the provisions and other concepts must be set before PERC and DEDU add them up. The two
' net-pay methods read PERC and DEDU last. Each method catches any exception and shows it in a
' message box, so the target Total keeps its earlier value.
#Region "REPORTE_COLECTIVA"

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts the worker's absence rows of type PE whose date falls inside the period, both ends
    ''' included, and stores that row count as the DPE total.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR


                '//permiso especial PE dentro del periodo
                Dim dtAUSENTISMOs As DataTable = .GetAusentismos
                Dim intSE As Integer = 0
                Dim c_strFiltroSEC As String
                If Not dtAUSENTISMOs Is Nothing Then
                    ' The # delimiters make the dates date literals in DataTable filter syntax, so
                    ' the comparison is by date rather than by text.
                    c_strFiltroSEC = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & _
                                    "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & _
                                    "#) AND (tipo_ausentismo IN ('PE'))"

                    ' Each matching row adds one, so two PE rows dated inside a 1–15 period give
                    ' DPE = 2. With no absence table the count stays 0.
                    intSE = dtAUSENTISMOs.Select(c_strFiltroSEC).Length
                End If

                mCONCEPTOS("DPE").Total = intSE
            End With


        Catch ex As Exception

            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)

        End Try


    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            ' Copies the worker's rest-day count straight into DDESC with no adjustment for the
            ' period.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception

            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)

        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured value wins when it is nonzero or when the concept is flagged
                ' Capturado. Cap1 = 0 with Capturado = True therefore sets DINCAP to 0 instead of
                ' falling back to the worker's own incapacity days.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With

        Catch ex As Exception

            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Builds PIMSP as the sum of eight employer components. It also stores two of them separately,
    ''' in PROIV and PROCV. It reads DAUS and DINCAP, so those totals must already be set.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' The concept's AplicaUma flag picks which daily base all thresholds and
                    ' fixed-rate components use.
                    Dim intUMA As Double = IIf(mCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' With a base of 100, the upper threshold is 2500 and the lower one is 300.
                    Dim dblLimiteInferior2 As Double = intUMA * 25
                    Dim dblLimiteInferior3 As Double = intUMA * 3

                    Dim intDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' Stays 0 in this method, so every "Dias + intPrestaDiasMes" term here reduces
                    ' to the period's days.
                    Dim intPrestaDiasMes As Integer = 0
                    Dim drFilaImss As DataRow

                    'DAUS Dias de ausentismo.
                    'DINCAP Dias de Incapacidad
                    'DNOM Dias nomina

                    Dim dblCFPP As Double = 0
                    Dim dblCPPP As Double = 0
                    Dim dblPDPP As Double = 0
                    Dim dblCRRPP As Double = 0
                    Dim dblIVPP As Double = 0
                    Dim dblGUARP As Double = 0
                    Dim dblIVSTP As Double = 0
                    Dim dblRETIROP As Double = 0
                    Dim dblCVPP As Double = 0
                    Dim dblAPINFP As Double = 0

                    ' Takes the newest rate row dated no later than now. If the table has no such
                    ' row, every rate stays 0 and only the work-risk part can be nonzero.
                    Dim drPORCIMSS() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If drPORCIMSS.Length > 0 Then
                        drFilaImss = drPORCIMSS(0)
                        dblCFPP = drFilaImss.Item("cfp")
                        dblCPPP = drFilaImss.Item("cpp")
                        dblPDPP = drFilaImss.Item("pdp")
                        dblCRRPP = drFilaImss.Item("crpp")
                        dblIVPP = drFilaImss.Item("ivp")
                        dblGUARP = drFilaImss.Item("guard")
                        dblIVSTP = drFilaImss.Item("ivst")
                        ' Retiro, cvp and APINF fall back to 0 when the column is null.
                        dblRETIROP = IIf(Not IsDBNull(drFilaImss.Item("retiro")), drFilaImss.Item("retiro"), 0)
                        dblCVPP = IIf(Not IsDBNull(drFilaImss.Item("cvp")), drFilaImss.Item("cvp"), 0)
                        dblAPINFP = IIf(Not IsDBNull(drFilaImss.Item("APINF")), drFilaImss.Item("APINF"), 0)
                    End If

                    'Formulas
                    '       CFP     Cuota fija patronales
                    '       CPP     Cuota por excedente patrones
                    '       PDP     Prestaciones en dinero patrones
                    '       CRPP (RCV)     Retiro y cesantia y vejes

                    Dim intDAUS As Integer = .Item("DAUS").Total - .Item("DINCAP").Total
                    Dim intDINCAP As Integer = .Item("DINCAP").Total

                    ' The work-risk percentage comes from the worker's row in the
                    ' employer-registration table. A worker with no row gets 0, which zeroes the
                    ' work-risk component.
                    Dim drENT() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    Dim dblRIESGO_TRABAJO As Double
                    If drENT.Length > 0 Then
                        Dim drRP As DataRow = drENT(0)
                        dblRIESGO_TRABAJO = drRP.Item("RIESGO_TRABAJO")
                    Else
                        dblRIESGO_TRABAJO = 0
                    End If
                    ' The fixed component uses the base rather than the salary, over period days
                    ' minus incapacity days only.
                    Dim dblCFP As Double = intUMA * (mPERIODO.Dias + intPrestaDiasMes - intDINCAP) * (dblCFPP / 100)
                    Dim dblCPP As Double
                    ' Only the part of the integrated salary above three bases is charged. With a
                    ' base of 100, a salary of 500, 15 days and no incapacity, the charged amount
                    ' is (500 − 300) × 15 × cpp/100; a salary of 300 or less gives 0.
                    If mTRABAJADOR.SueldoIntegrado() > dblLimiteInferior3 Then
                        dblCPP = ((mTRABAJADOR.SueldoIntegrado() - dblLimiteInferior3) * (mPERIODO.Dias + intPrestaDiasMes - intDINCAP) * (dblCPPP / 100))
                    Else
                        dblCPP = 0
                    End If
                    Dim dblPDP As Double = (mTRABAJADOR.SueldoIntegrado() * (mPERIODO.Dias + intPrestaDiasMes - intDINCAP) * (dblPDPP / 100))
                    Dim dblCRRP As Double = (mTRABAJADOR.SueldoIntegrado() * (mPERIODO.Dias + intPrestaDiasMes - intDINCAP) * (dblCRRPP / 100))
                    ' intDAUS is DAUS minus DINCAP, so subtracting intDINCAP + intDAUS removes
                    ' each absence day once. For example, DAUS 5 with DINCAP 2 gives intDAUS 3,
                    ' and 5 days come off in total.
                    Dim dblROP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + intPrestaDiasMes - (intDINCAP + intDAUS)) * (dblRIESGO_TRABAJO / 100)  'Riesgo de trabajo
                    Dim dblIV As Double
                    ' At or above 25 bases the salary is replaced by the base times the ivst
                    ' figure. Below that the integrated salary is used. Note that this branch
                    ' subtracts absences from Dias without intPrestaDiasMes.
                    If mTRABAJADOR.SueldoIntegrado() >= dblLimiteInferior2 Then
                        dblIV = intUMA * dblIVSTP * (mPERIODO.Dias - (intDINCAP + intDAUS)) * (dblIVPP / 100)
                    Else
                        dblIV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + intPrestaDiasMes - (intDINCAP + intDAUS)) * (dblIVPP / 100)
                    End If
                    Dim dblGUARDERIA As Double = mTRABAJADOR.SueldoIntegrado() * (mPERIODO.Dias + intPrestaDiasMes - (intDINCAP + intDAUS)) * (dblGUARP / 100) 'GUARDERIA
                    Dim dblRETIROIV As Double
                    ' Uses the same 25-base split as above, applied with the cvp rate. The result
                    ' goes to PROCV.
                    If mTRABAJADOR.SueldoIntegrado() >= dblLimiteInferior2 Then
                        dblRETIROIV = intUMA * dblIVSTP * (mPERIODO.Dias + intPrestaDiasMes - (intDINCAP + intDAUS)) * (dblCVPP / 100)
                        Dim dblTSBC As Double = mCONCEPTOS("DNOM").Total
                        Dim dblTSBC_PEndientes As Double = mCONCEPTOS("DPEND").Total
                        Dim dblTSBC2 As Double = dblAPINFP / 100
                    Else
                        dblRETIROIV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + intPrestaDiasMes - (intDINCAP + intDAUS)) * (dblCVPP / 100)
                        Dim dblTSBC As Double = mTRABAJADOR.SueldoIntegrado
                        Dim dblTSBC_Dias As Double = mCONCEPTOS("DNOM").Total
                        Dim dblTSBC_PEndientes As Double = mCONCEPTOS("DPEND").Total
                        Dim dblTSBC2 As Double = dblAPINFP / 100
                    End If
                    .Item("PROIV").Total = dblIV
                    .Item("PROCV").Total = dblRETIROIV

                    ' The first four terms discount only incapacity days; work risk, IV, childcare
                    ' and retirement also discount other absences.
                    .Item("PIMSP").Total = dblCFP + (dblCPP) + dblPDP + dblCRRP + dblROP + dblIV + dblGUARDERIA + dblRETIROIV
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets PINFP to 5 percent of the integrated salary over the period days, plus any extra day,
    ''' minus the DAUS total.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO


                        Dim intDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim intPrestaDiasMes As Integer = 0

                        ' One extra day is added only when all five conditions hold: the month
                        ' starts with 31 days, the period category begins with Q, the period is a
                        ' month end, the worker type begins with C and the PagoConfianza parameter
                        ' is on.
                        If intDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            intPrestaDiasMes = 1
                        End If

                        Dim intDINFO As Integer = mCONCEPTOS("DAUS").Total
                        ' Salary 500, 15 days, extra day 1, DAUS 2 gives 500 × 14 × 0.05 = 350.
                        mCONCEPTOS("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + intPrestaDiasMes - intDINFO) * 0.05
                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Prorates the table's bonus days over 365 across DNOM plus DPEND days at the daily salary,
    ''' without the extra day.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Completed years plus one. Someone hired in December with a period ending the
                ' next January gets 0 + 1 = 1.
                Dim intDiasAguinaldo As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                ' Looks up the row by worker type and seniority value, with the seniority compared
                ' as quoted text. When no row matches, dblPROAG stays 0 and PROAG becomes 0.
                Dim drTI() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intDiasAguinaldo & "'")
                Dim dblPROAG As Double
                If drTI.Length > 0 Then
                    Dim drIntegracion As DataRow = drTI(0)
                    ' 15 bonus days, 15 DNOM days, 0 DPEND and a daily salary of 400 give 15 / 365
                    ' × 15 × 400 ≈ 246.58.
                    dblPROAG = CInt(drIntegracion.Item("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = dblPROAG
            End With

        Catch ex As Exception

            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same lookup and proration as PROAG, except that the extra-day rule adds one to the counted
    ''' days. The result goes to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim intDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim intPrestaDiasMes As Integer = 0

                If intDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    intPrestaDiasMes = 1
                End If

                Dim intDiasAguinaldo As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim drTI() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intDiasAguinaldo & "'")
                Dim dblAGUI As Double
                If drTI.Length > 0 Then
                    Dim drIntegracion As DataRow = drTI(0)
                    ' With the extra day, the example above becomes 15 / 365 × 16 × 400 ≈ 263.01.
                    dblAGUI = CInt(drIntegracion.Item("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + intPrestaDiasMes) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = dblAGUI
            End With

        Catch ex As Exception

            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Prorates the table's vacation days instead of bonus days. It uses the same seniority lookup
    ''' and extra-day rule as AGUI, and a missing row leaves PVAC at 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim intDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim intPrestaDiasMes As Integer = 0

                If intDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    intPrestaDiasMes = 1
                End If

                Dim intDiasAguinaldo As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dblPVAC As Double
                Dim drTI() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intDiasAguinaldo & "'")
                If drTI.Length > 0 Then
                    Dim drIntegracion As DataRow = drTI(0)
                    dblPVAC = CInt(drIntegracion.Item("dias_vacaciones")) / 365 * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total + intPrestaDiasMes) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = dblPVAC
            End With

        Catch ex As Exception

            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Applies the premium percentage from the seniority row to the prorated vacation amount,
    ''' without the extra day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim intDiasAguinaldo As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim dblPROPV As Double
                Dim drTI() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intDiasAguinaldo & "'")
                If drTI.Length > 0 Then
                    Dim drIntegracion As DataRow = drTI(0)
                    Dim intDiasVac As Integer = drIntegracion.Item("dias_vacaciones")
                    Dim dblPorcVac As Double = drIntegracion.Item("porcentaje_prima")
                    ' 12 vacation days, 25 percent, 15 days and a daily salary of 400 give 12 /
                    ' 365 × 15 × 400 ≈ 197.26, times 0.25 ≈ 49.32.
                    dblPROPV = (intDiasVac / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (dblPorcVac / 100)
                End If
                .Item("PROPV").Total = dblPROPV
            End With

        Catch ex As Exception

            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets SAR to 2 percent of the integrated salary over the period days, plus any extra day,
    ''' minus the DAUS total.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim intDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim intPrestaDiasMes As Integer = 0

                        If intDiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            intPrestaDiasMes = 1
                        End If


                        Dim intDAUS As Integer = mCONCEPTOS("DAUS").Total
                        ' Salary 500, 15 days, extra day 1, DAUS 2 gives 500 × 14 × 0.02 = 140.
                        Dim dblSAR As Double = mTRABAJADOR.SueldoIntegrado * (.Dias + intPrestaDiasMes - intDAUS) * 0.02
                        mCONCEPTOS("SAR").Total = dblSAR

                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed amount only for active workers of type SAB in that company and branch.
    ''' For everyone else AYDE is not touched, so it keeps any earlier value.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    '//Solo para la compañia 003, sucursal 043
                    If (.Activo = True) Then
                        If (.TipoTrabajador.Trim = "SAB") Then
                            If (.ClaveCompania.Trim = "003") And (.ClaveSucursal.Trim = "043") Then
                                mCONCEPTOS("AYDE").Total = 210
                            End If
                        End If

                    End If
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)

        End Try

    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Limpiamos los acumulados
            mCONCEPTOS("PERC").Total = 0
            ' Both accumulators are cleared first so that repeated calls do not add onto the
            ' previous result.
            mCONCEPTOS("NOGR").Total = 0

            ' Runs over every concept in the collection, so all the concepts to be summed must
            ' already hold their final totals.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    'Acumulados percepciones
                    If .TipoConcepto.Trim = "P" And .Totaliza Then
                        mCONCEPTOS("PERC").Total += .Total
                    End If

                    'Acumulado de no gravados
                    If .TipoConcepto.Trim = "P" And .ClaseCon.Trim = "AJUSTE" Then
                        mCONCEPTOS("NOGR").Total += .Total
                    End If
                End With
            Next

        Catch ex As Exception

            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Clears DEDU, then adds every deduction concept flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Limpiamos los acumulados
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                With mCONCEPTO
                    'Acumulados deducciones
                    If .TipoConcepto.Trim = "D" And .Totaliza Then
                        mCONCEPTOS("DEDU").Total += .Total
                    End If
                End With
            Next
        Catch ex As Exception

            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must be computed first.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dblNetoPagar As Double

                dblNetoPagar = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The comparison ignores case and spacing around the text. A payment type that
                ' matches none of the three leaves all three totals at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = dblNetoPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = dblNetoPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = dblNetoPagar
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Works like the previous method, and also records an overdraw whenever deductions are
    ''' nonzero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dblNetoPagar As Double

                dblNetoPagar = .Item("PERC").Total - .Item("DEDU").Total


                ' CreaSobreGiro is called with the net amount, even when it is positive. When DEDU
                ' is 0, SGIRO is left unchanged.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, dblNetoPagar, mPERIODO.Clave.Trim)
                    If dblNetoPagar < 0 Then
                        ' PERC 1000 with DEDU 1200 gives a net of −200 and SGIRO = 200, while the
                        ' chosen payment total still receives −200.
                        Dim dblSGiro As Double = dblNetoPagar * -1
                        .Item("SGIRO").Total = dblSGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = dblNetoPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = dblNetoPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = dblNetoPagar
                End If
            End With
        Catch ex As Exception

            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)

        End Try

    End Function

End Class


#End Region
