' Computes one worker's payroll concept totals by writing into the shared CLS_COLLECTION_CONCEPTOS
' passed to every method: day counts (DVIG, SEPD, DAUS, DPE, DDESC, DINCAP), employer provisions
' (PIMSP, PINFP, PROAG, AGUI, PVAC, PROPV, SAR, AYDE) and the perception sums PERC and NOGR. The
' methods share no fields; they share state only through the concept Totals, the global gPARAMS02
' settings and the global tables dbPORCIMSS, dbTIPOSINTEGRACION and gdtREgPATRONALES. Because each
' method reads Totals that other methods write, call order matters: DAUS, DINCAP, DVIG, DNOM and
' DPEND must hold their values before SEPD and the provisions run, and PERC must run after every
' perception it sums. c_SEPD_SeptimoDia and c_DAUS_DiasAusentismos both write DAUS, so whichever
' runs last decides the value. Each method catches its own exception and shows it in a MessageBox,
' which can leave some totals written and others not; no method sets a return value, so each
' returns Nothing.
Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO

#Region "Dias Trabajados"

    ''' <summary>
    ''' If DVIG was captured by hand, its Cap1 is used as is; otherwise DVIG is DiasTrabajados minus
    ''' the paid-leave days DVAC + DIASC + DPXP, floored at 0. Example: DiasTrabajados 15, DVAC 3,
    ''' DIASC 0 and DPXP 2 give 15 - 5 = 10.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        Dim lfrmTRABAJADOR As CLS_TRABAJADORc
        Dim lfrmPERIODO As CLS_PERIODO
        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDiasPorPagar As Double = 0
        Dim lDiasSinPagar As Double = 0

        Try
            lfrmTRABAJADOR = mTRABAJADOR
            lfrmPERIODO = mPERIODO
            lfrmCONCEPTOS = mCONCEPTOS

            ' A manual capture wins over any computed value, including a captured 0.
            If lfrmCONCEPTOS.Item("DVIG").Capturado = True Then
                lfrmCONCEPTOS.Item("DVIG").Total = lfrmCONCEPTOS.Item("DVIG").Cap1
            Else


                ' These paid-leave days are the only amounts subtracted from DiasTrabajados.
                lDiasPorPagar = lfrmCONCEPTOS.Item("DVAC").Total + lfrmCONCEPTOS.Item("DIASC").Total + lfrmCONCEPTOS.Item("DPXP").Total

                ' The unpaid days are never subtracted here; they only drive the quincenal check
                ' below.
                lDiasSinPagar = lfrmCONCEPTOS.Item("DIASF").Total + lfrmCONCEPTOS.Item("DIASO").Total + lfrmCONCEPTOS.Item("DIASP").Total + lfrmCONCEPTOS.Item("DIASR").Total + lfrmCONCEPTOS.Item("DIASS").Total

                lfrmCONCEPTOS.Item("DVIG").Total = lfrmTRABAJADOR.DiasTrabajados - lDiasPorPagar

                '@deshabilitar esta opcion para saber Dias SISTEMA
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For a period category starting with "Q", when unpaid days exceed
                    ' DiasTrabajados, DVIG is reset to the full DiasTrabajados instead of the
                    ' subtracted value. Example: DiasTrabajados 15, DIASF 16 and DVAC 3 give 15,
                    ' not 12.
                    If Mid(lfrmPERIODO.Categoria, 1, 1) = "Q" And lDiasSinPagar > lfrmTRABAJADOR.DiasTrabajados Then
                        lfrmCONCEPTOS.Item("DVIG").Total = lfrmTRABAJADOR.DiasTrabajados 'Vigencia=15 si Faltas=15
                    End If
                End If

                ' The subtraction can go negative when paid leave exceeds DiasTrabajados, so the
                ' result is floored at 0.
                If lfrmCONCEPTOS.Item("DVIG").Total < 0 Then
                    lfrmCONCEPTOS.Item("DVIG").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lfrmTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SEPD.Cap1 is DNOM / 6 and SEPD.Total is DVIG / 6, and both are 0 when the period has 7 days.
    ''' DAUS is also overwritten, so DNOM and DVIG must already be set. Example: DVIG 12 and DNOM 15
    ''' give Total 2 and Cap1 2.5.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        Dim lfrmTRABAJADOR As CLS_TRABAJADORc
        Dim lfrmPERIODO As CLS_PERIODO
        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim l3Septimo As Object
        Dim l6Septimo As Object

        Try
            lfrmTRABAJADOR = mTRABAJADOR
            lfrmPERIODO = mPERIODO
            lfrmCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                l3Septimo = lfrmCONCEPTOS.Item("DNOM").Total / 6
            Else
                l3Septimo = lfrmCONCEPTOS.Item("DVIG").Total / 6
            End If

            ' Cap1 and Total come from different day concepts: Cap1 uses DNOM, Total uses DVIG.
            lfrmCONCEPTOS.Item("SEPD").Cap1 = lfrmCONCEPTOS.Item("DNOM").Total / 6
            lfrmCONCEPTOS("SEPD").Total = lfrmCONCEPTOS("DVIG").Total / 6

            ' A 7-day period gets no seventh-day amount. This check comes after the division, so
            ' it overrides both values.
            If lfrmPERIODO.Dias = 7 Then
                lfrmCONCEPTOS.Item("SEPD").Cap1 = 0
                lfrmCONCEPTOS.Item("SEPD").Total = 0
            End If

            ' This replaces whatever c_DAUS_DiasAusentismos wrote. PIMSP, PINFP and SAR later
            ' subtract DAUS, so the order of the two methods changes those provisions. With
            ' PagoVigencia "NO", DAUS is the sum of eight absence concepts, incapacity (DINCAP)
            ' included.
            If gPARAMS02.PagoVigencia = "NO" Then
                lfrmCONCEPTOS.Item("DAUS").Total = lfrmCONCEPTOS.Item("DIASF").Total + lfrmCONCEPTOS.Item("DINCAP").Total + lfrmCONCEPTOS.Item("DIASM").Total + lfrmCONCEPTOS.Item("DIAST").Total + lfrmCONCEPTOS.Item("DIASO").Total + lfrmCONCEPTOS.Item("DIASP").Total + lfrmCONCEPTOS.Item("DIASR").Total + lfrmCONCEPTOS.Item("DIASS").Total
            Else
                ' For any PagoVigencia other than "NO", DAUS is a fixed 7, whatever the period
                ' length.
                lfrmCONCEPTOS.Item("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & lfrmTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAUS takes its captured Cap1 when one exists; otherwise it takes the worker's
    ''' DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '**************************************************************************
        Try
            Dim lfrmTRABAJADOR As CLS_TRABAJADORc
            Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            lfrmTRABAJADOR = mTRABAJADOR
            lfrmCONCEPTOS = mCONCEPTOS
            '20241114 cambio 
            If lfrmCONCEPTOS.Item("DAUS").Cap1 <> 0 Or lfrmCONCEPTOS.Item("DAUS").Capturado = True Then
                lfrmCONCEPTOS.Item("DAUS").Total = lfrmCONCEPTOS.Item("DAUS").Cap1
            Else
                lfrmCONCEPTOS.Item("DAUS").Total = lfrmTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, one day per row, and
    ''' stores the count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '**************************************************************************
        Try
            Dim lfrmTRABAJADOR As CLS_TRABAJADORc
            Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lfrmPERIODO As CLS_PERIODO
            Dim lTABLE As DataTable
            Dim lFILTER As String
            Dim lDias_PEspecial As Integer

            lfrmTRABAJADOR = mTRABAJADOR
            lfrmCONCEPTOS = mCONCEPTOS
            lfrmPERIODO = mPERIODO

            lTABLE = lfrmTRABAJADOR.GetAusentismos
            If Not lTABLE Is Nothing Then
                ' DataTable filter expressions take date literals in #MM/dd/yyyy# form, hence the
                ' explicit Format. Both bounds are inclusive, so an absence on FechaInicial or
                ' FechaFinal is counted.
                lFILTER = "(fecha_ausentismo>=#" & Format(lfrmPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(lfrmPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                lDias_PEspecial = lTABLE.Select(lFILTER).Length
            End If
            ' This runs even when GetAusentismos returns Nothing, so DPE is then reset to 0 rather
            ' than left at a prior value.
            lfrmCONCEPTOS.Item("DPE").Total = lDias_PEspecial
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DDESC is copied from the worker with no manual-capture override, unlike DAUS and DINCAP.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '**************************************************************************
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DINCAP follows the same rule as DAUS: a captured or nonzero Cap1 wins; otherwise the
    ''' worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '**************************************************************************
        Try
            Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            lfrmCONCEPTOS = mCONCEPTOS
            '20241121 premio
            If lfrmCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or lfrmCONCEPTOS.Item("DINCAP").Capturado = True Then
                lfrmCONCEPTOS.Item("DINCAP").Total = lfrmCONCEPTOS.Item("DINCAP").Cap1
            Else
                lfrmCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Provisiones"

    ''' <summary>
    ''' Builds the employer IMSS provision from eight parts, each a daily base × billable days ×
    ''' rate / 100. Some parts subtract only incapacity days, and the others subtract incapacity
    ''' plus the remaining absences. PROIV and PROCV keep two of the parts separately, and PIMSP
    ''' gets the sum, so DAUS and DINCAP must be final before this runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        Dim lfrmPERIODO As CLS_PERIODO
        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lTABLE As DataRow()
        Dim lROW As DataRow

        Dim lUMA As Double
        Dim lTopeUMA As Double
        Dim lTopeUMA_TRES As Double

        Dim lCuotaFija As Double
        Dim lCuotaPatron As Double
        Dim lPrestaPatron As Double
        Dim lEnfermedadPatron As Double
        Dim lRiesgoTrabajo As Double
        Dim lInvalidez As Double
        Dim lGuarderias As Double
        Dim lRetiro As Double
        Dim lCVP As Double
        Dim lAPI As Double

        Dim lImssCuotaFija As Double
        Dim lImssExcedente As Double
        Dim lImssPrestaPatron As Double
        Dim lImssEnfermedadPatron As Double
        Dim lImssGuarderias As Double
        Dim lImssRiesgoTrabajo As Double
        Dim lImssInvalidez As Double
        Dim lImssRetiro As Double
        Dim lImssCVP As Double
        Dim lImssAPI As Double
        Dim lTotalGralImss As Double
        Dim lDiasMesFaltasImss As Integer
        Dim lDiasMesIncapImss As Integer
        Dim lDiasSubsidioImss As Integer
        Dim lRiesgoPatron As Double
        Dim lDiasMes As Integer
        Dim lDiasMes29 As Integer
        Dim lPasoDiasMes As Integer
        Dim lResul As Double
        Dim lResul1 As Double
        Dim lResul2 As Double
        Dim lImssInfonavit As Double
        Dim lImssSar As Double
        Dim lSubsidioIncapacidadCalculado As Double
        Dim lTotalImssAdicional As Double
        Dim lImssEnfermedadPatronNoAdicional As Double


        Try
            lfrmPERIODO = mPERIODO
            lfrmCONCEPTOS = mCONCEPTOS

            ' The daily base is the UMA when the PIMSP concept has AplicaUma "SI"; otherwise it is
            ' the minimum wage.
            lUMA = IIf(lfrmCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Caps derived from the base. Example: a base of 100 gives 2500 (25×) and 300 (3×).
            lTopeUMA = lUMA * 25
            lTopeUMA_TRES = lUMA * 3

            Dim lDiasMes_Feb = Date.DaysInMonth(Year(lfrmPERIODO.FechaInicial), Month(lfrmPERIODO.FechaInicial))
            ' lPasoDiasMes is never changed in this method, so every "+ lPasoDiasMes" below adds
            ' 0.
            lPasoDiasMes = 0

            ' Rates come from the newest dbPORCIMSS row dated on or before the period's final date.
            ' With no row, every rate stays 0 and those parts come out 0.
            lTABLE = dbPORCIMSS.Select("FECHA<='" & lfrmPERIODO.FechaFinal & "'", "FECHA DESC")
            If lTABLE.Length > 0 Then
                lROW = lTABLE(0)
                lCuotaFija = lROW("cfp")
                lCuotaPatron = lROW("cpp")
                lPrestaPatron = lROW("pdp")
                lEnfermedadPatron = lROW("crpp")
                lInvalidez = lROW("ivp")
                lGuarderias = lROW("guard")
                lCVP = lROW("ivst")
                ' Only retiro, cvp and APINF are null-checked; a null in any other rate column
                ' throws and lands in the Catch. lCVP holds column ivst and lAPI holds column cvp.
                lRetiro = IIf(Not IsDBNull(lROW("retiro")), lROW("retiro"), 0)
                lAPI = IIf(Not IsDBNull(lROW("cvp")), lROW("cvp"), 0)
                lImssAPI = IIf(Not IsDBNull(lROW("APINF")), lROW("APINF"), 0)
            End If
            ' Absences are split into incapacity and the rest. Example: DAUS 3 and DINCAP 1 give 2
            ' other absences and 1 incapacity day.
            lDiasMesFaltasImss = lfrmCONCEPTOS.Item("DAUS").Total - lfrmCONCEPTOS.Item("DINCAP").Total
            lDiasMesIncapImss = lfrmCONCEPTOS.Item("DINCAP").Total
            ' The work-risk rate comes from the first patronal-register row for the worker's key;
            ' with no row, that part is 0.
            lTABLE = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If lTABLE.Length > 0 Then
                lROW = lTABLE(0)
                lRiesgoTrabajo = lROW("RIESGO_TRABAJO")
            Else
                lRiesgoTrabajo = 0
            End If

            ' Example: base 100, 15 days, 1 incapacity day and a 20.4 rate give 100 × 14 × 0.204 =
            ' 285.6.
            lImssCuotaFija = lUMA * (lfrmPERIODO.Dias + lPasoDiasMes - lDiasMesIncapImss) * (lCuotaFija / 100)

            ' Only the part of SueldoIntegrado above 3× the base is charged. Example:
            ' SueldoIntegrado 500 with base 100 charges 200 per day.
            If mTRABAJADOR.SueldoIntegrado > lTopeUMA_TRES Then
                lImssExcedente = (mTRABAJADOR.SueldoIntegrado - lTopeUMA_TRES) * (lfrmPERIODO.Dias + lPasoDiasMes - lDiasMesIncapImss) * (lCuotaPatron / 100)
            Else
                lImssExcedente = 0
            End If

            lImssPrestaPatron = mTRABAJADOR.SueldoIntegrado * (lfrmPERIODO.Dias + lPasoDiasMes - lDiasMesIncapImss) * (lPrestaPatron / 100)

            lImssEnfermedadPatron = mTRABAJADOR.SueldoIntegrado * (lfrmPERIODO.Dias + lPasoDiasMes - lDiasMesIncapImss) * (lEnfermedadPatron / 100)

            ' From this part on, the day count subtracts both incapacity and other absences, not
            ' incapacity alone.
            lImssRiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (lfrmPERIODO.Dias + lPasoDiasMes - (lDiasMesIncapImss + lDiasMesFaltasImss)) * (lRiesgoTrabajo / 100)

            ' At or above 25× the base, invalidez switches from SueldoIntegrado to lUMA × lCVP.
            ' This branch's day count also leaves out lPasoDiasMes, which is 0 here anyway.
            If mTRABAJADOR.SueldoIntegrado >= lTopeUMA Then
                lImssInvalidez = lUMA * lCVP * (lfrmPERIODO.Dias - (lDiasMesIncapImss + lDiasMesFaltasImss)) * (lInvalidez / 100)
            Else
                lImssInvalidez = mTRABAJADOR.SueldoIntegrado * (lfrmPERIODO.Dias + lPasoDiasMes - (lDiasMesIncapImss + lDiasMesFaltasImss)) * (lInvalidez / 100)
            End If

            lImssGuarderias = mTRABAJADOR.SueldoIntegrado * (lfrmPERIODO.Dias + lPasoDiasMes - (lDiasMesIncapImss + lDiasMesFaltasImss)) * (lGuarderias / 100)

            ' CVP uses the same 25× switch with the lAPI rate. No other part of the sum switches
            ' to the capped base; they all use the full SueldoIntegrado.
            If mTRABAJADOR.SueldoIntegrado >= lTopeUMA Then

                lImssCVP = lUMA * lCVP * (lfrmPERIODO.Dias + lPasoDiasMes - (lDiasMesIncapImss + lDiasMesFaltasImss)) * (lAPI / 100)

                lResul = lfrmCONCEPTOS.Item("DNOM").Total


                lResul1 = lfrmCONCEPTOS.Item("DPEND").Total

                lResul2 = lImssAPI / 100
            Else
                lImssCVP = mTRABAJADOR.SueldoIntegrado * (lfrmPERIODO.Dias + lPasoDiasMes - (lDiasMesIncapImss + lDiasMesFaltasImss)) * (lAPI / 100)
                lResul = mTRABAJADOR.SueldoIntegrado

                lResul1 = lfrmCONCEPTOS.Item("DNOM").Total

                lResul2 = lfrmCONCEPTOS.Item("DPEND").Total
                lImssInfonavit = lImssAPI / 100
            End If


            ' These two parts are stored on their own concepts and are also counted inside the
            ' PIMSP total.
            lfrmCONCEPTOS.Item("PROIV").Total = lImssInvalidez
            lfrmCONCEPTOS.Item("PROCV").Total = lImssCVP

            lfrmCONCEPTOS.Item("PIMSP").Total = lImssCuotaFija + lImssExcedente + lImssPrestaPatron + lImssEnfermedadPatron + lImssRiesgoTrabajo + lImssInvalidez + lImssGuarderias + lImssCVP
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is SueldoIntegrado × (period days + extra day − DAUS) × 5%. Example: SueldoIntegrado
    ''' 400, 15 days, extra day 1 and DAUS 2 give 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        Dim lfrmTRABAJADOR As CLS_TRABAJADORc
        Dim lfrmPERIODO As CLS_PERIODO
        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDiasMesFaltasImss As Integer
        Dim lDiasMes As Integer
        Dim lPasoDiasMes As Integer
        Dim lDiasMes31 As Integer

        Try
            lfrmTRABAJADOR = mTRABAJADOR
            lfrmPERIODO = mPERIODO
            lfrmCONCEPTOS = mCONCEPTOS

            lDiasMes = Date.DaysInMonth(Year(lfrmPERIODO.FechaInicial), Month(lfrmPERIODO.FechaInicial))

            lPasoDiasMes = 0
            ' The extra day is granted only when all five conditions hold: the period starts in a
            ' 31-day month, the category starts with "Q", the period closes the month, the worker
            ' type starts with "C", and PagoConfianza is on. And does not short-circuit, so every
            ' operand is evaluated.
            If lDiasMes = 31 And
              Mid(lfrmPERIODO.Categoria, 1, 1) = "Q" And
              lfrmPERIODO.IsMesFin = True And
              Mid(lfrmTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And
              gPARAMS02.PagoConfianza = True Then
                lPasoDiasMes = 1
            End If
            ' All of DAUS is subtracted here, incapacity included, whereas PIMSP splits it.
            lDiasMesFaltasImss = lfrmCONCEPTOS.Item("DAUS").Total
            lfrmCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (lfrmPERIODO.Dias + lPasoDiasMes - lDiasMesFaltasImss) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROAG is the aguinaldo days of the seniority row ÷ 365 × (DNOM + DPEND) × SueldoDiario; with
    ''' no matching row it is 0. Example: 15 aguinaldo days, DNOM 15, DPEND 0 and SueldoDiario 300
    ''' give about 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lAntiguedad As Integer
        Dim lTABLE As DataRow()
        Dim lROW As DataRow
        Dim lAguinaldo As Double

        Try

            lfrmCONCEPTOS = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, not full years served, and
            ' 1 is added. Example: joined in December 2020, period ending in January 2021 gives 1
            ' + 1 = 2.
            lAntiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The seniority is matched as quoted text against antiguedad, together with the
            ' trimmed worker type. Only the first matching row is used.
            lTABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
            If lTABLE.Length > 0 Then
                lROW = lTABLE(0)

                ' The division by 365 is floating-point, so the day fraction is not truncated.
                lAguinaldo = CInt(lROW("dias_aguinaldo")) / 365 * (lfrmCONCEPTOS("DNOM").Total + lfrmCONCEPTOS("DPEND").Total) * (mTRABAJADOR.SueldoDiario)
            End If

            lfrmCONCEPTOS.Item("PROAG").Total = lAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' AGUI uses the same aguinaldo formula as PROAG, but it takes seniority from AniosCumplidos
    ''' and adds the 31-day quincenal extra day to the days base.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lfrmTRABAJADOR As CLS_TRABAJADORc
        Dim lfrmPERIODO As CLS_PERIODO
        Dim lAntiguedad As Integer
        Dim lTABLE As DataRow()
        Dim lROW As DataRow
        Dim lAguinaldo As Double
        Dim lDiasMes As Integer
        Dim lDiasMes29 As Integer
        Dim lPasoDiasMes As Integer

        Try
            lfrmCONCEPTOS = mCONCEPTOS
            lfrmTRABAJADOR = mTRABAJADOR
            lfrmPERIODO = mPERIODO

            lDiasMes29 = Date.DaysInMonth(Year(lfrmPERIODO.FechaInicial), Month(lfrmPERIODO.FechaInicial))
            lPasoDiasMes = 0
            If lDiasMes29 = 31 And
              Mid(lfrmPERIODO.Categoria, 1, 1) = "Q" And
              lfrmPERIODO.IsMesFin = True And
              Mid(lfrmTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And
              gPARAMS02.PagoConfianza = True Then
                lPasoDiasMes = 1
            End If

            ' This seniority comes from AniosCumplidos rather than the DateDiff count in c_PROAG,
            ' so the table row it selects need not match PROAG's.
            lAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            lTABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
            If lTABLE.Length > 0 Then
                lROW = lTABLE(0)
                ' Example: 15 aguinaldo days, DNOM 15, DPEND 0, extra day 1 and SueldoDiario 300
                ' give 15/365 × 16 × 300 ≈ 197.26.
                lAguinaldo = CInt(lROW("dias_aguinaldo")) / 365 * (lfrmCONCEPTOS("DNOM").Total + lfrmCONCEPTOS("DPEND").Total + lPasoDiasMes) * (mTRABAJADOR.SueldoDiario)
            End If

            lfrmCONCEPTOS.Item("AGUI").Total = lAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PVAC mirrors AGUI, but it reads dias_vacaciones instead of dias_aguinaldo; the seniority
    ''' lookup and extra-day rule are the same.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************

        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lfrmTRABAJADOR As CLS_TRABAJADORc
        Dim lfrmPERIODO As CLS_PERIODO
        Dim lAntiguedad As Integer
        Dim lTABLE As DataRow()
        Dim lROW As DataRow
        Dim lVacaciones As Double
        Dim lDiasMes As Integer
        Dim lDiasMes29 As Integer
        Dim lPasoDiasMes As Integer

        Try
            lfrmCONCEPTOS = mCONCEPTOS
            lfrmTRABAJADOR = mTRABAJADOR
            lfrmPERIODO = mPERIODO


            lDiasMes29 = Date.DaysInMonth(Year(lfrmPERIODO.FechaInicial), Month(lfrmPERIODO.FechaInicial))
            lPasoDiasMes = 0
            If lDiasMes29 = 31 And
              Mid(lfrmPERIODO.Categoria, 1, 1) = "Q" And
              lfrmPERIODO.IsMesFin = True And
              Mid(lfrmTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And
              gPARAMS02.PagoConfianza = True Then
                lPasoDiasMes = 1
            End If

            lAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            lTABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
            If lTABLE.Length > 0 Then
                lROW = lTABLE(0)
                ' Example: 12 vacation days, 16 days including the extra day and SueldoDiario 300
                ' give 12/365 × 16 × 300 ≈ 157.81.
                lVacaciones = CInt(lROW("dias_vacaciones")) / 365 * (lfrmCONCEPTOS("DNOM").Total + lfrmCONCEPTOS("DPEND").Total + lPasoDiasMes) * (mTRABAJADOR.SueldoDiario)
            End If

            lfrmCONCEPTOS.Item("PVAC").Total = lVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROPV applies porcentaje_prima to the vacation-day share of the paid days. It adds no extra
    ''' day, unlike PVAC.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lAntiguedad As Integer
        Dim lTABLE As DataRow()
        Dim lROW As DataRow
        Dim lPrimaVacaciones As Double

        Try
            lfrmCONCEPTOS = mCONCEPTOS


            lAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            lTABLE = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lAntiguedad & "'")
            If lTABLE.Length > 0 Then
                lROW = lTABLE(0)
                ' Both row values are converted implicitly; a null in either column throws and is
                ' reported by the Catch.
                Dim lDiasVacaciones As Integer = lROW("dias_vacaciones")
                Dim lPrimaDominical As Double = lROW("porcentaje_prima")
                ' Example: 12 vacation days, 15 paid days, SueldoDiario 300 and 25% give 12/365 ×
                ' 15 × 300 × 0.25 ≈ 36.99.
                lPrimaVacaciones = lDiasVacaciones / 365 * (lfrmCONCEPTOS("DNOM").Total + lfrmCONCEPTOS("DPEND").Total) * (mTRABAJADOR.SueldoDiario) * (lPrimaDominical / 100)
            End If

            lfrmCONCEPTOS.Item("PROPV").Total = lPrimaVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR uses the same day count and extra-day rule as PINFP, at a 2% rate instead of 5%.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SAR As Double
        Dim lfrmTRABAJADOR As CLS_TRABAJADORc
        Dim lfrmPERIODO As CLS_PERIODO
        Dim lDiasMesFaltasImss As Integer
        Dim lDiasMes As Integer
        Dim lPasoDiasMes As Integer
        Dim lDiasMes31 As Integer

        Try
            lfrmCONCEPTOS = mCONCEPTOS
            lfrmTRABAJADOR = mTRABAJADOR
            lfrmPERIODO = mPERIODO

            lDiasMes = Date.DaysInMonth(Year(lfrmPERIODO.FechaInicial), Month(lfrmPERIODO.FechaInicial))
            lPasoDiasMes = 0
            If lDiasMes = 31 And
              Mid(lfrmPERIODO.Categoria, 1, 1) = "Q" And
              lfrmPERIODO.IsMesFin = True And
              Mid(lfrmTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And
              gPARAMS02.PagoConfianza = True Then
                lPasoDiasMes = 1
            End If

            lDiasMesFaltasImss = lfrmCONCEPTOS.Item("DAUS").Total
            ' Example: SueldoIntegrado 400, 15 days, no extra day and DAUS 1 give 400 × 14 × 0.02
            ' = 112.
            SAR = mTRABAJADOR.SueldoIntegrado * (lfrmPERIODO.Dias + lPasoDiasMes - lDiasMesFaltasImss) * 0.02
            lfrmCONCEPTOS.Item("SAR").Total = SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 for active workers of type "SAB" in company "003" and branch "043".
    ''' Any other worker's AYDE is left untouched, so it keeps whatever value it had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '**************************************************************************
        Dim lfrmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lfrmTRABAJADOR As CLS_TRABAJADORc
        Try
            lfrmCONCEPTOS = mCONCEPTOS
            lfrmTRABAJADOR = mTRABAJADOR

            ' The inner And does not short-circuit, so both company and branch are trimmed
            ' whenever the outer tests pass.
            If lfrmTRABAJADOR.Activo = True AndAlso lfrmTRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso (lfrmTRABAJADOR.ClaveCompania.Trim = "003" And lfrmTRABAJADOR.ClaveSucursal.Trim = "043") Then
                lfrmCONCEPTOS.Item("AYDE").Total = 210
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Recomputes PERC and NOGR from every concept in the collection, so it must run after all
    ''' perception totals are final. One concept of type "P" can add to both sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '**************************************************************************
        Dim lCONCEPTO As CLS_CONCEPTO


        Try

            ' Both sums accumulate with +=, so they are reset first; otherwise a second call would
            ' add on top of the previous totals.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each lCONCEPTO In mCONCEPTOS

                ' Both tests trim TipoConcepto, and the second also trims ClaseCon, for every
                ' concept. A concept with one of these fields Nothing throws and stops the loop
                ' with the sums partly built.
                If lCONCEPTO.TipoConcepto.Trim = "P" And lCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += lCONCEPTO.Total
                End If

                ' NOGR counts type-"P" concepts of class "AJUSTE" whether or not they are flagged
                ' Totaliza.
                If lCONCEPTO.TipoConcepto.Trim = "P" And lCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += lCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
