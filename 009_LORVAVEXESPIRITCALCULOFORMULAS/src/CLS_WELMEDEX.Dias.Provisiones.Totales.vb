' Computes payroll day counts, social-security and benefit provisions, and perception and
' deduction totals for one worker and period. Every method reads and writes the Total or Cap1 of
' entries in a shared concept collection keyed by code, so results depend on call order. For
' example, c_DVIG reads absence totals that c_SEPD later rescales, and c_PIMSP, c_PINFP and c_SAR
' read DAUS after c_SEPD may have rewritten it. c_PERC and c_DEDU must run after the concepts they
' add up. Any exception is caught and shown in a message box, and the concept keeps whatever value
' it had before the failing step.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO

#Region "CONCEPTOS"
    ''' <summary>
    ''' Derives DVIG from worked days minus absences, unless a value was captured. Example for
    ''' payroll type "1" with PagoVigencia "NO": DiasTrabajados 7 and faltas 0 give 7, which is
    ''' capped to 6; faltasA 2 then leaves 4. If faltasA is 6, DVIG becomes 0 instead.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
        As Object
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim faltas As Double = 0
            Dim faltasA As Double = 0
            ' A captured value is taken from Cap1 as is, so the cap, the faltasA rules and the
            ' floor at zero are all skipped.
            If C("DVIG").Capturado Then
                C("DVIG").Total = C("DVIG").Cap1
            Else
                ' faltas is always subtracted. faltasA is used only when PagoVigencia is "NO".
                faltas = C("DVAC").Total + C("DIASC").Total + C("DDESC").Total + C("DPXP").Total
                faltasA = C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total
                C("DVIG").Total = T.DiasTrabajados - (faltas)

                ' The cap of 6 is applied before faltasA is deducted, so the deduction starts from
                ' at most 6 for this payroll type.
                If T.ClaveTipoNomina.Trim = "1" And C("DVIG").Total > 6 Then
                    C("DVIG").Total = 6
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Only payroll types "1" and "2" have a threshold that zeroes DVIG. Any other
                    ' type just has faltasA subtracted.
                    If T.ClaveTipoNomina.Trim = "1" And faltasA >= 6 Then
                        C("DVIG").Total = 0
                    ElseIf T.ClaveTipoNomina.Trim = "2" And faltasA >= 15 Then
                        C("DVIG").Total = 0
                    Else
                        C("DVIG").Total -= (faltasA)
                    End If

                End If
                ' Keeps DVIG from going negative after the deductions, e.g. 2 days minus 5
                ' absences gives 0.
                If C("DVIG").Total < 0 Then C("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD from DNOM and DVIG, then may rescale absence concepts and rebuild DAUS. Both
    ''' PagoVigencia settings produce Cap1 = DNOM/6 and Total = DVIG/6, so DVIG 6 gives a Total of
    ''' 1. Concepts calculated after this one see the rescaled absences and the new DAUS.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                As Object
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                C("SEPD").Cap1 = C("DNOM").Total / 6
                C("SEPD").Total = C("DVIG").Total / 6
            Else
                C("SEPD").Cap1 = C("DNOM").Total / 6
                C("SEPD").Total = C("DVIG").Total / 6
            End If


            ' Rescaling happens only when PagoVigencia is "NO" and DAUS is below 7. Otherwise the
            ' Else branch forces DAUS to 7.
            If gPARAMS02.PagoVigencia = "NO" And C("DAUS").Total < 7 Then

                ' Each value of at least 1 is multiplied by 1.1666, and anything below 1,
                ' fractions included, becomes 0. For example, 3 becomes 3.4998 and 0.5 becomes 0.
                C("DIASF").Total = IIf(C("DIASF").Total >= 1, C("DIASF").Total * 1.1666, 0)
                C("DIASM").Total = IIf(C("DIASM").Total >= 1, C("DIASM").Total * 1.1666, 0)
                C("DIAST").Total = IIf(C("DIAST").Total >= 1, C("DIAST").Total * 1.1666, 0)
                C("DIASO").Total = IIf(C("DIASO").Total >= 1, C("DIASO").Total * 1.1666, 0)
                C("DIASP").Total = IIf(C("DIASP").Total >= 1, C("DIASP").Total * 1.1666, 0)
                C("DIASR").Total = IIf(C("DIASR").Total >= 1, C("DIASR").Total * 1.1666, 0)
                C("DIASS").Total = IIf(C("DIASS").Total >= 1, C("DIASS").Total * 1.1666, 0)
                C("DIASC").Total = IIf(C("DIASC").Total >= 1, C("DIASC").Total * 1.1666, 0)
                C("DDESC").Total = IIf(C("DDESC").Total >= 1, C("DDESC").Total * 1.1666, 0)
                C("DIASX").Total = IIf(C("DIASX").Total >= 1, C("DIASX").Total * 1.1666, 0)
                C("DVAC").Total = IIf(C("DVAC").Total >= 1, C("DVAC").Total * 1.1666, 0)



                ' DAUS is rebuilt from eight concepts. DIASC, DDESC, DIASX and DVAC are rescaled
                ' but not summed, while DINCAP is summed without rescaling. Example: DIASF 3 and
                ' DINCAP 1 give 3.4998 + 1 = 4.4998.
                C("DAUS").Total = C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total


            Else
                ' DAUS becomes 7 whatever its earlier value was. This affects every later
                ' provision that subtracts DAUS from the period days.
                C("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAUS takes Cap1 when it is captured or nonzero, so a nonzero Cap1 wins even without the
    ''' captured flag. Otherwise it takes the worker's DiasAusentismo. The extra collection
    ''' parameters are not used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                           As Object
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If C("DAUS").Cap1 <> 0 Or C("DAUS").Capturado Then
                C("DAUS").Total = C("DAUS").Cap1
            Else
                C("DAUS").Total = T.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, both ends inclusive,
    ''' and stores the count in DPE. If GetAusentismos returns Nothing, the count stays 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                           As Object
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim filtro As String
            Dim dbPERMISOS As DataTable
            Dim total As Integer
            MessageBox.Show("FechaInicial : " & P.FechaInicial & "   FechaFinal : " & P.FechaFinal)
            dbPERMISOS = T.GetAusentismos()
            If dbPERMISOS IsNot Nothing Then
                ' Dates are formatted month-first inside #…# because DataTable filter expressions
                ' read date literals that way. Each matching row counts once, so two rows on the
                ' same date count as two.
                filtro = "(fecha_ausentismo>=#" & Format(P.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(P.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                total = dbPERMISOS.Select(filtro).Length
            End If
            MessageBox.Show("FechaInicial : " & P.FechaInicial & "   FechaFinal : " & P.FechaFinal & "  total: " & total)
            C("DPE").Total = total

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                           As Object
        Try
            ' DDESC is copied from the worker with no captured-value override, unlike DAUS and
            ' DINCAP.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                          As Object
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Uses the same override rule as DAUS: a nonzero or captured Cap1 replaces the
            ' worker's DiasIncapacidad.
            If C("DINCAP").Cap1 <> 0 Or C("DINCAP").Capturado Then
                C("DINCAP").Total = C("DINCAP").Cap1
            Else
                C("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the PIMSP provision from eight components, each calculated as base × days × rate/100.
    ''' The fixed, excess, cash-benefit and CRPP components use P.Dias − DINCAP. The risk, IV, guard
    ''' and CV components use P.Dias − (DINCAP + DAUS). The rates come from the newest dbPORCIMSS
    ''' row, and the risk rate comes from the worker's employer-registration row.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                             As Object
        Try
            Dim P As CLS_PERIODO = mPERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim R_MinimoSM As Double = gPARAMS02.SalarioMinimoDf
            Dim R_25MinimoSM As Double = R_MinimoSM * 25
            Dim R_3MinimoSM As Double = R_MinimoSM * 3
            ' Rows are sorted by FECHA in descending order, so element 0 is the newest row dated
            ' at or before the current moment. The period's dates do not affect which rates are
            ' used.
            Dim RS_PORCENTAJEIMSS() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            Dim R_PORCENTAJEIMSS As DataRow
            Dim R_CFP As Double
            Dim R_CPP As Double
            Dim R_PDP As Double
            Dim R_CRPP As Double
            Dim R_IVP As Double
            Dim R_GUARD As Double
            Dim R_IVST As Double
            Dim R_tmpNOMINA As Double
            Dim R_cvp As Double
            Dim R_TasaAPINFO As Double

            ' With no rate row, every rate stays 0 and so do all the components. The first seven
            ' columns are read without a DBNull check, so a null there raises an exception and
            ' nothing is written.
            If RS_PORCENTAJEIMSS.Length > 0 Then
                R_PORCENTAJEIMSS = RS_PORCENTAJEIMSS(0)
                R_CFP = R_PORCENTAJEIMSS.Item("cfp")
                R_CPP = R_PORCENTAJEIMSS.Item("cpp")
                R_PDP = R_PORCENTAJEIMSS.Item("pdp")
                R_CRPP = R_PORCENTAJEIMSS.Item("crpp")
                R_IVP = R_PORCENTAJEIMSS.Item("ivp")
                R_GUARD = R_PORCENTAJEIMSS.Item("guard")
                R_IVST = R_PORCENTAJEIMSS.Item("ivst")
                R_tmpNOMINA = IIf(Not IsDBNull(R_PORCENTAJEIMSS.Item("retiro")), R_PORCENTAJEIMSS.Item("retiro"), 0)
                R_cvp = IIf(Not IsDBNull(R_PORCENTAJEIMSS.Item("cvp")), R_PORCENTAJEIMSS.Item("cvp"), 0)
                R_TasaAPINFO = IIf(Not IsDBNull(R_PORCENTAJEIMSS.Item("APINF")), R_PORCENTAJEIMSS.Item("APINF"), 0)
            End If

            ' Assigning to Integer rounds to the nearest whole number, with halves going to the
            ' even number. So a rescaled DAUS of 4.4998 becomes 4, and 2.5 becomes 2.
            Dim R_AUS As Integer = C("DAUS").Total
            Dim R_INCAP As Integer = C("DINCAP").Total

            Dim R_modalidad As Double
            Dim RS_REGPATRONALES() As DataRow
            Dim R_REGPATRONALES As DataRow
            ' Only the first registration row for the worker is used. If there is none, the risk
            ' rate is 0 and R_RIESGOSTRABI is 0.
            RS_REGPATRONALES = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If RS_REGPATRONALES.Length > 0 Then
                R_REGPATRONALES = RS_REGPATRONALES(0)
                R_modalidad = R_REGPATRONALES.Item("RIESGO_TRABAJO")
            Else
                R_modalidad = 0
            End If

            Dim R_CFI_Cuota_Fija As Double
            Dim R_CPI_Cuota_Patronal_En_Exedente As Double
            Dim R_PDI_Prestaciones_en_dinero As Double
            Dim R_CRPI_Cuota_Patronal_rampi As Double
            Dim R_RIESGOSTRABI As Double
            Dim R_IVI_Invalidez_Y_vida As Double
            Dim R_CVI_Censantia_Y_vejez As Double
            Dim R_GUARDI As Double
            ' The fixed quota is based on the minimum salary, not the worker's salary. Example:
            ' minimum 100, Dias 7, DINCAP 1, CFP 20 gives 100 × 6 × 0.20 = 120.
            R_CFI_Cuota_Fija = R_MinimoSM * (P.Dias - R_INCAP) * (R_CFP / 100)
            ' Only the part of the integrated salary above three minimums is charged. Example: 400
            ' with a minimum of 100 gives an excess of 100 per day.
            If mTRABAJADOR.SueldoIntegrado > R_3MinimoSM Then
                R_CPI_Cuota_Patronal_En_Exedente = (mTRABAJADOR.SueldoIntegrado - R_3MinimoSM) * (P.Dias - R_INCAP) * (R_CPP / 100)
            Else
                R_CPI_Cuota_Patronal_En_Exedente = 0
            End If
            R_PDI_Prestaciones_en_dinero = (mTRABAJADOR.SueldoIntegrado) * (P.Dias - R_INCAP) * (R_PDP / 100)
            R_CRPI_Cuota_Patronal_rampi = (mTRABAJADOR.SueldoIntegrado) * (P.Dias - R_INCAP) * (R_CRPP / 100)
            R_RIESGOSTRABI = (mTRABAJADOR.SueldoIntegrado) * (P.Dias - (R_INCAP + R_AUS)) * (R_modalidad / 100)

            ' From 25 minimums upward, the base is R_MinimoSM × R_IVST instead of the salary. The
            ' threshold is fixed at 25, but the capped base uses the IVST value from the rate row.
            ' The CV calculation below follows the same rule.
            If mTRABAJADOR.SueldoIntegrado >= R_25MinimoSM Then
                R_IVI_Invalidez_Y_vida = (R_MinimoSM * R_IVST) * (P.Dias - (R_INCAP + R_AUS)) * (R_IVP / 100)
            Else
                R_IVI_Invalidez_Y_vida = ((mTRABAJADOR.SueldoIntegrado) * (P.Dias - (R_INCAP + R_AUS))) * (R_IVP / 100)
            End If
            R_GUARDI = (mTRABAJADOR.SueldoIntegrado) * (P.Dias - (R_INCAP + R_AUS)) * (R_GUARD / 100)
            If mTRABAJADOR.SueldoIntegrado >= R_25MinimoSM Then
                R_CVI_Censantia_Y_vejez = ((R_MinimoSM * R_IVST) * (P.Dias - (R_INCAP + R_AUS))) * (R_cvp / 100)
            Else
                R_CVI_Censantia_Y_vejez = ((mTRABAJADOR.SueldoIntegrado) * (P.Dias - (R_INCAP + R_AUS))) * (R_cvp / 100)
            End If

            ' PROIV and PROCV expose two of the components separately. PIMSP also includes both of
            ' them in its total.
            C("PROIV").Total = R_IVI_Invalidez_Y_vida
            C("PROCV").Total = R_CVI_Censantia_Y_vejez
            C("PIMSP").Total = R_CFI_Cuota_Fija + R_CPI_Cuota_Patronal_En_Exedente + R_PDI_Prestaciones_en_dinero + R_CRPI_Cuota_Patronal_rampi + R_RIESGOSTRABI + R_IVI_Invalidez_Y_vida + R_GUARDI + R_CVI_Censantia_Y_vejez

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision equals integrated salary × (period days − rounded DAUS) × 0.05. Example: 300 × (7
    ''' − 1) × 0.05 = 90. When c_SEPD has forced DAUS to 7 in a 7-day period, the result is 0.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                            As Object
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim AUS As Integer = C("DAUS").Total
            C("PINFP").Total = T.SueldoIntegrado * (mPERIODO.Dias - AUS) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up dias_aguinaldo by worker type and seniority, then prorates it over DNOM + DPEND
    ''' days at the daily salary. Example: 15 days, DNOM 7, DPEND 0 and salary 200 give 15/365 × 7 ×
    ''' 200 ≈ 57.53. If no table row matches, the result is 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                          As Object
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, so hiring on Dec 31 and a
            ' period ending Jan 1 gives 1 + 1 = 2.
            Dim antiguedad As Integer = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            Dim RS_TIPOSINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim monto As Double
            If RS_TIPOSINTEGRACION.Length > 0 Then
                ' CInt rounds any fractional day count before the division.
                monto = ((CInt(RS_TIPOSINTEGRACION(0).Item("dias_aguinaldo")) / 365) * (C("DNOM").Total + C("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            C("PROAG").Total = monto
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but stores the result in
    ''' AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                          As Object
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            Dim RS_TIPOSINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim monto As Double
            If RS_TIPOSINTEGRACION.Length > 0 Then
                monto = ((CInt(RS_TIPOSINTEGRACION(0).Item("dias_aguinaldo")) / 365) * (C("DNOM").Total + C("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            C("AGUI").Total = monto
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same proration as the aguinaldo provisions, but with the dias_vacaciones column,
    ''' and writes PVAC. If no row matches, the result is 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                         As Object
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            Dim RS_TIPOSINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim monto As Double
            If RS_TIPOSINTEGRACION.Length > 0 Then
                monto = ((CInt(RS_TIPOSINTEGRACION(0).Item("dias_vacaciones")) / 365) * (C("DNOM").Total + C("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            C("PVAC").Total = monto
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates the vacation proration times porcentaje_prima/100. Example: 12 days, DNOM 7,
    ''' salary 200 and 25 percent give 12/365 × 7 × 200 × 0.25 ≈ 11.51.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                   As Object
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            Dim RS_TIPOSINTEGRACION As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim monto As Double
            If RS_TIPOSINTEGRACION.Length > 0 Then
                ' Storing the value in an Integer rounds a fractional dias_vacaciones before it is
                ' used.
                Dim diasvac As Integer = RS_TIPOSINTEGRACION(0).Item("dias_vacaciones")
                Dim porcpv As Double = RS_TIPOSINTEGRACION(0).Item("porcentaje_prima")
                monto = ((diasvac / 365) * (C("DNOM").Total + C("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (porcpv / 100)
            End If
            C("PROPV").Total = monto
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision equals integrated salary × (period days − rounded DAUS) × 0.02. Example: 300 × 6 ×
    ''' 0.02 = 36.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                       As Object
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim RETIRO As Double
            Dim AUS As Integer = C("DAUS").Total
            RETIRO = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - AUS) * 0.02
            C("SAR").Total = RETIRO
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERC is reset to 0 first so a recalculation does not add onto an earlier sum. It then adds
    ''' the Total of every concept with type "P" and Totaliza set, so it must run after those
    ''' concepts are final.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                       As Object
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cp As CLS_CONCEPTO
            C("PERC").Total = 0
            For Each cp In mCONCEPTOS
                If cp.TipoConcepto.Trim = "P" And cp.Totaliza Then
                    C("PERC").Total += cp.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as c_PERC_PERCEPCIONES_, but sums concepts of type "D" into DEDU after
    ''' resetting it to 0.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                      As Object
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cp As CLS_CONCEPTO
            C("DEDU").Total = 0
            For Each cp In mCONCEPTOS
                If cp.TipoConcepto.Trim = "D" And cp.Totaliza Then
                    C("DEDU").Total += cp.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
