' Computes payroll concept values for one worker and one period. Each function takes the worker,
' the period and a collection of concepts keyed by code strings, and writes its result into that
' concept's Total. Several functions read Totals that other functions write: DAUS, DINCAP, DNOM
' and DPEND feed the provisions, and PERC and DEDU feed the CHEQ functions. The caller must
' therefore run the day counts first, then the provisions and perceptions, then PERC and DEDU, and
' the net-pay functions last. Rates come from the shared tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION and from gPARAMS02. Every function catches its own exception and shows a
' message box, which leaves that concept's Total as it was before the call.
Imports System.Data
Imports LORVAVEX.DATOS

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO


    'EL DPE
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim rwAusentismo As DataTable

        Try

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' GetAusentismos can return Nothing; in that case the count stays 0 and DPE is set to
            ' 0 rather than left untouched.
            rwAusentismo = TRABAJADOR.GetAusentismos()
            Dim iAUSENTISMO As Integer
            Dim StrSelect As String
            iAUSENTISMO = 0
            If rwAusentismo IsNot Nothing Then
                ' The DataTable filter uses #MM/dd/yyyy# date literals and is inclusive at both
                ' ends of the period. Only rows of type 'PE' are counted, and the result is the
                ' number of matching rows.
                StrSelect = "(fecha_ausentismo>=#" + Format(PERIODO.FechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(PERIODO.FechaFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('PE'))"
                iAUSENTISMO = rwAusentismo.Select(StrSelect).Length
            End If
            CONCEPTOS("DPE").Total = iAUSENTISMO

        Catch Err As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & Err.Message)
        End Try

    End Function

    'EL DDESC
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            ' The value is copied directly from the worker, with no check against the period or
            ' against captured values.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch Err As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & Err.Message)
        End Try
    End Function
    'EL DINCAP
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' A captured value wins when Cap1 is nonzero or the Capturado flag is set, so a
                ' deliberate capture of 0 still overrides the worker's figure. VB's Or evaluates
                ' both sides here.
                If (.Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True) Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch Err As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & Err.Message)
        End Try

    End Function
    'EL [PIMSP]
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dSMG As Double
        Dim dSMG25, dSMG3 As Double
        Dim dCFP, dCPP, dPDP, dCRPP, dIVP, dGuard, dAPINF, dIVST, dDiasMaxMeses, dRETIRO, dCVP As Double
        Dim vPERIODO As CLS_PERIODO
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Row_CUOTA_IMSS As DataRow
        Dim aRows As DataRow()
        Dim p1, p2, p3, p4, p5, p6, pRT, p7 As Double
        Dim Row_PATRONALES As DataRow
        ' Dias_Aguinaldo stays 0, so adding it to the day counts below changes nothing.
        Dim Dias_Aguinaldo As Integer = 0

        Try
            vPERIODO = mPERIODO
            vCONCEPTOS = mCONCEPTOS

            'SALARIO MINIMO
            dSMG = gPARAMS02.SalarioMinimoDf
            ' The two thresholds are 25 and 3 times the minimum wage. The 25-times value selects
            ' the capped base for p6 and d9, and the 3-times value is the floor above which p2
            ' applies.
            dSMG25 = dSMG * 25
            dSMG3 = dSMG * 3

            dDiasMaxMeses = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))

            'ELEGIR LA TASA DEL SEGURO DEL IMSS
            aRows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            ' The first row is the one with the most recent FECHA at or before now. If no row
            ' qualifies, every rate stays 0, so every term except p5 (which uses pRT) comes out 0.
            If aRows.Length > 0 Then
                Row_CUOTA_IMSS = aRows(0)

                ' These seven columns are converted without a DBNull check, so a null in any of
                ' them throws and PIMSP keeps its previous Total. Only the next three columns fall
                ' back to 0 on DBNull.
                dCFP = CDbl(Row_CUOTA_IMSS.Item("cfp"))
                dCPP = CDbl(Row_CUOTA_IMSS.Item("cpp"))
                dPDP = CDbl(Row_CUOTA_IMSS.Item("pdp"))
                dCRPP = CDbl(Row_CUOTA_IMSS.Item("crpp"))
                dIVP = CDbl(Row_CUOTA_IMSS.Item("ivp"))
                dGuard = CDbl(Row_CUOTA_IMSS.Item("guard"))
                dIVST = CDbl(Row_CUOTA_IMSS.Item("ivst"))
                dRETIRO = CDbl(IIf(Not IsDBNull(Row_CUOTA_IMSS.Item("retiro")), Row_CUOTA_IMSS.Item("retiro"), 0))
                dAPINF = CDbl(IIf(Not IsDBNull(Row_CUOTA_IMSS.Item("cvp")), Row_CUOTA_IMSS.Item("cvp"), 0))
                dCVP = CDbl(IIf(Not IsDBNull(Row_CUOTA_IMSS.Item("APINF")), Row_CUOTA_IMSS.Item("APINF"), 0))


            End If

            Dim iAUSENTISMOS As Integer = 0  ' --- SE CALCULA EN c_DAUS_
            Dim iINCAP As Integer = 0        ' --- SE CALCULA EN c_DINCAP_

            ' DAUS includes the incapacity days, so subtracting DINCAP leaves the other absences.
            ' The later sums of iINCAP plus iAUSENTISMOS rebuild the full DAUS. For example, DAUS
            ' 5 and DINCAP 2 give 3 here, and p5 then uses Dias minus 5.
            iAUSENTISMOS = vCONCEPTOS("DAUS").Total - vCONCEPTOS("DINCAP").Total

            iINCAP = vCONCEPTOS("DINCAP").Total

            'TASA DE RIESGO DE TRABAJO DEL PATRON SEGUN EL REGISTRO PATRONAL
            aRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If aRows.Length > 0 Then
                Row_PATRONALES = aRows(0)
                pRT = CDbl((Row_PATRONALES.Item("RIESGO_TRABAJO")))
            Else
                pRT = 0
            End If

            ' This fixed quota uses the minimum wage, not the worker's salary, over the period
            ' days minus incapacity days. For example, dSMG 100, Dias 15, iINCAP 2 and dCFP 20
            ' give 100 * 13 * 0.20 = 260.
            p1 = dSMG * (vPERIODO.Dias + Dias_Aguinaldo - iINCAP) * (dCFP / 100)

            ' Only the part of the integrated salary above 3 minimum wages is charged. For
            ' example, SueldoIntegrado 400 with dSMG 100 charges 100 per day times 13 days times
            ' dCPP/100.
            If (mTRABAJADOR.SueldoIntegrado > dSMG3) Then
                p2 = (mTRABAJADOR.SueldoIntegrado - dSMG3) * (vPERIODO.Dias + Dias_Aguinaldo - iINCAP) * (dCPP / 100)
            Else
                p2 = 0
            End If

            ' p3 and p4 discount only incapacity days, while p5, p6, p7 and d9 also discount the
            ' other absences.
            p3 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + Dias_Aguinaldo - iINCAP) * (dPDP / 100)

            p4 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + Dias_Aguinaldo - iINCAP) * (dCRPP / 100)

            p5 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + Dias_Aguinaldo - (iINCAP + iAUSENTISMOS)) * (pRT / 100)

            ' At or above 25 minimum wages, the salary base is replaced by dSMG times dIVST. Below
            ' that, the worker's own integrated salary is used.
            If mTRABAJADOR.SueldoIntegrado >= dSMG25 Then
                p6 = dSMG * dIVST * (vPERIODO.Dias - (iINCAP + iAUSENTISMOS)) * (dIVP / 100)
            Else
                p6 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + Dias_Aguinaldo - (iINCAP + iAUSENTISMOS)) * (dIVP / 100)
            End If

            p7 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + Dias_Aguinaldo - (iINCAP + iAUSENTISMOS)) * (dGuard / 100)

            Dim d9 As Double
            ' The same 25-minimum-wage base rule as p6 applies, this time with the dAPINF rate.
            ' The dNOMPLUSPENDIENTES value computed in both branches is not used later.
            If mTRABAJADOR.SueldoIntegrado >= dSMG25 Then
                d9 = dSMG * dIVST * (vPERIODO.Dias + Dias_Aguinaldo - (iINCAP + iAUSENTISMOS)) * (dAPINF / 100)
                Dim dNOMPLUSPENDIENTES As Double
                dNOMPLUSPENDIENTES = vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total
            Else
                d9 = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + Dias_Aguinaldo - (iINCAP + iAUSENTISMOS)) * (dAPINF / 100)
                Dim dNOMPLUSPENDIENTES As Double
                dNOMPLUSPENDIENTES = vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total
            End If

            ' The p6 and d9 parts are also stored under PROIV and PROCV, and PIMSP receives the
            ' sum of all eight parts.
            vCONCEPTOS("PROIV").Total = p6
            vCONCEPTOS("PROCV").Total = d9

            vCONCEPTOS("PIMSP").Total = p1 + p2 + p3 + p4 + p5 + p6 + p7 + d9

        Catch Err As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & Err.Message)
        End Try

    End Function

    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vPERIODO As CLS_PERIODO
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim pINFONAVIT As Double
        Dim iNumeroDiasMes As Integer
        Dim iAumDias As Integer
        Dim iAUSENTISMOS As Integer

        Try

            vTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            vPERIODO = mPERIODO

            ' The month length is taken from the period's start date. Only a 31-day month can add
            ' the extra day below.
            iNumeroDiasMes = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))

            ' 'APORTACIONES PARA EL INFONAVIT

            iAumDias = 0
            ' One extra day is counted only when all five conditions hold: a 31-day month, a
            ' category starting with Q, a month-end period, a worker type starting with C, and the
            ' PagoConfianza parameter. VB's And evaluates every operand, so a Nothing
            ' TipoTrabajador throws even when an earlier test is false.
            If iNumeroDiasMes = 31 And _
                Mid(vPERIODO.Categoria, 1, 1) = "Q" And _
                vPERIODO.IsMesFin And _
                Mid(vTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                iAumDias = 1
            End If

            ' Unlike PIMSP, this function subtracts the whole DAUS total, incapacity days
            ' included.
            iAUSENTISMOS = vCONCEPTOS("DAUS").Total

            ' The contribution is 5% of the integrated salary over the counted days. For example,
            ' 300 * (15 + 1 - 2) * 0.05 = 210.
            pINFONAVIT = ((vTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + iAumDias - iAUSENTISMOS)) * 0.05)
            vCONCEPTOS("PINFP").Total = pINFONAVIT

        Catch Err As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & Err.Message)
        End Try

    End Function

    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim aRows As DataRow()
        Dim iANTIGUEDAD As Integer
        Dim dPROAG As Double

        Try

            vCONCEPTOS = mCONCEPTOS

            ' DateDiff with DateInterval.Year counts changes of the year number, not completed
            ' years. A December entry date with a January period end therefore gives 1, plus 1,
            ' equals 2. The other provisions use AniosCumplidos instead.
            iANTIGUEDAD = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The seniority number is matched as a quoted string together with the worker-type
            ' key. If no row matches, dPROAG stays 0 and PROAG is set to 0.
            aRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & iANTIGUEDAD & "'")
            If aRows.Length > 0 Then
                ' The annual bonus days are prorated over 365 by the days paid (DNOM plus DPEND)
                ' and the daily salary. For example, 15 / 365 * 15 * 200 ≈ 123.29.
                dPROAG = CInt(aRows(0).Item("dias_aguinaldo")) / 365 * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If


            vCONCEPTOS("PROAG").Total = dPROAG

        Catch Err As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & Err.Message)
        End Try

    End Function

    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vPERIODO As CLS_PERIODO

        Dim aRows As DataRow()
        Dim iANTIGUEDAD As Integer
        Dim dAgui As Double

        Dim iNumeroDiasMes As Integer
        Dim iAumDias As Integer

        Try

            vCONCEPTOS = mCONCEPTOS
            vTRABAJADOR = mTRABAJADOR
            vPERIODO = mPERIODO

            iNumeroDiasMes = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            iAumDias = 0
            ' This uses the same five-condition extra-day rule as the INFONAVIT provision. Here
            ' the extra day is added to the paid days in the proration.
            If iNumeroDiasMes = 31 And _
                    Mid(vPERIODO.Categoria, 1, 1) = "Q" And _
                    vPERIODO.IsMesFin And _
                    Mid(vTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                iAumDias = 1
            End If

            iANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            aRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & iANTIGUEDAD & "'")
            If aRows.Length > 0 Then
                ' This matches PROAG, except that seniority comes from AniosCumplidos and iAumDias
                ' is added to DNOM plus DPEND. If no row is found, AGUI is set to 0.
                dAgui = CInt(aRows(0).Item("dias_aguinaldo")) / 365 * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total + iAumDias) * mTRABAJADOR.SueldoDiario
            End If

            vCONCEPTOS("AGUI").Total = dAgui

        Catch Err As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & Err.Message)
        End Try

    End Function

    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vPERIODO As CLS_PERIODO

        Dim aRows As DataRow()
        Dim iANTIGUEDAD As Integer
        Dim dVACA As Double

        Dim iNumeroDiasMes As Integer
        Dim iAumDias As Integer

        Try

            vCONCEPTOS = mCONCEPTOS
            vTRABAJADOR = mTRABAJADOR
            vPERIODO = mPERIODO

            iNumeroDiasMes = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            iAumDias = 0
            ' The same extra-day rule applies here as in AGUI and the INFONAVIT provision.
            If iNumeroDiasMes = 31 And _
                    Mid(vPERIODO.Categoria, 1, 1) = "Q" And _
                    vPERIODO.IsMesFin And _
                    Mid(vTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                iAumDias = 1
            End If

            iANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            aRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & iANTIGUEDAD & "'")
            If aRows.Length > 0 Then
                ' The vacation days from the seniority table are prorated over 365 in the same way
                ' as AGUI, including the extra day.
                dVACA = CInt(aRows(0).Item("dias_vacaciones")) / 365 * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total + iAumDias) * mTRABAJADOR.SueldoDiario
            End If

            vCONCEPTOS("PVAC").Total = dVACA

        Catch Err As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & Err.Message)
        End Try

    End Function

    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim aRows As DataRow()
        Dim iANTIGUEDAD As Integer
        Dim dPROPV As Double

        Try

            vCONCEPTOS = mCONCEPTOS

            iANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            aRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & iANTIGUEDAD & "'")
            If aRows.Length > 0 Then
                ' Both columns are converted implicitly from Object. A DBNull in either throws,
                ' and PROPV keeps its previous Total.
                Dim dtVacaciones As Integer = aRows(0).Item("dias_vacaciones")
                Dim dtPPVA As Double = aRows(0).Item("porcentaje_prima")
                ' The vacation provision is scaled by the premium percentage, without the extra
                ' day. For example, 12 / 365 * 15 * 200 * 0.25 ≈ 24.66.
                dPROPV = dtVacaciones / 365 * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (dtPPVA / 100)
            End If

            vCONCEPTOS("PROPV").Total = dPROPV

        Catch Err As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & Err.Message)
        End Try

    End Function

    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vPERIODO As CLS_PERIODO
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mSAR As Double
        Dim mpSAR As Double
        Dim iAUSENTISMOS As Integer
        Dim iNumeroDiasMes As Integer
        Dim iAumDias As Integer

        Try

            vCONCEPTOS = mCONCEPTOS
            vTRABAJADOR = mTRABAJADOR
            vPERIODO = mPERIODO

            iNumeroDiasMes = Date.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            iAumDias = 0
            ' The same extra-day rule applies as in the other provisions.
            If iNumeroDiasMes = 31 And _
                Mid(vPERIODO.Categoria, 1, 1) = "Q" And _
                vPERIODO.IsMesFin() And _
                Mid(vTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                iAumDias = 1
            End If

            iAUSENTISMOS = vCONCEPTOS("DAUS").Total

            mpSAR = 0.02

            ' SAR is 2% of the integrated salary over the period days plus the extra day minus the
            ' whole DAUS total. For example, 300 * (15 + 1 - 2) * 0.02 = 84.
            mSAR = (mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + iAumDias - iAUSENTISMOS) * mpSAR)


            vCONCEPTOS("SAR").Total = mSAR

        Catch Err As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & Err.Message)
        End Try

    End Function


    'AGREGA DEPORTES
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            vCONCEPTOS = mCONCEPTOS


            'SI EL TRABAJADOR ESTA ACTIVO

            With mTRABAJADOR
                ' All four conditions are nested, so AYDE is set to the fixed 210 only for an
                ' active SAB worker of company 003 and branch 043. In every other case AYDE is
                ' left unchanged, not reset to 0.
                If .Activo = True Then

                    'SI EL TRABAJADOR ES SABETODO
                    If .TipoTrabajador.Trim() = "SAB" Then

                        'SI EL TRABAJADOR ES DE SABETODO
                        If .ClaveCompania.Trim() = "003" And _
                            .ClaveSucursal.Trim() = "043" Then

                            vCONCEPTOS("AYDE").Total = 210

                        End If
                    End If
                End If
            End With


        Catch Err As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & Err.Message)
        End Try

    End Function


    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vCONCEPTO As CLS_CONCEPTO


        Try
            vCONCEPTOS = mCONCEPTOS
            ' PERC is reset before summing so that repeated runs do not accumulate.
            vCONCEPTOS("PERC").Total = 0
            ' The loop visits every concept and adds those of type P that are flagged Totaliza. It
            ' must run after all perception concepts have their Totals.
            For Each vCONCEPTO In vCONCEPTOS
                'VERIFICACION SI EL CONCEPTO ES UNA PERCEPCION
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Totaliza Then
                    vCONCEPTOS("PERC").Total += vCONCEPTO.Total
                End If
            Next
        Catch Err As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & Err.Message)
        End Try

    End Function

    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vCONCEPTO As CLS_CONCEPTO


        Try
            vCONCEPTOS = mCONCEPTOS
            ' DEDU is reset and then summed in the same way, over concepts of type D flagged
            ' Totaliza. It must run after every deduction has been computed.
            vCONCEPTOS("DEDU").Total = 0
            For Each vCONCEPTO In vCONCEPTOS
                'VERIFICACION SI EL CONCEPTO ES UNA DEDUCCION
                If vCONCEPTO.TipoConcepto.Trim = "D" And vCONCEPTO.Totaliza Then
                    vCONCEPTOS("DEDU").Total += vCONCEPTO.Total
                End If
            Next
        Catch Err As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & Err.Message)
        End Try

    End Function
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mNeto As Double
        Try
            vCONCEPTOS = mCONCEPTOS

            ' The net is taken as it stands, so a negative net passes straight into CHEQ or TOTA.
            mNeto = (vCONCEPTOS("PERC").Total - vCONCEPTOS("DEDU").Total)

            ' The comparison ignores case because of UCase. Card and cheque payments go to CHEQ,
            ' cash goes to TOTA, and the other concept is zeroed. Any other payment type leaves
            ' both CHEQ and TOTA unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                vCONCEPTOS("CHEQ").Total = mNeto
                vCONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                vCONCEPTOS("TOTA").Total = mNeto
                vCONCEPTOS("CHEQ").Total = 0
            End If
        Catch Err As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & Err.Message)
        End Try

    End Function
    'SE GENERA PARA GENERAR EL SOBREGIRO
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mNeto As Double
        Dim vSOBREGIRO As Double
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vPERIODO As CLS_PERIODO

        Try
            vCONCEPTOS = mCONCEPTOS
            vTRABAJADOR = mTRABAJADOR
            vPERIODO = mPERIODO

            mNeto = (vCONCEPTOS("PERC").Total - vCONCEPTOS("DEDU").Total)

            ' Only when there are deductions is CreaSobreGiro called with the worker key, the
            ' current sequence, the net and the period key. SGIRO then receives the shortfall as a
            ' positive amount. For example, a net of -150 gives SGIRO 150. When DEDU is 0, SGIRO
            ' is left unchanged.
            If vCONCEPTOS("DEDU").Total <> 0 Then
                'SE LLAMA EL SOBREGIRO, YA EXISTIA LA FUNCION
                CLS_CONCEPTO.CreaSobreGiro(vTRABAJADOR.Clave.Trim(), vPERIODO.SecuenciaActual, mNeto, vPERIODO.Clave.Trim())
                If mNeto < 0 Then
                    vSOBREGIRO = mNeto * -1
                    vCONCEPTOS("SGIRO").Total = vSOBREGIRO
                Else
                    vCONCEPTOS("SGIRO").Total = 0
                End If
            End If
            ' The payment routing matches c_CHEQ_NOMINA_ELECTRONICA_, so a negative net still
            ' reaches CHEQ or TOTA after SGIRO is set.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                vCONCEPTOS("CHEQ").Total = mNeto
                vCONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                vCONCEPTOS("TOTA").Total = mNeto
                vCONCEPTOS("CHEQ").Total = 0
            End If
        Catch Err As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & Err.Message)
        End Try

    End Function

    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            ' Only card and cheque payments get CHEQ1; cash leaves it unchanged. Its value is PERC
            ' minus the Totals of concepts 51, 59, 65 and REDO, so PERC must already be computed.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - _
                                           (.Item("51").Total + _
                                             .Item("59").Total + _
                                             .Item("65").Total + _
                                             .Item("REDO").Total)
                End With

            End If

        Catch Err As Exception
            MessageBox.Show("c_CHEQ1_ : " & Err.Message)
        End Try
    End Function


End Class
