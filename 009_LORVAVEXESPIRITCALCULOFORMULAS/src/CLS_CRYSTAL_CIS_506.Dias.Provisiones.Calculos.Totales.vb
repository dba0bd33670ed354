' Computes day counts and employer provisions for one worker in one payroll period. Each result
' goes into the Total, and sometimes Cap1, of a named concept in the shared concepts collection.
' Methods read totals that other methods wrote, so call order matters: DVIG, DAUS, DINCAP, DNOM
' and DPEND must be settled before the IMSS, INFONAVIT, SAR, aguinaldo and vacation provisions
' that multiply by them. c_PERC_PERCEPCIONES_ sums totals, so it belongs after the rest. Rates
' come from module-level tables (dbPORCIMSS, gdtREgPATRONALES, dbTIPOSINTEGRACION) and gPARAMS02,
' and each method catches its own exceptions and shows a message box instead of propagating.
Imports System
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CLS_COLLECTIONS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_BASE_DE_DATOS
Imports LORVAVEX.ESPIRIT.MOD_CONFIGURACION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

#Region "Percepciones"
    
    ''' <summary>
    ''' A captured DVIG is taken from Cap1 as is. Otherwise DVIG is worked days minus the DVAC,
    ''' DIASC and DPXP totals, floored at zero. Example: DiasTrabajados 15 with DVAC 2, DIASC 0 and
    ''' DPXP 1 gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' W is declared before the Try so the catch block can put the worker's Clave in the
        ' message.
        Dim W As CLS_TRABAJADORc = Nothing
        Try
            W = mTRABAJADOR
            Dim qP As CLS_PERIODO = mPERIODO
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DAUS As Double = 0.0
            Dim DNOM As Double = 0.0

            If Con.Item("DVIG").Capturado Then
                Con.Item("DVIG").Total = Con.Item("DVIG").Cap1
            Else
                ' DAUS and DNOM here are local sums only; they are not the DAUS or DNOM concepts
                ' and are never written back.
                DAUS = Con.Item("DVAC").Total + Con.Item("DIASC").Total + Con.Item("DPXP").Total
                DNOM = Con.Item("DIASF").Total + Con.Item("DIASO").Total + Con.Item("DIASP").Total + Con.Item("DIASR").Total + Con.Item("DIASS").Total
                Con.Item("DVIG").Total = W.DiasTrabajados - DAUS
                ' With PagoVigencia "NO" and a period category starting with Q, the subtraction is
                ' dropped when the local DNOM sum exceeds worked days. Example: DiasTrabajados 15
                ' and DNOM 16 give DVIG 15 whatever DAUS is.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(qP.Categoria, 1, 1) = "Q" And DNOM > W.DiasTrabajados Then
                        Con.Item("DVIG").Total = W.DiasTrabajados
                    End If
                End If
                ' The floor keeps DVIG from going negative when the subtracted days exceed worked
                ' days.
                If Con.Item("DVIG").Total < 0.0 Then Con.Item("DVIG").Total = 0.0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & W.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' SEPD is derived from the DNOM and DVIG concepts divided by six, so DVIG and DNOM must
    ''' already be computed. Example: DVIG 12 and DNOM 15 give Total 2 and Cap1 2.5.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim W As CLS_TRABAJADORc = Nothing
        Try
            W = mTRABAJADOR
            Dim pE As CLS_PERIODO = mPERIODO
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim DNOM As Double = Con.Item("DNOM").Total / 6
            Else
                Dim DNOM As Double = Con.Item("DVIG").Total / 6
            End If
            ' Cap1 gets DNOM/6 and Total gets DVIG/6 whatever PagoVigencia is.
            Con.Item("SEPD").Cap1 = Con.Item("DNOM").Total / 6
            Con.Item("SEPD").Total = Con.Item("DVIG").Total / 6
            ' A seven-day period zeroes both values, overriding the division above.
            If pE.Dias = 7 Then
                Con.Item("SEPD").Cap1 = 0
                Con.Item("SEPD").Total = 0
            End If
            ' This rewrites the DAUS concept: the sum of eight absence concepts under PagoVigencia
            ' "NO", otherwise a fixed 7. c_DAUS_DiasAusentismos also writes DAUS, so the later of
            ' the two calls decides the value the provisions use.
            If gPARAMS02.PagoVigencia = "NO" Then
                Con.Item("DAUS").Total = Con.Item("DIASF").Total + Con.Item("DINCAP").Total + Con.Item("DIASM").Total + Con.Item("DIAST").Total + Con.Item("DIASO").Total + Con.Item("DIASP").Total + Con.Item("DIASR").Total + Con.Item("DIASS").Total
            Else
                Con.Item("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & W.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim W As CLS_TRABAJADORc = mTRABAJADOR

            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Because the test uses Or, a non-zero Cap1 wins even when Capturado is false; only a
            ' zero, uncaptured Cap1 falls back to the worker's DiasAusentismo.
            If Con.Item("DAUS").Cap1 <> 0 Or Con.Item("DAUS").Capturado Then
                Con.Item("DAUS").Total = Con.Item("DAUS").Cap1
            Else
                Con.Item("DAUS").Total = W.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' DPE counts one day per absence row of type 'PE' dated from the period's first to its last
    ''' date, both inclusive. A worker with no absence table gets 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pE As CLS_PERIODO = mPERIODO
            Dim DT As DataTable = W.GetAusentismos
            Dim Aus As Integer = 0
            If Not DT Is Nothing Then
                ' The dates are written as #MM/dd/yyyy# because DataTable filter expressions read
                ' # date literals in invariant-culture order, whatever the machine culture.
                Dim whereAus As String = "(fecha_ausentismo>=#" & Format(pE.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(pE.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                Aus = DT.Select(whereAus).Length
            End If
            Con.Item("DPE").Total = Aus
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' DDESC is copied straight from the worker, with no capture override.
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function


    
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' This follows the same rule as DAUS: a captured or non-zero Cap1 overrides the
            ' worker's DiasIncapacidad.
            If Con.Item("DINCAP").Cap1 <> 0 Or Con.Item("DINCAP").Capturado Then
                Con.Item("DINCAP").Total = Con.Item("DINCAP").Cap1
            Else
                Con.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region
    
    ''' <summary>
    ''' Computes the employer IMSS provision as the sum of eight parts and also stores its IV and CV
    ''' parts in PROIV and PROCV. The base daily amount is the UMA when the PIMSP concept's
    ''' AplicaUma is "SI", otherwise the minimum wage.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pE As CLS_PERIODO = mPERIODO
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SUELDO_DIARIO As Double = IIf(Con.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' 25 × base is the integrated-wage threshold that switches IV and CV to their capped
            ' form, and 3 × base is the level above which the excess quota applies.
            Dim _3_USMG_MENSUAL As Double = SUELDO_DIARIO * 25

            Dim _3_SMG As Double = SUELDO_DIARIO * 3

            Dim _1_DIAS_MES As Integer = DateTime.DaysInMonth(Year(pE.FechaInicial), Month(pE.FechaInicial))


            ' DvacQvo stays 0 in this method, so the extra day added by the provisions below never
            ' reaches IMSS.
            Dim DvacQvo As Integer = 0

            Dim CuotaFijaPatronal As Double = 0.0, CuotaPatronExcedente As Double = 0.0, PensionadosPatronal As Double = 0.0, CuotasRecPatronales As Double = 0.0, RiesgoTrabajoP As Double = 0.0, IVPatronal As Double = 0.0, GuarderiaPatronal As Double = 0.0, IVSistemaTrad As Double = 0.0, RetiroPatronal As Double = 0.0, CentaVejezPatronal As Double = 0.0

            Dim SDI As Double = 0.0

            Dim APORTACION_PATRONAL_INFONAVIT As Double = 0.0



            ' This takes the most recent rate row with FECHA not later than now. If there is none,
            ' every rate stays 0 and so does every part.
            Dim SE_relacionPorcImss = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            If SE_relacionPorcImss.Length > 0 Then

                Dim reg As DataRow = SE_relacionPorcImss(0)

                CuotaFijaPatronal = reg("cfp")

                CuotaPatronExcedente = reg("cpp")

                PensionadosPatronal = reg("pdp")

                CuotasRecPatronales = reg("crpp")

                IVPatronal = reg("ivp")

                GuarderiaPatronal = reg("guard")

                IVSistemaTrad = reg("ivst")

                ' Only retiro, cvp and APINF are guarded against DBNull. A DBNull in the other
                ' rate columns throws into the catch before any output is written.
                RetiroPatronal = IIf(Not IsDBNull(reg("retiro")), reg("retiro"), 0)

                CentaVejezPatronal = IIf(Not IsDBNull(reg("cvp")), reg("cvp"), 0)

                APORTACION_PATRONAL_INFONAVIT = IIf(Not IsDBNull(reg("APINF")), reg("APINF"), 0)

            End If

            ' These are absence days other than incapacity. Assigning the Double to an Integer
            ' rounds half to even, so 2.5 becomes 2.
            Dim _7_BD_DNOMi As Integer = Con.Item("DAUS").Total - Con.Item("DINCAP").Total

            Dim _8_Dincap As Integer = Con.Item("DINCAP").Total

            ' The risk rate comes from the first employer-registration row for this worker's key,
            ' or 0 when no row matches.
            Dim SE_RelacionPorc = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If SE_RelacionPorc.Length > 0 Then

                Dim reg As DataRow = SE_RelacionPorc(0)

                RiesgoTrabajoP = reg("RIESGO_TRABAJO")

            Else

                RiesgoTrabajoP = 0

            End If
            ' The fixed quota uses the base daily amount, not the integrated wage, and subtracts
            ' only incapacity days.
            Dim CUOTAFIJA_PATRONAL As Double = SUELDO_DIARIO * ((pE.Dias) + DvacQvo - _8_Dincap) * (CuotaFijaPatronal / 100)

            Dim CUOTA_PATRONAL_PESOS As Double = 0.0
            ' The excess quota applies only to the wage above 3 × base. Example: base 100,
            ' SueldoIntegrado 450, 15 days, no incapacity and a rate of 1.1 give
            ' (450−300)×15×0.011 = 24.75.
            If mTRABAJADOR.SueldoIntegrado > _3_SMG Then

                CUOTA_PATRONAL_PESOS = (mTRABAJADOR.SueldoIntegrado - _3_SMG) * ((pE.Dias) + DvacQvo - _8_Dincap) * (CuotaPatronExcedente / 100)

            End If
            Dim PensionadoPatronal As Double = mTRABAJADOR.SueldoIntegrado * ((pE.Dias) + DvacQvo - _8_Dincap) * (PensionadosPatronal / 100)

            Dim CUOTAS_COTIZACION_ADICIONALES As Double = mTRABAJADOR.SueldoIntegrado * ((pE.Dias) + DvacQvo - _8_Dincap) * (CuotasRecPatronales / 100)

            ' Risk, IV, guarderia and retiro subtract both incapacity and the other absence days,
            ' which together are all DAUS days, apart from rounding.
            Dim RiesgosTRabajoPatronal As Double = mTRABAJADOR.SueldoIntegrado * ((pE.Dias) + DvacQvo - (_8_Dincap + _7_BD_DNOMi)) * (RiesgoTrabajoP / 100)

            Dim IVSP As Double = 0.0
            ' At or above 25 × base, base × the ivst rate value stands in for the integrated wage,
            ' and this branch also omits DvacQvo.
            If mTRABAJADOR.SueldoIntegrado >= _3_USMG_MENSUAL Then
                IVSP = SUELDO_DIARIO * IVSistemaTrad * ((pE.Dias) - (_8_Dincap + _7_BD_DNOMi)) * (IVPatronal / 100)

            Else
                IVSP = mTRABAJADOR.SueldoIntegrado * ((pE.Dias) + DvacQvo - (_8_Dincap + _7_BD_DNOMi)) * (IVPatronal / 100)

            End If

            Dim guarderia As Double = mTRABAJADOR.SueldoIntegrado * ((pE.Dias) + DvacQvo - (_8_Dincap + _7_BD_DNOMi)) * (GuarderiaPatronal / 100)

            Dim RetiroP As Double = 0.0, CVPatronal As Double = 0.0, APORTACION_NACIONAL As Double = 0.0
            If mTRABAJADOR.SueldoIntegrado >= _3_USMG_MENSUAL Then
                ' CV follows the same threshold rule as IV, using the cvp rate.
                RetiroP = (SUELDO_DIARIO * IVSistemaTrad * ((pE.Dias) + DvacQvo - (_8_Dincap + _7_BD_DNOMi)) * (CentaVejezPatronal / 100))
                APORTACION_NACIONAL = Con.Item("DNOM").Total + Con.Item("DPEND").Total

                CVPatronal = APORTACION_PATRONAL_INFONAVIT / 100
            Else
                RetiroP = (mTRABAJADOR.SueldoIntegrado * ((pE.Dias) + DvacQvo - (_8_Dincap + _7_BD_DNOMi)) * (CentaVejezPatronal / 100))

                APORTACION_NACIONAL = mTRABAJADOR.SueldoIntegrado

                APORTACION_NACIONAL = Con.Item("DNOM").Total + Con.Item("DPEND").Total

                CVPatronal = APORTACION_PATRONAL_INFONAVIT / 100

            End If
            ' Only IV and CV are also stored on their own; guarderia and the other parts appear
            ' only inside the PIMSP sum.
            Con.Item("PROIV").Total = IVSP 
            Con.Item("PROCV").Total = RetiroP 
            Con.Item("PIMSP").Total = (CUOTAFIJA_PATRONAL + CUOTA_PATRONAL_PESOS + PensionadoPatronal + CUOTAS_COTIZACION_ADICIONALES + RiesgosTRabajoPatronal + IVSP + guarderia + RetiroP)

        Catch ex As Exception

            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try
    End Function

    
    ''' <summary>
    ''' PINFP is 5% of the integrated wage times payable days: period days, plus the extra day,
    ''' minus DAUS. Example: SueldoIntegrado 500, 15 days, DvacQvo 1 and DAUS 2 give 500×14×0.05 =
    ''' 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pE As CLS_PERIODO = mPERIODO
            Dim _1_DIAS_MES As Integer = DateTime.DaysInMonth(Year(pE.FechaInicial), Month(pE.FechaInicial))

            Dim DvacQvo As Integer = 0
            ' One extra day is added only when the period's starting month has 31 days, the
            ' category starts with Q, the period closes the month, the worker type starts with C
            ' and PagoConfianza is on.
            If _1_DIAS_MES = 31 And Mid(pE.Categoria, 1, 1) = "Q" And _
                                    pE.IsMesFin And Mid(W.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DvacQvo = 1
            End If


            ' DAUS is rounded to an Integer here, as in the IMSS calculation.
            Dim _7_DNOMi As Integer = Con.Item("DAUS").Total

            Con.Item("PINFP").Total = W.SueldoIntegrado * ((pE.Dias) + DvacQvo - _7_DNOMi) * 0.05
            
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)

        End Try
    End Function

    
    ''' <summary>
    ''' PROAG is the yearly aguinaldo days for the worker's type and seniority, prorated over DNOM +
    ''' DPEND days at the daily wage. Example: 15 days, DNOM 15, DPEND 0 and SueldoDiario 300 give
    ''' 15/365×15×300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only full years of service count. A hire in December with a period ending in
            ' January gets antiguedad 1 after a few weeks.
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The lookup key is the trimmed worker type plus the seniority written as a quoted
            ' string. When no row matches, the provision is 0.
            Dim dt() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            Dim vDiasA As Double = 0.0

            If dt.Length > 0 Then

                ' VB's / is floating division, so the fraction of dias/365 is kept even though the
                ' day count is converted with CInt.
                vDiasA = CInt(dt(0)("dias_aguinaldo")) / 365 * (Con.Item("DNOM").Total + Con.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If

            Con.Item("PROAG").Total = vDiasA

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' AGUI uses the same formula as PROAG but adds the 31st-day DvacQvo to the prorated days, and
    ''' stores the result in AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim w As CLS_TRABAJADORc = mTRABAJADOR
            Dim pE As CLS_PERIODO = mPERIODO
            
            Dim _1_DIAS_MES As Integer = DateTime.DaysInMonth(Year(pE.FechaInicial), Month(pE.FechaInicial))

            Dim DvacQvo As Integer = 0
            If _1_DIAS_MES = 31 And Mid(pE.Categoria, 1, 1) = "Q" And _
                                    pE.IsMesFin And Mid(w.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DvacQvo = 1
            End If

            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dt() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            Dim vDiasA As Double = 0.0

            If dt.Length > 0 Then

                vDiasA = CInt(dt(0)("dias_aguinaldo")) / 365 * (Con.Item("DNOM").Total + Con.Item("DPEND").Total + DvacQvo) * mTRABAJADOR.SueldoDiario

            End If

            Con.Item("AGUI").Total = vDiasA

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' PVAC prorates dias_vacaciones over DNOM + DPEND + DvacQvo days at the daily wage, with the
    ''' same seniority lookup as the aguinaldo provisions.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim w As CLS_TRABAJADORc = mTRABAJADOR
            Dim pE As CLS_PERIODO = mPERIODO

            Dim _1_DIAS_MES As Integer = DateTime.DaysInMonth(Year(pE.FechaInicial), Month(pE.FechaInicial))

            Dim DvacQvo As Integer = 0
            If _1_DIAS_MES = 31 And Mid(pE.Categoria, 1, 1) = "Q" And _
                                    pE.IsMesFin And Mid(w.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DvacQvo = 1
            End If

            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dt() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            Dim vDiasA As Double = 0.0

            If dt.Length > 0 Then

                vDiasA = CInt(dt(0)("dias_vacaciones")) / 365 * (Con.Item("DNOM").Total + Con.Item("DPEND").Total + DvacQvo) * mTRABAJADOR.SueldoDiario

            End If

            Con.Item("PVAC").Total = vDiasA
            

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' PROPV is the vacation-day provision times porcentaje_prima, without the extra day. Example:
    ''' 12 days, 25%, DNOM 15 and SueldoDiario 300 give 12/365×15×300×0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dt() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            Dim vDiasPV As Double = 0.0

            If dt.Length > 0 Then

                Dim vDiasV As Integer = dt(0)("dias_vacaciones")

                Dim vPorcenPV As Double = dt(0)("porcentaje_prima")

                vDiasPV = vDiasV / 365 * (Con.Item("DNOM").Total + Con.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (vPorcenPV / 100)

            End If

            Con.Item("PROPV").Total = vDiasPV

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SAR is 2% of the integrated wage over period days plus DvacQvo minus DAUS. Example:
    ''' SueldoIntegrado 500, 15 days and no absences give 150.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim W As CLS_TRABAJADORc = mTRABAJADOR
            Dim pE As CLS_PERIODO = mPERIODO

            Dim _1_DIAS_MES As Integer = DateTime.DaysInMonth(Year(pE.FechaInicial), Month(pE.FechaInicial))

            Dim DvacQvo As Integer = 0
            If _1_DIAS_MES = 31 And Mid(pE.Categoria, 1, 1) = "Q" And _
                                    pE.IsMesFin And Mid(W.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DvacQvo = 1
            End If

            Dim _7_DNOMi As Integer = Con.Item("DAUS").Total
            Dim SAR As Double = mTRABAJADOR.SueldoIntegrado * ((pE.Dias) + DvacQvo - _7_DNOMi) * 0.02

            Con.Item("SAR").Total = SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim w As CLS_TRABAJADORc = mTRABAJADOR
            ' A fixed 210 is set only for an active SAB worker in company 003, branch 043. For
            ' anyone else the AYDE total is left as it was, not reset to zero.
            If w.Activo = True AndAlso w.TipoTrabajador.Trim = "SAB" AndAlso w.ClaveCompania.Trim = "003" And w.ClaveSucursal.Trim = "043" Then
                Con.Item("AYDE").Total = 210
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim qP As CLS_PERIODO = mPERIODO
            ' PERC and NOGR are zeroed first so that repeated calls don't accumulate. This must
            ' run after every perception total is final.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each Con As CLS_CONCEPTO In mCONCEPTOS
                ' A type P concept can count toward both PERC, when it has Totaliza, and NOGR,
                ' when its class is AJUSTE.
                If Con.TipoConcepto.Trim = "P" And Con.Totaliza Then mCONCEPTOS.Item("PERC").Total += Con.Total
                If Con.TipoConcepto.Trim = "P" And Con.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS.Item("NOGR").Total += Con.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    
End Class
