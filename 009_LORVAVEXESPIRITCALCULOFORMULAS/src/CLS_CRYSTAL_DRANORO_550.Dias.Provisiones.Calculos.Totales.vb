' Payroll concept calculators for one worker and one period: each method reads totals already
' stored in the shared concepts collection and writes its result back into a concept's Total
' (sometimes Cap1), instead of returning a value. Order of calls matters because later methods
' read what earlier ones stored: DVIG needs DVAC, DIASC and DPXP; SEPD needs DNOM and DVIG; the
' PIMSP, PINFP and SAR provisions read DAUS and DINCAP; the aguinaldo and vacation provisions read
' DNOM and DPEND. Both c_SEPD_SeptimoDia and c_DAUS_DiasAusentismos write DAUS, so whichever runs
' last decides it. c_PERC_PERCEPCIONES_ sums other totals and belongs after them. Every method
' catches its own exceptions, shows them in a message box and carries on.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports System.Runtime.InteropServices.Marshal

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

    'DVIG Dias de vigencia
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Local copies refer to the same objects as the parameters, so writes through vl_Conceptos
        ' update the caller's collection.
        Dim vl_Trabajador As CLS_TRABAJADORc
        Dim vl_Periodo As CLS_PERIODO
        Dim vl_Conceptos As CLS_COLLECTION_CONCEPTOS


        Try
            vl_Trabajador = mTRABAJADOR
            vl_Periodo = mPERIODO
            vl_Conceptos = mCONCEPTOS
            Dim vlDiasFaltas As Double = 0
            Dim vlDiasAusencias As Double = 0
            ' A captured value in Cap1 overrides the calculation entirely, including the clamp to
            ' zero below.
            If vl_Conceptos("DVIG").Capturado Then
                vl_Conceptos("DVIG").Total = vl_Conceptos("DVIG").Cap1
            Else

                ' Only DVAC, DIASC and DPXP lower the result; the absence sum on the next line is
                ' used only for the Q-category test further down.
                vlDiasFaltas = vl_Conceptos("DVAC").Total + vl_Conceptos("DIASC").Total + vl_Conceptos("DPXP").Total
                vlDiasAusencias = vl_Conceptos("DIASF").Total + vl_Conceptos("DIASO").Total + vl_Conceptos("DIASP").Total + vl_Conceptos("DIASR").Total + vl_Conceptos("DIASS").Total
                ' Example: DiasTrabajados 15, DVAC 2, DIASC 1, DPXP 0 gives DVIG 12.
                vl_Conceptos("DVIG").Total = vl_Trabajador.DiasTrabajados - vlDiasFaltas

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' When PagoVigencia is "NO", the category's first letter is "Q" and the listed
                    ' absences exceed DiasTrabajados, the subtraction is dropped. Example: 16
                    ' absence days against 15 worked resets DVIG to 15.
                    If Mid(vl_Periodo.Categoria, 1, 1) = "Q" And vlDiasAusencias > vl_Trabajador.DiasTrabajados Then
                        vl_Conceptos("DVIG").Total = vl_Trabajador.DiasTrabajados
                    End If
                End If
                ' The clamp keeps DVIG from going negative when the subtracted days exceed
                ' DiasTrabajados, e.g. 15 − 18 becomes 0.
                If vl_Conceptos("DVIG").Total < 0 Then
                    vl_Conceptos("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The message includes the worker's key, so a failure names the worker being
            ' processed.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vl_Trabajador.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Produces the SEPD values and then overwrites DAUS, so a DAUS set earlier by
    ''' c_DAUS_DiasAusentismos is replaced if this runs afterwards.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vl_Trabajador As CLS_TRABAJADORc
        Try
            vl_Trabajador = mTRABAJADOR
            Dim vl_Periodo As CLS_PERIODO = mPERIODO
            Dim vl_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same PagoVigencia switch as in c_DVIG_DiasTrabajados: "NO" bases the value on DNOM,
            ' any other setting on DVIG.
            Dim vlDSD As Double
            If gPARAMS02.PagoVigencia = "NO" Then
                vlDSD = vl_Conceptos("DNOM").Total / 6
            Else
                vlDSD = vl_Conceptos("DVIG").Total / 6
            End If

            ' Cap1 always holds DNOM/6; Total holds DNOM/6 when PagoVigencia is "NO", else DVIG/6.
            ' DNOM and DVIG must be computed first. Example: with PagoVigencia not "NO", DVIG 12 gives Total 2.
            vl_Conceptos("SEPD").Cap1 = vl_Conceptos("DNOM").Total / 6
            vl_Conceptos("SEPD").Total = vlDSD

            'Aplicar regla 2012 
            If vl_Periodo.Dias = 7 Then
                vl_Conceptos("SEPD").Cap1 = 0
                vl_Conceptos("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS becomes the sum of eight day concepts (including
            ' DINCAP), so those must already be computed. Any other setting fixes DAUS at 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                vl_Conceptos("DAUS").Total = vl_Conceptos("DIASF").Total + vl_Conceptos("DINCAP").Total + vl_Conceptos("DIASM").Total + vl_Conceptos("DIAST").Total + vl_Conceptos("DIASO").Total + vl_Conceptos("DIASP").Total + vl_Conceptos("DIASR").Total + vl_Conceptos("DIASS").Total
            Else
                vl_Conceptos("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & vl_Trabajador.Clave.Trim() & "): " & ex.Message)
        End Try


    End Function

    'Se actualiza el concepto y se almacena para ser utilizado en otros conceptos
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Error messages here and in the next few methods omit the worker key.
        Try
            Dim vl_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim vl_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A non-zero Cap1 counts as an override even when Capturado is false; a captured zero
            ' also wins over the worker's DiasAusentismo.
            If vl_Conceptos("DAUS").Cap1 <> 0 Or vl_Conceptos("DAUS").Capturado Then
                vl_Conceptos("DAUS").Total = vl_Conceptos("DAUS").Cap1
            Else
                vl_Conceptos("DAUS").Total = vl_Trabajador.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's special-permission absences inside the period and stores the count in
    ''' DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim vl_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim vl_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vlPeriodo As CLS_PERIODO = mPERIODO
            ' vlTotal starts at 0 (Integer default), so a worker with no absence table gets DPE 0.
            Dim vlTabla As System.Data.DataTable = vl_Trabajador.GetAusentismos
            Dim vlCadena As String
            Dim vlTotal As Integer

            If Not vlTabla Is Nothing Then
                ' Dates go into the filter as #MM/dd/yyyy# literals, the form DataTable.Select
                ' parses regardless of regional settings; both ends of the period are inclusive.
                vlCadena = "(fecha_ausentismo>=#" & Format(vlPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                           "(fecha_ausentismo<=#" & Format(vlPeriodo.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                ' Each matching row counts as one day, so two rows on the same date count twice.
                vlTotal = vlTabla.Select(vlCadena).Length
            End If
            vl_Conceptos("DPE").Total = vlTotal
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Copies the worker's rest days straight into DDESC, with no captured override.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vl_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same override rule as DAUS: a non-zero Cap1 or the Capturado flag replaces the
            ' worker's DiasIncapacidad.
            If vl_Conceptos("DINCAP").Cap1 <> 0 Or vl_Conceptos("DINCAP").Capturado Then
                vl_Conceptos("DINCAP").Total = vl_Conceptos("DINCAP").Cap1
            Else
                vl_Conceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds the PIMSP provision from eight parts. It also stores two of those parts in PROIV and
    ''' PROCV. Inputs are DAUS, DINCAP, DNOM and DPEND plus the rates table.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim vl_Periodo As CLS_PERIODO = mPERIODO
            Dim vl_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The daily base is UMA_Diario when PIMSP's AplicaUma is "SI", otherwise
            ' SalarioMinimoDf. The cap below is 25 times this base and the threshold 3 times it.
            ' Example: base 100 gives cap 2500 and threshold 300.
            Dim vlUMADiario As Double = IIf(vl_Conceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vlCVUMA As Double = vlUMADiario * 25
            Dim vlSMDF As Double = vlUMADiario * 3

            Dim vlDiasXmes = DateTime.DaysInMonth(Year(vl_Periodo.FechaInicial), Month(vl_Periodo.FechaInicial))
            Dim vlDiasFaltas As Integer
            Dim vlDiasIncapacidades As Integer
            Dim vlCFP As Double = 0
            Dim vlCPP As Double = 0
            Dim vlPDP As Double = 0
            Dim vlCRPP As Double = 0
            Dim vlIVP As Double = 0
            Dim vlGUARDER As Double = 0
            Dim vlIVST As Double = 0
            Dim vlRETIRO As Double = 0
            Dim vlCVP As Double = 0
            Dim vlAPINF As Double = 0

            Dim rowMPS As DataRow


            Dim dblTasaImssPatronal As Double

            Dim dblSolidaridad As Double

            Dim dblCuotaImss As Double

            Dim vlSeptimoDia As Integer = 0
            ' Rows sorted by FECHA descending make the first row the latest rate set not after
            ' now. With no row, every rate stays 0, so only the risk term can be non-zero.
            Dim rowPORCIMSS() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rowPORCIMSS.Length > 0 Then
                rowMPS = rowPORCIMSS(0)
                vlCFP = rowMPS("cfp")
                vlCPP = rowMPS("cpp")
                vlPDP = rowMPS("pdp")
                vlCRPP = rowMPS("crpp")
                vlIVP = rowMPS("ivp")
                vlGUARDER = rowMPS("guard")
                vlIVST = rowMPS("ivst")
                ' Only retiro, cvp and APINF are guarded against DBNull; a null in the other rate
                ' columns raises an error and skips the whole provision.
                vlRETIRO = IIf(Not IsDBNull(rowMPS("retiro")), rowMPS("retiro"), 0)
                vlCVP = IIf(Not IsDBNull(rowMPS("cvp")), rowMPS("cvp"), 0)
                vlAPINF = IIf(Not IsDBNull(rowMPS("APINF")), rowMPS("APINF"), 0)
            End If


            ' Faltas are DAUS minus DINCAP, so DAUS must already include the disability days or
            ' faltas go negative.
            vlDiasFaltas = vl_Conceptos("DAUS").Total - vl_Conceptos("DINCAP").Total
            vlDiasIncapacidades = vl_Conceptos("DINCAP").Total

            Dim rowPAT As DataRow
            ' The risk rate comes from the first employer-registration row for the worker's key;
            ' no row gives a rate of 0.
            Dim rowPATs() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rowPATs.Length > 0 Then
                rowPAT = rowPATs(0)
                dblSolidaridad = rowPAT.Item("RIESGO_TRABAJO")
            Else
                dblSolidaridad = 0
            End If

            ' vlSeptimoDia is fixed at 0 here, so the day basis is period days minus disability
            ' days. Example: base 100, Dias 15, DINCAP 1, cfp 20.4 gives 100 × 14 × 0.204 = 285.6.
            dblCuotaImss = vlUMADiario * (vl_Periodo.Dias + vlSeptimoDia - vlDiasIncapacidades) * (vlCFP / 100)
            ' Only the part of SueldoIntegrado above three times the base is charged. Example: 500
            ' against a threshold of 300 charges 200 per day.
            If mTRABAJADOR.SueldoIntegrado > vlSMDF Then
                dblTasaImssPatronal = (mTRABAJADOR.SueldoIntegrado - vlSMDF) * (vl_Periodo.Dias + vlSeptimoDia - vlDiasIncapacidades) * (vlCPP / 100)
            Else
                dblTasaImssPatronal = 0
            End If

            ' This term and the next charge the full SueldoIntegrado over days net of disability
            ' only. Faltas are not subtracted.
            Dim dblGastosMedicosPension As Double = mTRABAJADOR.SueldoIntegrado * (vl_Periodo.Dias + vlSeptimoDia - vlDiasIncapacidades) * (vlPDP / 100)


            Dim dblInvalidezyVidaPatronal As Double = mTRABAJADOR.SueldoIntegrado * (vl_Periodo.Dias + vlSeptimoDia - vlDiasIncapacidades) * (vlCRPP / 100)

            ' From here on the day basis subtracts faltas as well as disability days.
            Dim dblRiesgoTrabajo As Double = mTRABAJADOR.SueldoIntegrado * (vl_Periodo.Dias + vlSeptimoDia - (vlDiasIncapacidades + vlDiasFaltas)) * (dblSolidaridad / 100)

            Dim dblIVSuaTrabajador As Double
            ' At or above the 25-times cap, the wage side is replaced by vlUMADiario × ivst; below
            ' it, SueldoIntegrado is used.
            If mTRABAJADOR.SueldoIntegrado >= vlCVUMA Then
                dblIVSuaTrabajador = vlUMADiario * vlIVST * (vl_Periodo.Dias - (vlDiasIncapacidades + vlDiasFaltas)) * (vlIVP / 100)
            Else
                dblIVSuaTrabajador = mTRABAJADOR.SueldoIntegrado * (vl_Periodo.Dias + vlSeptimoDia - (vlDiasIncapacidades + vlDiasFaltas)) * (vlIVP / 100)
            End If

            Dim dblGuarderia As Double = mTRABAJADOR.SueldoIntegrado * (vl_Periodo.Dias + vlSeptimoDia - (vlDiasIncapacidades + vlDiasFaltas)) * (vlGUARDER / 100)


            Dim dblCesantiaVejezTrabajador As Double

            Dim dblTotalDedCvuma As Double

            Dim dblTotalPercCvuma As Double

            ' Same cap switch for the cvp term. The DNOM + DPEND and APINF values computed in both
            ' branches are not stored in any concept.
            If mTRABAJADOR.SueldoIntegrado >= vlCVUMA Then
                dblCesantiaVejezTrabajador = vlUMADiario * vlIVST * (vl_Periodo.Dias + vlSeptimoDia - (vlDiasIncapacidades + vlDiasFaltas)) * (vlCVP / 100)

                dblTotalDedCvuma = vl_Conceptos("DNOM").Total + vl_Conceptos("DPEND").Total

                dblTotalPercCvuma = vlAPINF / 100
            Else
                dblCesantiaVejezTrabajador = mTRABAJADOR.SueldoIntegrado * (vl_Periodo.Dias + vlSeptimoDia - (vlDiasIncapacidades + vlDiasFaltas)) * (vlCVP / 100)
                dblTotalDedCvuma = vlUMADiario * dblTotalDedCvuma
                dblTotalDedCvuma = mTRABAJADOR.SueldoIntegrado

                dblTotalDedCvuma = vl_Conceptos("DNOM").Total + vl_Conceptos("DPEND").Total

                dblTotalPercCvuma = vlAPINF / 100
            End If

            ' PROIV and PROCV keep the two worker-side parts separately, so they remain available
            ' after PIMSP holds only the sum.
            vl_Conceptos("PROIV").Total = dblIVSuaTrabajador
            vl_Conceptos("PROCV").Total = dblCesantiaVejezTrabajador

            ' Adds all eight parts. A failure in any earlier step leaves PIMSP, PROIV and PROCV
            ' with their previous values.
            vl_Conceptos("PIMSP").Total = dblCuotaImss + _
                                       dblTasaImssPatronal + _
                                       dblGastosMedicosPension + _
                                       dblInvalidezyVidaPatronal + _
                                       dblRiesgoTrabajo + _
                                       dblIVSuaTrabajador + _
                                       dblGuarderia + _
                                       dblCesantiaVejezTrabajador


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Provision at 5% of SueldoIntegrado over paid days, where paid days are period days plus an
    ''' extra day minus DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vl_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim vlCOnceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vl_Periodo As CLS_PERIODO = mPERIODO
            Dim vlDiasXmes = DateTime.DaysInMonth(Year(vl_Periodo.FechaInicial), Month(vl_Periodo.FechaInicial))
            Dim vlDiasFaltas As Integer
            Dim vlSeptimoDia As Integer = 0
            ' The extra day is added only when every condition holds. The month of FechaInicial
            ' must have 31 days. The category and worker type must start with "Q" and "C".
            ' IsMesFin and PagoConfianza must both be true. AGUI, PVAC and SAR repeat the same
            ' test.
            If vlDiasXmes = 31 And Mid(vl_Periodo.Categoria, 1, 1) = "Q" And vl_Periodo.IsMesFin = True And _
               Mid(vl_Trabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                vlSeptimoDia = 1
            End If
            vlDiasFaltas = vlCOnceptos("DAUS").Total

            ' Example: SueldoIntegrado 400, Dias 15, extra day 1, DAUS 2 gives 400 × 14 × 0.05 =
            ' 280.
            vlCOnceptos("PINFP").Total = vl_Trabajador.SueldoIntegrado * (vl_Periodo.Dias + vlSeptimoDia - vlDiasFaltas) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Aguinaldo provision: the factor table gives annual days for the worker type and seniority,
    ''' prorated by 365 over DNOM + DPEND days at SueldoDiario.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vlCOnceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, not completed years.
            ' Example: hired in December, period ending the next January gives 1, so seniority 2.
            Dim vlAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim vlTotal As Double
            Dim vlQuery1 As System.Data.DataRow()
            ' Seniority is compared as quoted text against the antiguedad column; a worker type or
            ' seniority with no row leaves the provision at 0.
            vlQuery1 = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vlAntiguedad & "'")
            If vlQuery1.Length > 0 Then
                ' Example: 15 aguinaldo days, DNOM + DPEND 15, SueldoDiario 365 gives 15 / 365 ×
                ' 15 × 365 = 225.
                vlTotal = CInt(vlQuery1(0).Item("dias_aguinaldo")) / 365 * (vlCOnceptos("DNOM").Total + vlCOnceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' Written even when no row matched, so PROAG is reset to 0 rather than keeping an
            ' earlier value.
            vlCOnceptos("PROAG").Total = vlTotal

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same formula as c_PROAG_PROVISION_AGUINALDO_, but the extra day is added to DNOM + DPEND.
    ''' Seniority comes from AniosCumplidos instead of DateDiff. The result goes to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vlCOnceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vl_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim vl_Periodo As CLS_PERIODO = mPERIODO
            'Buscar si es septimo dia
            Dim vlDiasXmes = DateTime.DaysInMonth(Year(vl_Periodo.FechaInicial), Month(vl_Periodo.FechaInicial))
            Dim vlSeptimoDia As Integer = 0
            If vlDiasXmes = 31 And Mid(vl_Periodo.Categoria, 1, 1) = "Q" And vl_Periodo.IsMesFin = True And _
               Mid(vl_Trabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                vlSeptimoDia = 1
            End If

            Dim vlAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim vlTotal As Double
            Dim vlQuery1 As System.Data.DataRow()
            vlQuery1 = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vlAntiguedad & "'")
            If vlQuery1.Length > 0 Then
                ' Example: 15 days, DNOM + DPEND 15 plus the extra day, SueldoDiario 365 gives 15
                ' / 365 × 16 × 365 = 240.
                vlTotal = CInt(vlQuery1(0).Item("dias_aguinaldo")) / 365 * (vlCOnceptos("DNOM").Total + vlCOnceptos("DPEND").Total + vlSeptimoDia) * mTRABAJADOR.SueldoDiario
            End If

            vlCOnceptos("AGUI").Total = vlTotal

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation provision: same lookup and extra day as AGUI, but using the dias_vacaciones column
    ''' and storing into PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vlCOnceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vl_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim vl_Periodo As CLS_PERIODO = mPERIODO
            'Buscar si es septimo dia
            Dim vlDiasXmes = DateTime.DaysInMonth(Year(vl_Periodo.FechaInicial), Month(vl_Periodo.FechaInicial))
            Dim vlSeptimoDia As Integer = 0
            If vlDiasXmes = 31 And Mid(vl_Periodo.Categoria, 1, 1) = "Q" And vl_Periodo.IsMesFin = True And _
               Mid(vl_Trabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                vlSeptimoDia = 1
            End If

            Dim vlAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim vlTotal As Double
            Dim vlQuery1 As System.Data.DataRow()
            vlQuery1 = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vlAntiguedad & "'")
            If vlQuery1.Length > 0 Then
                ' Example: 12 vacation days, 16 paid days, SueldoDiario 365 gives 12 / 365 × 16 ×
                ' 365 = 192.
                vlTotal = CInt(vlQuery1(0).Item("dias_vacaciones")) / 365 * (vlCOnceptos("DNOM").Total + vlCOnceptos("DPEND").Total + vlSeptimoDia) * mTRABAJADOR.SueldoDiario
            End If
            vlCOnceptos("PVAC").Total = vlTotal

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium provision: the vacation amount without the extra day, scaled by the row's
    ''' porcentaje_prima.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vlCOnceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vlAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim vlTotal As Double
            Dim vlQuery1 As System.Data.DataRow()
            vlQuery1 = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vlAntiguedad & "'")
            If vlQuery1.Length > 0 Then
                ' Both columns are read from the same factor row, so days and percentage always
                ' come from the same seniority band.
                Dim vlDias As Integer = vlQuery1(0).Item("dias_vacaciones")
                Dim vlPorcentaje As Double = vlQuery1(0).Item("porcentaje_prima")
                ' Example: 12 days, DNOM + DPEND 15, SueldoDiario 365, 25% gives (12 / 365) × 15 ×
                ' 365 × 0.25 = 45.
                vlTotal = (vlDias / 365) * (vlCOnceptos("DNOM").Total + vlCOnceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (vlPorcentaje / 100)
            End If
            vlCOnceptos("PROPV").Total = vlTotal

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provision at 2% of SueldoIntegrado over paid days, where paid days are period days plus the
    ''' extra day minus DAUS.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim vl_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vl_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim vl_Periodo As CLS_PERIODO = mPERIODO

            'Buscar si es septimo dia
            Dim vlDiasXmes = DateTime.DaysInMonth(Year(vl_Periodo.FechaInicial), Month(vl_Periodo.FechaInicial))
            Dim vlSeptimoDia As Integer = 0
            If vlDiasXmes = 31 And Mid(vl_Periodo.Categoria, 1, 1) = "Q" And vl_Periodo.IsMesFin = True And _
               Mid(vl_Trabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                vlSeptimoDia = 1
            End If

            Dim vlFA As Integer
            vlFA = vl_Conceptos("DAUS").Total
            ' Example: SueldoIntegrado 400, Dias 15, extra day 1, DAUS 2 gives 400 × 14 × 0.02 =
            ' 112.
            Dim vlENTERO As Double = mTRABAJADOR.SueldoIntegrado * (vl_Periodo.Dias + vlSeptimoDia - vlFA) * 0.02
            vl_Conceptos("SAR").Total = vlENTERO

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets a fixed AYDE amount only for workers matching one type, company and branch.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vlCOnceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vl_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' Every condition must hold: active, type "SAB", company "003" and branch "043", after
            ' trimming.
            If vl_Trabajador.Activo = True AndAlso vl_Trabajador.TipoTrabajador.Trim() = "SAB" AndAlso _
                       (vl_Trabajador.ClaveCompania.Trim() = "003" And vl_Trabajador.ClaveSucursal.Trim() = "043") Then
                ' When the conditions fail, AYDE is not reset, so it keeps whatever Total it
                ' already had.
                vlCOnceptos("AYDE").Total = 210
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals perceptions into PERC and adjustments into NOGR, so it must run after every concept
    ''' it sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim vlCOncepto As CLS_CONCEPTO
        Try
            ' Both accumulators are zeroed first so repeated runs for the same worker do not add
            ' onto an earlier sum.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            ' A "P" concept with Totaliza true adds to PERC. A "P" concept whose ClaseCon is
            ' "AJUSTE" adds to NOGR whatever its Totaliza, so one concept can count in both.
            For Each vlCOncepto In mCONCEPTOS
                If vlCOncepto.TipoConcepto.Trim() = "P" And vlCOncepto.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += vlCOncepto.Total
                End If

                If vlCOncepto.TipoConcepto.Trim() = "P" And vlCOncepto.ClaseCon.Trim() = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += vlCOncepto.Total
                End If
            Next
        Catch ex As Exception
            ' An error mid-loop leaves PERC and NOGR as partial sums of the concepts visited so
            ' far.
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function


End Class
