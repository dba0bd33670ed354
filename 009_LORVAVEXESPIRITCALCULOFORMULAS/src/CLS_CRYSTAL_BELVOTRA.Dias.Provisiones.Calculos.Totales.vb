' Payroll formula routines that each read a worker, a period and a shared concept collection and
' write results into the Total of named entries in that collection. Later formulas read totals
' earlier ones wrote: c_PIMSP reads DAUS and DINCAP, the provision formulas read DNOM, DPEND and
' DAUS, c_PERC and c_DEDU sum over the whole collection, and both CHEQ variants need PERC and
' DEDU. These inputs must be filled before their readers run, so call order matters. Several
' provisions look up a row in dbTIPOSINTEGRACION by worker type and ANT, and four share the same
' extra-day rule. Each routine catches any exception, shows it in a message box and returns,
' leaving any total it had not yet written unchanged.
Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO

#Region "FORMULAS"
    ''' <summary>
    ''' Counts absence rows of type 'PE' whose date lies in the period, inclusive at both ends. When
    ''' GetAusentismos returns Nothing, DPE stays 0, so the DPE total is still set, to 0. The dates
    ''' go into #...# literals as MM/dd/yyyy because DataTable filter expressions read date literals
    ''' in the invariant culture.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            Dim drWS_AUSENTISMOS As DataTable = TRABAJADOR.GetAusentismos
            Dim FILTRO_AUS As String
            Dim DPE As Integer
            If Not drWS_AUSENTISMOS Is Nothing Then
                FILTRO_AUS = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                ' Select returns the matching rows and Length is their count. For example, three
                ' 'PE' rows inside the period and one dated the day after FechaFinal give DPE = 3.
                DPE = drWS_AUSENTISMOS.Select(FILTRO_AUS).Length
            End If
            CONCEPTOS("DPE").Total = DPE

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso straight into DDESC. The period and other collections are
    ''' accepted but not read.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured value takes priority over the worker's own count. The Capturado flag
                ' lets an explicit capture of zero win: Cap1 = 0 with Capturado True gives Total
                ' 0, even when DiasIncapacidad is 4.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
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
    ''' Builds eight components from the latest dated rate row, the worker's own risk rate and the
    ''' day counts in DAUS and DINCAP, so those two totals must already be computed. It writes PROIV
    ''' and PROCV separately and puts the sum of all eight in PIMSP.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim drREgPATRONALES As DataRow
            Dim drPORCIMSS As DataRow()
            Dim UMA As Double
            Dim UMA_25 As Double
            Dim UMA_3 As Double
            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim RIESGO_TRABAJO As Double
            Dim APINF As Double
            Dim IVP As Double
            Dim GUARD As Double
            Dim IVST As Double
            Dim RETIRO As Double
            Dim CVP As Double
            Dim PIMSS_1 As Double
            Dim PIMSS_2 As Double
            Dim PIMSS_3 As Double
            Dim PIMSS_4 As Double
            Dim PIMSS_5 As Double
            Dim PIMSS_6 As Double
            Dim PIMSS_7 As Double
            Dim TOTAL_IMSS As Double
            Dim DIAS_MES As Integer
            Dim DIAS_INCAP As Integer
            Dim DIAS_AUS As Integer
            Dim DIAS_LIC_CON_SDO As Integer
            Dim DIAS_LIC_SIN_SDO As Integer

            Dim AJU_PRIM_RT As Integer

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' The AplicaUma flag chooses the base amount: "SI" selects gPARAMS02.UMA_Diario, and
            ' any other value selects SalarioMinimoDf. The 3x and 25x multiples become the
            ' thresholds for PIMSS_2 and for the cap on PIMSS_5 and TOTAL_IMSS.
            UMA = IIf(CONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMA_25 = UMA * 25
            UMA_3 = UMA * 3
            DIAS_MES = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            AJU_PRIM_RT = 0


            ' Keeps rows dated no later than now, sorted newest first, so element 0 is the rate
            ' set in force. With no such row every rate stays 0 and the components built from them
            ' are 0. Only retiro, cvp and APINF treat DBNull as 0; a null in any other column
            ' fails the conversion and ends in the Catch.
            drPORCIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If drPORCIMSS.Length > 0 Then
                drREgPATRONALES = drPORCIMSS(0)
                CFP = drREgPATRONALES("cfp")
                CPP = drREgPATRONALES("cpp")
                PDP = drREgPATRONALES("pdp")
                CRPP = drREgPATRONALES("crpp")
                IVP = drREgPATRONALES("ivp")
                GUARD = drREgPATRONALES("guard")
                IVST = drREgPATRONALES("ivst")
                RETIRO = IIf(Not IsDBNull(drREgPATRONALES("retiro")), drREgPATRONALES("retiro"), 0)
                CVP = IIf(Not IsDBNull(drREgPATRONALES("cvp")), drREgPATRONALES("cvp"), 0)
                APINF = IIf(Not IsDBNull(drREgPATRONALES("APINF")), drREgPATRONALES("APINF"), 0)
            End If

            ' Taking DINCAP out of DAUS means DIAS_INCAP + DIAS_AUS later adds back up to the DAUS
            ' total. For example, DAUS 5 and DINCAP 2 give DIAS_AUS 3, and the combined deduction
            ' is 5.
            DIAS_AUS = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            DIAS_INCAP = CONCEPTOS("DINCAP").Total

            ' The risk rate is per worker, looked up by Clave. If the worker has no row, the rate
            ' is 0 and PIMSS_7 is 0.
            drPORCIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If drPORCIMSS.Length > 0 Then
                drREgPATRONALES = drPORCIMSS(0)
                RIESGO_TRABAJO = drREgPATRONALES("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO = 0
            End If

            ' PIMSS_1 to PIMSS_4 take off only incapacity days, while PIMSS_5, 6, 7 and TOTAL_IMSS
            ' take off incapacity plus absence. AJU_PRIM_RT is still 0 wherever it appears in
            ' these formulas. Example: UMA 100, Dias 15, DINCAP 2, CFP 20 gives 100 * 13 * 0.20 =
            ' 260.
            PIMSS_1 = UMA * (PERIODO.Dias + AJU_PRIM_RT - DIAS_INCAP) * (CFP / 100)

            ' Only the part of the integrated salary above three times the base is charged. With
            ' UMA 100 and SueldoIntegrado 450, the excess of 150 is multiplied by the days and CPP
            ' / 100.
            If TRABAJADOR.SueldoIntegrado > UMA_3 Then
                PIMSS_2 = (TRABAJADOR.SueldoIntegrado - UMA_3) * (PERIODO.Dias + AJU_PRIM_RT - DIAS_INCAP) * (CPP / 100)
            Else
                PIMSS_2 = 0
            End If

            PIMSS_3 = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AJU_PRIM_RT - DIAS_INCAP) * (PDP / 100)

            PIMSS_4 = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AJU_PRIM_RT - DIAS_INCAP) * (CRPP / 100)
            PIMSS_7 = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AJU_PRIM_RT - (DIAS_INCAP + DIAS_AUS)) * (RIESGO_TRABAJO / 100)

            ' At or above 25 times the base, the salary is replaced by UMA * IVST. With UMA 100
            ' the threshold is 2500, so a salary of 2600 is charged on UMA * IVST and not on 2600.
            If TRABAJADOR.SueldoIntegrado >= UMA_25 Then
                PIMSS_5 = UMA * IVST * (PERIODO.Dias - (DIAS_INCAP + DIAS_AUS)) * (IVP / 100)
            Else
                PIMSS_5 = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AJU_PRIM_RT - (DIAS_INCAP + DIAS_AUS)) * (IVP / 100)
            End If

            PIMSS_6 = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AJU_PRIM_RT - (DIAS_INCAP + DIAS_AUS)) * (GUARD / 100)

            ' The same 25x cap applies to TOTAL_IMSS with the CVP rate. The DIAS_LIC and
            ' AJU_PRIM_RT assignments in both branches come after every formula that uses those
            ' names.
            If TRABAJADOR.SueldoIntegrado >= UMA_25 Then
                TOTAL_IMSS = UMA * IVST * (PERIODO.Dias + AJU_PRIM_RT - (DIAS_INCAP + DIAS_AUS)) * (CVP / 100)
                DIAS_LIC_CON_SDO = CONCEPTOS("DNOM").Total
                DIAS_LIC_SIN_SDO = CONCEPTOS("DPEND").Total
                AJU_PRIM_RT = APINF / 100
            Else
                TOTAL_IMSS = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AJU_PRIM_RT - (DIAS_INCAP + DIAS_AUS)) * (CVP / 100)
                DIAS_LIC_CON_SDO = TRABAJADOR.SueldoIntegrado
                DIAS_LIC_CON_SDO = CONCEPTOS("DNOM").Total
                DIAS_LIC_SIN_SDO = CONCEPTOS("DPEND").Total
                AJU_PRIM_RT = APINF / 100
            End If


            'these two have to be aprobed 
            CONCEPTOS("PROIV").Total = PIMSS_5
            ' PIMSP is the full sum, so the PROIV and PROCV amounts are part of it and not added
            ' on top. A worker with no rate row and no risk row ends with all three totals at 0.
            CONCEPTOS("PROCV").Total = TOTAL_IMSS
            CONCEPTOS("PIMSP").Total = PIMSS_1 + PIMSS_2 + PIMSS_3 + PIMSS_4 + PIMSS_7 + PIMSS_5 + PIMSS_6 + TOTAL_IMSS
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes SueldoIntegrado * (Dias + NUM_DIAS - DAUS) * 0.05, so DAUS must be computed first.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim DIAS_AUS As Integer
            Dim DIAS_MES As Integer
            Dim NUM_DIAS As Integer

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO


            DIAS_MES = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            NUM_DIAS = 0
            ' The extra day needs all five tests: the month of FechaInicial has 31 days, Categoria
            ' starts with "Q", IsMesFin is set, the worker type starts with "C" and PagoConfianza
            ' is on. And does not short-circuit, so every operand is evaluated whatever the
            ' earlier results.
            If DIAS_MES = 31 And
                Mid(PERIODO.Categoria, 1, 1) = "Q" And
                PERIODO.IsMesFin And
                Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza Then
                NUM_DIAS = 1
            End If

            DIAS_AUS = CONCEPTOS("DAUS").Total
            ' Example: SueldoIntegrado 500, Dias 15, NUM_DIAS 1, DAUS 2 gives 500 * 14 * 0.05 =
            ' 350.
            CONCEPTOS("PINFP").Total = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + NUM_DIAS - DIAS_AUS) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the yearly dias_aguinaldo over the days in DNOM + DPEND at the daily salary, with
    ''' no extra-day rule. If no row matches, PROAG is set to 0. Example: 15 days of aguinaldo, DNOM
    ''' 15, DPEND 0 and SueldoDiario 300 give 15 / 365 * 15 * 300 ≈ 184.93.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ANT As Integer
            Dim PRAG As Double
            Dim drANTIGUEDAD As DataRow()
            CONCEPTOS = mCONCEPTOS
            PRAG = 0

            ' ANT counts full anniversaries reached by the period's end, plus 1. Hired on the
            ' last day of one year with the period ending early in the next gives ANT 1.
            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' antiguedad is compared as a quoted string built from ANT, and only the first
            ' matching row is used.
            drANTIGUEDAD = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            If drANTIGUEDAD.Length > 0 Then
                PRAG = (CInt(drANTIGUEDAD(0)("dias_aguinaldo")) / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS("PROAG").Total = PRAG

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula as c_PROAG, but NUM_DIAS adds the extra day. With the figures used there and
    ''' the extra day applied, it gives 15 / 365 * 16 * 300 ≈ 197.26.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim ANT As Integer
            Dim AGUI As Double
            Dim DIAS_MES As Integer
            Dim NUM_DIAS As Integer
            Dim drANTIGUEDAD As DataRow()

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            DIAS_MES = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            NUM_DIAS = 0

            If DIAS_MES = 31 And
                Mid(PERIODO.Categoria, 1, 1) = "Q" And
                PERIODO.IsMesFin And
                Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza Then
                NUM_DIAS = 1
            End If

            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drANTIGUEDAD = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            If drANTIGUEDAD.Length > 0 Then
                ' AGUI starts as Double 0, so a type and seniority with no row writes 0 to AGUI.
                AGUI = (CInt(drANTIGUEDAD(0)("dias_aguinaldo")) / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + NUM_DIAS) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS("AGUI").Total = AGUI

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates dias_vacaciones from the same row lookup over DNOM + DPEND + NUM_DIAS days.
    ''' Example: 12 vacation days, 15 + 1 days and SueldoDiario 300 give 12 * 16 * 300 / 365 ≈
    ''' 157.81.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim ANT As Integer
            Dim PVAC As Double
            Dim DIAS_MES As Integer
            Dim NUM_DIAS As Integer
            Dim drANTIGUEDAD As DataRow()

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            DIAS_MES = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            NUM_DIAS = 0

            If DIAS_MES = 31 And
                Mid(PERIODO.Categoria, 1, 1) = "Q" And
                PERIODO.IsMesFin And
                Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza Then
                NUM_DIAS = 1
            End If
            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drANTIGUEDAD = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            If drANTIGUEDAD.Length > 0 Then
                PVAC = (CInt(drANTIGUEDAD(0)("dias_vacaciones")) / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + NUM_DIAS) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS("PVAC").Total = PVAC

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates vacation days like c_PVAC, without the extra day, then scales by porcentaje_prima.
    ''' Example: 12 days, 15 days worked, SueldoDiario 300 and 25 % give 12 / 365 * 15 * 300 * 0.25
    ''' ≈ 36.99. With no row the total is 0.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ANT As Integer
            Dim PROPV As Double
            Dim DIAS_VAC As Integer
            Dim PORC_PRIMA As Double
            Dim drANTIGUEDAD As DataRow()
            CONCEPTOS = mCONCEPTOS

            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drANTIGUEDAD = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            If drANTIGUEDAD.Length > 0 Then
                ' DIAS_VAC is Integer, so a fractional dias_vacaciones value is rounded on
                ' assignment.
                DIAS_VAC = drANTIGUEDAD(0)("dias_vacaciones")
                PORC_PRIMA = drANTIGUEDAD(0)("porcentaje_prima")
                PROPV = (DIAS_VAC / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PORC_PRIMA / 100)
            End If

            CONCEPTOS("PROPV").Total = PROPV

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes SueldoIntegrado * (Dias + NUM_DIAS - DAUS) * 0.02, with the same extra-day rule as
    ''' c_PINFP. Example: 500 * (15 + 1 - 2) * 0.02 = 140.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim DIAS_AUS As Integer
            Dim SAR As Double
            Dim DIAS_MES As Integer
            Dim NUM_DIAS As Integer

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            DIAS_MES = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            NUM_DIAS = 0

            If DIAS_MES = 31 And
                Mid(PERIODO.Categoria, 1, 1) = "Q" And
                PERIODO.IsMesFin And
                Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza Then
                NUM_DIAS = 1
            End If

            DIAS_AUS = CONCEPTOS("DAUS").Total
            SAR = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + NUM_DIAS - DIAS_AUS) * 0.02

            CONCEPTOS("SAR").Total = SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets a fixed 210 only for an active worker whose trimmed type is exactly "SAB" in the given
    ''' company and branch. In every other case AYDE is left as it was and is not reset to 0.
    ''' </summary>
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            If TRABAJADOR.Activo Then
                If TRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.ClaveSucursal.Trim = "043" Then ' billar
                        CONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes PERC and NOGR, then walks every concept. Type P with Totaliza adds to PERC, and type
    ''' P with class AJUSTE adds to NOGR, so one concept can count in both. It must run after every
    ''' perception has its final Total.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_CONCEPTO

            'todos los conceptos que son percepciones y totaliza y no Gravables se integran  

            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mC In mCONCEPTOS
                If mC.TipoConcepto.Trim = "P" And mC.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mC.Total
                End If
                If mC.TipoConcepto.Trim = "P" And mC.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mC.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes DEDU, then adds every type D concept flagged Totaliza. It must run after all
    ''' deductions are computed.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_CONCEPTO

            mCONCEPTOS("DEDU").Total = 0
            For Each mC In mCONCEPTOS
                If mC.TipoConcepto.Trim = "D" And mC.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mC.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The net is PERC minus DEDU. All three payment totals are cleared first so that only the one
    ''' matching TipoPago, compared without case, holds it. An unknown type leaves all three at 0,
    ''' and a negative net is written as is. Example: PERC 5000, DEDU 1200 and "tarjeta" give TARJ
    ''' 3800.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim NETO As Double

            With mCONCEPTOS
                NETO = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = NETO
                    Else
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            .Item("TOTA").Total = NETO
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling whenever DEDU is non-zero.
    ''' CreaSobreGiro receives the trimmed worker key, SecuenciaActual, the net and the trimmed
    ''' period key. SGIRO then gets the size of a negative net, or 0. Example: a net of -250 gives
    ''' SGIRO 250, and the chosen payment concept still gets -250.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim NETO As Double

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim PERIODO As CLS_PERIODO
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO
                NETO = .Item("PERC").Total - .Item("DEDU").Total
                '11 feb 2021 si no se agrega ningun concepto que produsca deduccion , no se puede crear el sobregiro
                If .Item("DEDU").Total <> 0 Then
                    ' When DEDU is 0 this call and the SGIRO assignment are both skipped, so SGIRO
                    ' keeps whatever value it had before.
                    CLS_CONCEPTO.CreaSobreGiro(CStr(TRABAJADOR.Clave).Trim, PERIODO.SecuenciaActual, NETO, PERIODO.Clave.Trim)
                    If NETO < 0 Then
                        .Item("SGIRO").Total = NETO * -1
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = NETO
                    Else
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            .Item("TOTA").Total = NETO
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
#End Region


End Class
