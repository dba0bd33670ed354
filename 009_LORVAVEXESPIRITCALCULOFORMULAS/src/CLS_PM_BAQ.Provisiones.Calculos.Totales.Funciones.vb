' Computes a worker's payroll provisions and summary totals for one period by reading and writing
' the Total of entries in a shared concept collection, looked up by string code. The IMSS,
' INFONAVIT, SAR, aguinaldo, vacation and vacation-premium functions derive amounts from
' integrated or daily salary, day-count concepts and rate tables. The IMSS, INFONAVIT, aguinaldo
' and SAR functions also add their result into COSO with += and copy it into their own COS slot.
' The payment function reads the PERC and DEDU totals, so those must be filled first, for example
' by the perception and deduction functions. Each function catches its own exceptions and shows
' them in a message box, so any totals assigned before the failure are kept.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.BD_ESPIRIT
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the employer IMSS provision as the sum of eight parts, each computed as a base times
    ''' a day count times a percentage rate. It also exposes the invalidity and cesantia parts
    ''' separately as PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xPER = mPERIODO
            Dim xCON = mCONCEPTOS

            ' The concept's AplicaUma flag chooses the daily base: the UMA when it is "SI",
            ' otherwise the general minimum wage. Multiples of 3 and 25 of this base are the
            ' thresholds used below.
            Dim xUMA As Double = IIf(xCON("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)  'USAMOS TEMPORALMENTE SD GENERAL. En lugar de IMSS
            Dim xSMGx25 As Double = xUMA * 25
            Dim xSMGx3 As Double = xUMA * 3
            ' Periods whose category starts with "S" count one extra day in every day count below;
            ' any other category adds nothing.
            Dim xFACTORSUA As Integer = IIf(Mid(xPER.Categoria, 1, 1) = "S", 1, 0)
            Dim xDIASMES As Integer = DateTime.DaysInMonth(Year(xPER.FechaInicial), Month(xPER.FechaInicial))
            Dim xDE28 As Integer = 0   '1=SI, 0=NO

            'Variables MENSUALES calculos CF - CV - RP - IMSS - IV - GENERAL - RT - Retiro - CESANTIA - AP - Infonavit - Fami
            Dim dr As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim ivp As Double
            Dim guard As Double
            Dim ivst As Double
            Dim retprov As Double
            Dim cvp As Double
            Dim APINF As Double
            If dr.Length > 0 Then
                With dr(0)
                    cfp = .Item("cfp")
                    cpp = .Item("cpp")
                    pdp = .Item("pdp")
                    crpp = .Item("crpp")
                    ivp = .Item("ivp")
                    guard = .Item("guard")
                    ivst = .Item("ivst")
                    retprov = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                    cvp = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                    APINF = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)
                End With
            End If
            ' Absence days here exclude incapacity days, because those are subtracted separately
            ' as xDFINF. Terms that subtract (xDFINF + xDAUS) therefore remove the full DAUS
            ' count. Example: DAUS 5 and DINCAP 2 give xDAUS 3 and xDFINF 2, so 5 days are
            ' removed.
            Dim xDAUS As Integer = xCON("DAUS").Total - xCON("DINCAP").Total
            Dim xDFINF As Integer = xCON("DINCAP").Total  'qty dias a no formular
            Dim RiesgoT As Double

            ' Reads the work-risk premium from the first employer-register row for this worker's
            ' key, or uses 0 when there is none.
            dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dr.Length > 0 Then
                With dr(0)
                    RiesgoT = .Item("RIESGO_TRABAJO")
                End With
            Else
                RiesgoT = 0
            End If

            ' The fixed quota, excess, benefits and pensioner-medical parts remove only incapacity
            ' days, not other absences. Example: Dias 15, an "S" category and DINCAP 2 give 14
            ' days. With a base of 100 and cfp of 20, the result is 100 × 14 × 0.20 = 280.
            Dim xTOTFIJO As Double = xUMA * (xPER.Dias + xFACTORSUA + xDE28 - xDFINF) * (cfp / 100) 'SMGeneralxDiasMes
            Dim xEXCEDENTESMG As Double
            ' Only the part of integrated salary above three times the base is charged. Example:
            ' salary 400 and base 100 charge 100 per day at cpp%. A salary at or below the
            ' threshold gives 0.
            If mTRABAJADOR.SueldoIntegrado > xSMGx3 Then
                xEXCEDENTESMG = (mTRABAJADOR.SueldoIntegrado - xSMGx3) * (xPER.Dias + xFACTORSUA + xDE28 - xDFINF) * (cpp / 100)
            Else
                xEXCEDENTESMG = 0
            End If
            Dim xPRESTACIONES As Double = mTRABAJADOR.SueldoIntegrado * (xPER.Dias + xFACTORSUA + xDE28 - xDFINF) * (pdp / 100)
            Dim xGCMPOSTERIOR As Double = mTRABAJADOR.SueldoIntegrado * (xPER.Dias + xFACTORSUA + xDE28 - xDFINF) * (crpp / 100)
            ' Work risk, invalidity, retiro and cesantia remove both incapacity and absence days.
            Dim xRIESGOT As Double = mTRABAJADOR.SueldoIntegrado * (xPER.Dias + xFACTORSUA + xDE28 - (xDFINF + xDAUS)) * (RiesgoT / 100)

            Dim xINVDEV_ASEG As Double
            ' When integrated salary reaches 25 times the base, the charge is capped. It uses base
            ' × ivst in place of the salary.
            If mTRABAJADOR.SueldoIntegrado >= xSMGx25 Then
                xINVDEV_ASEG = xUMA * ivst * (xPER.Dias + xFACTORSUA - (xDFINF + xDAUS)) * (ivp / 100)
            Else
                xINVDEV_ASEG = mTRABAJADOR.SueldoIntegrado * (xPER.Dias + xFACTORSUA + xDE28 - (xDFINF + xDAUS)) * (ivp / 100)
            End If

            Dim xRETIRO_2 As Double = mTRABAJADOR.SueldoIntegrado * (xPER.Dias + xFACTORSUA + xDE28 - (xDFINF + xDAUS)) * (guard / 100)


            Dim xCOSERV As Double
            Dim SNomina As Double
            ' Cesantia uses the same 25-times cap as invalidity, with the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= xSMGx25 Then
                xCOSERV = xUMA * ivst * (xPER.Dias + xFACTORSUA + xDE28 - (xDFINF + xDAUS)) * (cvp / 100)
                SNomina = xCON("DNOM").Total + xCON("SEPD").Total + xCON("DPEND").Total + (APINF / 100)
            Else
                xCOSERV = mTRABAJADOR.SueldoIntegrado * (xPER.Dias + xFACTORSUA + xDE28 - (xDFINF + xDAUS)) * (cvp / 100)
                SNomina = mTRABAJADOR.SueldoIntegrado * (xCON("DNOM").Total + xCON("SEPD").Total + xCON("DPEND").Total) * (APINF / 100)
            End If

            ' PROIV and PROCV are written on their own, and are also included in the PIMSP sum
            ' below.
            xCON("PROIV").Total = xINVDEV_ASEG
            xCON("PROCV").Total = xCOSERV

            xCON("PIMSP").Total = xTOTFIJO + xEXCEDENTESMG + xPRESTACIONES + xGCMPOSTERIOR + xRIESGOT + xINVDEV_ASEG + xRETIRO_2 + xCOSERV

            ' COSO accumulates across the provision functions, so calling this twice without
            ' resetting COSO adds the IMSS amount twice. COS1 is simply overwritten.
            xCON("COSO").Total += xCON("PIMSP").Total
            xCON("COS1").Total = xCON("PIMSP").Total
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' INFONAVIT provision is 5% of integrated salary times the days worked. Example: salary 500,
    ''' Dias 15, one extra 31st day and no absences give 500 × 16 × 0.05 = 400.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xTRAB = mTRABAJADOR
            Dim xCON = mCONCEPTOS
            Dim xPER = mPERIODO
            Dim xFACTORSUA As Integer = IIf(Mid(xPER.Categoria, 1, 1) = "S", 1, 0)
            Dim xDIASMES As Integer = DateTime.DaysInMonth(Year(xPER.FechaInicial), Month(xPER.FechaInicial))
            Dim xDE31 As Integer = 0   '1=SI, 0=NO
            ' An extra day is counted only when all five conditions hold: the month has 31 days,
            ' the category starts with "Q", the period ends the month, the worker type starts with
            ' "C", and PagoConfianza is set.
            If xDIASMES = 31 And Mid(xPER.Categoria, 1, 1) = "Q" And xPER.IsMesFin And Mid(xTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then xDE31 = 1
            ' Unlike the IMSS provision, the whole DAUS total is removed here, incapacity
            ' included.
            Dim xDAUS As Integer = xCON("DAUS").Total  'qty dias a no formular
            xCON("PINFP").Total = xTRAB.SueldoIntegrado * (xPER.Dias + xFACTORSUA + xDE31 - xDAUS) * 0.05
            xCON("COSO").Total += xCON("PINFP").Total
            xCON("COS2").Total = xCON("PINFP").Total
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Aguinaldo provision spreads the yearly aguinaldo days for the worker type and seniority year
    ''' over paid days at the daily salary.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCON = mCONCEPTOS
            Dim xTRAB = mTRABAJADOR
            Dim xPER = mPERIODO
            Dim xFACTORSUA As Integer = IIf(Mid(xPER.Categoria, 1, 1) = "S", 1, 0)
            Dim xDIASMES As Integer = DateTime.DaysInMonth(Year(xPER.FechaInicial), Month(xPER.FechaInicial))
            Dim xDE31 As Integer = 0   '1=SI, 0=NO
            If xDIASMES = 31 And Mid(xPER.Categoria, 1, 1) = "Q" And xPER.IsMesFin And Mid(xTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then xDE31 = 1
            ' The year of service in progress: completed years plus one.
            Dim xantig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up integration factors by worker type and service year, with seniority
            ' compared as quoted text. With no matching row the provision stays 0, but AGUI, COSO
            ' and COS3 are still written.
            Dim dr As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xantig & "'")
            Dim xAGUI As Double
            If dr.Length > 0 Then
                ' Paid days are DNOM + SEPD + DPEND plus the possible 31st day. VB's / divides as
                ' floating point, so 15/365 is not truncated. Example: 15 aguinaldo days, 15 paid
                ' days and a daily salary of 365 give 225.
                xAGUI = (CInt(dr(0).Item("dias_aguinaldo")) / 365) * (xCON("DNOM").Total + xCON("SEPD").Total + xCON("DPEND").Total + xDE31) * mTRABAJADOR.SueldoDiario
            End If
            xCON("AGUI").Total = xAGUI
            xCON("COSO").Total += xCON("AGUI").Total
            xCON("COS3").Total = xCON("AGUI").Total
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision uses the same lookup and paid-day formula with dias_vacaciones. Its
    ''' result goes only to PVAC, not into COSO or a COS slot.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCON = mCONCEPTOS
            Dim xTRAB = mTRABAJADOR
            Dim xPER = mPERIODO
            Dim xFACTORSUA As Integer = IIf(Mid(xPER.Categoria, 1, 1) = "S", 1, 0)
            Dim xDIASMES As Integer = DateTime.DaysInMonth(Year(xPER.FechaInicial), Month(xPER.FechaInicial))
            Dim xDE31 As Integer = 0   '1=SI, 0=NO
            If xDIASMES = 31 And Mid(xPER.Categoria, 1, 1) = "Q" And xPER.IsMesFin And Mid(xTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then xDE31 = 1
            Dim xantig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xantig & "'")
            Dim xVAC As Double
            If dr.Length > 0 Then
                xVAC = (CInt(dr(0).Item("dias_vacaciones")) / 365) * (xCON("DNOM").Total + xCON("SEPD").Total + xCON("DPEND").Total + xDE31) * mTRABAJADOR.SueldoDiario
            End If
            xCON("PVAC").Total = xVAC
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SAR provision is 2% of integrated salary over period days plus the possible 31st day, minus
    ''' all DAUS days. No SUA day is added. Example: salary 500, 15 days and 0 absences give 150.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCON = mCONCEPTOS
            Dim xTRAB = mTRABAJADOR
            Dim xPER = mPERIODO
            Dim xDIASMES As Integer = DateTime.DaysInMonth(Year(xPER.FechaInicial), Month(xPER.FechaInicial))
            Dim xDE31 As Integer = 0   '1=SI, 0=NO
            If xDIASMES = 31 And Mid(xPER.Categoria, 1, 1) = "Q" And xPER.IsMesFin And Mid(xTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then xDE31 = 1
            Dim xDAUS As Integer = xCON("DAUS").Total  'qty dias a no formular
            Dim xSARR As Double = mTRABAJADOR.SueldoIntegrado * (xPER.Dias + xDE31 - xDAUS) * 0.02
            xCON("SAR").Total = xSARR
            xCON("COSO").Total += xCON("SAR").Total
            xCON("COS4").Total = xCON("SAR").Total
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pension fund applies only to paying workers. It fills FPEN up to a per-sequence cap and
    ''' sends any remainder to ASIM.
    ''' </summary>
    Public Function c_FPEN_FONDO_PENSION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCON = mCONCEPTOS
            Dim xTRAB = mTRABAJADOR
            Dim xPER = mPERIODO

            If xTRAB.EsPagadora Then
                ' Monthly cap is 15 months of UMA at 30.4 days, split across the month's
                ' sequences. Example: UMA 100 gives 45600, or 22800 with 2 sequences.
                Dim xLimite As Double = (gPARAMS02.UMA_Diario * 30.4) * 15
                xLimite = xLimite / xPER.SecuenciasMes
                Dim xsueldoP As Double
                xsueldoP = xTRAB.SueldoMensual / xPER.SecuenciasMes

                '*****Ingreso Gravable, sin considerar Ingresos Excentos por LEY
                Dim xIngrav As Double = xCON("01").Total + xCON("02").Total
                ' A captured amount replaces the calculated one and skips the ASIM remainder.
                If xCON("FPEN").Capturado Then
                    xCON("FPEN").Total = xCON("FPEN").Cap1
                Else
                    ' The available amount is the per-sequence salary minus taxable concepts 01
                    ' and 02. If taxable income exceeds salary, the difference is negative and
                    ' still lands in FPEN.
                    If xsueldoP - xIngrav <= xLimite Then
                        xCON("FPEN").Total = xsueldoP - xIngrav
                    Else
                        xCON("FPEN").Total = xLimite
                        xCON("ASIM").Total = xsueldoP - xIngrav - xLimite   'reenvio
                    End If
                End If
                ' Only a positive FPEN is marked fully exempt and copied to EXFP.
                If xCON("FPEN").Total > 0 Then
                    xCON("FPEN").Exento = xCON("FPEN").Total
                    xCON("EXFP").Total = xCON("FPEN").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_FPEN_FONDO_PENSION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation-premium provision applies porcentaje_prima to vacation days over 365 times paid
    ''' days and daily salary. Unlike the vacation provision, no 31st day is added.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCON = mCONCEPTOS
            Dim xFACTORSUA As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim xantig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xantig & "'")
            If dr.Length > 0 Then
                Dim xDIAVACA As Integer = dr(0).Item("dias_vacaciones")
                Dim xPRIMA As Double = dr(0).Item("porcentaje_prima")
                ' Example: 6 vacation days, 15 paid days, daily salary 365 and a 25% premium give
                ' 6/365 × 15 × 365 × 0.25 = 22.5.
                Dim xPRIMV As Double = (xDIAVACA / 365) * (xCON("DNOM").Total + xCON("SEPD").Total + xCON("DPEND").Total) * mTRABAJADOR.SueldoDiario * (xPRIMA / 100)
                xCON("PROPV").Total = xPRIMV
            Else
                xCON("PROPV").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All three totals are reset before the loop, so repeated calls do not accumulate.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each oCON As CLS_CONCEPTO In mCONCEPTOS
                ' Wrapping the code in commas makes the search match whole codes only, so "P1"
                ' does not match inside "P10".
                Dim xallclaves As String = "," & oCON.Clave.Trim & ","
                ' A concept counts toward the payroll tax only when its code is in the configured
                ' list, it is a perception, its total is nonzero and Totaliza is set. The tax is
                ' its total times the configured rate, and its total is also added to the base
                ' B2%N.
                If InStr("," & gPARAMS02.Conceptos2pSn.Replace(" ", ""), xallclaves) And oCON.TipoConcepto.Trim = "P" And oCON.Total <> 0 And oCON.Totaliza Then
                    mCONCEPTOS("2%SN").Total += oCON.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += oCON.Total
                End If
                ' BIETU sums any listed concept regardless of type or Totaliza.
                If InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & oCON.Clave.Trim & ",") Then mCONCEPTOS("BIETU").Total += oCON.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PERC sums Totaliza perceptions. NOGR separately sums AJUSTE-class perceptions whether or not
    ''' they totalize.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each oCON As CLS_CONCEPTO In mCONCEPTOS
                If oCON.TipoConcepto.Trim = "P" And oCON.Totaliza Then mCONCEPTOS("PERC").Total += oCON.Total
                If oCON.TipoConcepto.Trim = "P" And oCON.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += oCON.Total   'acumula conceptos de ajuste NO GRAVADOS.
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Resetting first keeps repeated calls from adding deductions twice.
            mCONCEPTOS("DEDU").Total = 0
            For Each oCON As CLS_CONCEPTO In mCONCEPTOS
                If oCON.TipoConcepto.Trim = "D" And oCON.Totaliza Then mCONCEPTOS("DEDU").Total += oCON.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCON = mCONCEPTOS
            Dim xTRAB = mTRABAJADOR
            Dim xPER = mPERIODO

            ' Net pay is perceptions minus deductions, read from totals computed before this call.
            Dim xNETO As Double = xCON("PERC").Total - xCON("DEDU").Total
            'MANEJO DE SOBREGIROS ***********************
            If xCON("DEDU").Total <> 0 Then
                CLS_CONCEPTO.CreaSobreGiro(xTRAB.Clave.Trim, xPER.SecuenciaActual, xNETO, xPER.Clave.Trim)
                If xNETO < 0 Then
                    Dim xSOB As Double = xNETO * (-1)
                    xCON("SGIRO").Total = xSOB
                Else
                    xCON("SGIRO").Total = 0
                End If
            End If
            ' A captured SGIRO overrides the value derived above, even when no deductions exist.
            If xCON("SGIRO").Capturado Then xCON("SGIRO").Total = xCON("SGIRO").Cap1

            xCON("CHEQ").Total = 0
            xCON("TOTA").Total = 0
            xCON("TARJ").Total = 0

            'ASIGNACION BASE EFECTIVO, CHEQUE O TARJeta
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                xCON("TARJ").Total = xNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                xCON("CHEQ").Total = xNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                xCON("TOTA").Total = xNETO
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Clears all three payment slots so the worker receives no payment amount for the period.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the taxable part of a concept, its total minus its exempt amount, to PGR1, PGR2 or PGR3
    ''' according to rule 80, 86 or 79. Any other rule adds nothing. The += means it must run once
    ''' per concept per calculation.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'MANEJO DEL REGLAMENTO DE IMPUESTOS
            Select Case mCONCEPTO.Reglamento
                Case 80
                    'IO R2015 DEL CONCEPTO ACUM. PERCEPCIONES GRAVADAS
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    'IO R86 DEL CONCEPTO ACUM. PERCEPCIONES GRAVADAS
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    'IO R79 DEL CONCEPTO ACUM. PERCEPCIONES GRAVADAS
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

End Class
