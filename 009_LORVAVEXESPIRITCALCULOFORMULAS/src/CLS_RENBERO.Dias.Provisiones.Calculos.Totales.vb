' Fills payroll concepts for one worker and period: worked, absence, leave and rest days, employer
' provisions (IMSS, INFONAVIT, SAR, year-end bonus, vacations, vacation premium), a fixed sports
' aid and the perception totals. Each method reads and writes entries of the shared concepts
' collection by code ("DVIG", "DAUS", "DNOM", ...), so results travel through the collection
' rather than through return values. Order of calls matters: c_SEPD_SeptimoDia reads DVIG and
' overwrites DAUS, the provision methods read DAUS, DINCAP, DNOM and DPEND, and
' c_PERC_PERCEPCIONES_ sums whatever perception totals are present when it runs. Rates and rules
' come from gPARAMS02 and the tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. Each
' method catches its own exceptions and shows them in a message box, leaving any concept it had
' not yet written unchanged.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENBERO : Implements I_FORMULARIO

    ''' <summary>
    ''' Worked days are the worker's DiasTrabajados minus vacation, DIASC and DPXP days; absence
    ''' days are not subtracted here and only serve as a test. Example: DiasTrabajados 15, DVAC 3,
    ''' DIASC 0, DPXP 1 gives DVIG 11.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim vDiasNonAusentismo As Double = 0
            Dim DiasAusentismo As Double = 0

            ' A captured DVIG wins outright: Cap1 is copied and the rest of the method, including
            ' the clamp to zero, is skipped.
            If Conceptos("DVIG").Capturado Then Conceptos("DVIG").Total = Conceptos("DVIG").Cap1 : Exit Function
            vDiasNonAusentismo = Conceptos("DVAC").Total + Conceptos("DIASC").Total + Conceptos("DPXP").Total
            DiasAusentismo = Conceptos("DIASF").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total

            Conceptos("DVIG").Total = Trabajador.DiasTrabajados - vDiasNonAusentismo
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Only when PagoVigencia is "NO", the period category starts with "Q", and absence
                ' days exceed worked days, the subtraction is undone and DVIG becomes
                ' DiasTrabajados itself.
                If Mid(Periodo.Categoria, 1, 1) = "Q" And DiasAusentismo > Trabajador.DiasTrabajados Then Conceptos("DVIG").Total = Trabajador.DiasTrabajados
            End If

            ' Keeps DVIG from going negative when the subtracted days exceed DiasTrabajados.
            If Conceptos("DVIG").Total < 0 Then Conceptos("DVIG").Total = 0

        Catch mEX As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & mEX.Message)
        End Try

    End Function

    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim VALOR As Double = 0
                VALOR = Conceptos("DNOM").Total / 6
            Else
                Dim VALOR As Double = 0
                VALOR = Conceptos("DVIG").Total / 6
            End If

            ' Cap1 and Total are both set on every call, whatever PagoVigencia says: Cap1 from
            ' DNOM and Total from DVIG, one sixth each, so DVIG 12 gives SEPD 2.
            Conceptos("SEPD").Cap1 = Conceptos("DNOM").Total / 6
            Conceptos("SEPD").Total = Conceptos("DVIG").Total / 6

            ' A seven-day period zeroes both SEPD values.
            If Periodo.Dias = 7 Then Conceptos("SEPD").Cap1 = 0 : Conceptos("SEPD").Total = 0

            ' DAUS is overwritten here. c_PIMSP_PROVISION_IMSS_, c_PINFP_PROVISION_INFONAVIT_ and
            ' c_SAR_PROVISION_SAR_ read DAUS, so whichever of this method and
            ' c_DAUS_DiasAusentismos runs later decides the day counts they use.
            If gPARAMS02.PagoVigencia = "NO" Then
                Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
            Else
                ' With PagoVigencia other than "NO", DAUS is a flat 7. A 15-day period then leaves
                ' 8 days in the SAR and INFONAVIT day counts.
                Conceptos("DAUS").Total = 7
            End If

        Catch mEX As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & mEX.Message)
        End Try

    End Function
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 is used even when Capturado is false, while a captured zero is used
            ' only because Capturado is true.
            If Conceptos("DAUS").Cap1 <> 0 Or Conceptos("DAUS").Capturado Then
                Conceptos("DAUS").Total = Conceptos("DAUS").Cap1
                Exit Function
            End If

            Conceptos("DAUS").Total = Trabajador.DiasAusentismo

        Catch mEX As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & mEX.Message)
        End Try

    End Function
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            ' Counts the worker's absence rows of type 'PE' that fall within the period, both ends
            ' included. Rows are counted, not distinct dates, so two rows on one date count as two
            ' days.
            Dim dtBuffer As DataTable = Trabajador.GetAusentismos()

            Dim mCadenaSelect As String
            Dim iRows As Integer
            If Not dtBuffer Is Nothing Then
                ' DataTable.Select reads dates between # signs as month/day/year whatever the
                ' culture, which is why both bounds are formatted explicitly.
                mCadenaSelect = "(fecha_ausentismo>=#" & Format(Periodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Periodo.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                iRows = dtBuffer.Select(mCadenaSelect).Length
            End If

            ' iRows stays at its default 0 when the worker has no absence table, so DPE becomes 0
            ' rather than keeping an earlier value.
            Conceptos("DPE").Total = iRows

        Catch mEX As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & mEX.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Copied straight from the worker, with no captured override as DAUS and DINCAP have.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch mEX As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & mEX.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same capture rule as DAUS: a nonzero Cap1 or the Capturado flag makes Cap1 the
            ' total.
            If Conceptos("DINCAP").Cap1 <> 0 Or Conceptos("DINCAP").Capturado Then
                Conceptos("DINCAP").Total = Conceptos("DINCAP").Cap1
                Exit Function
            End If

            Conceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

        Catch mEX As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & mEX.Message)
        End Try
    End Function

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The base daily amount is the UMA when the PIMSP concept has AplicaUma "SI",
            ' otherwise the minimum wage. The two caps derived from it are 25 and 3 times that
            ' base.
            Dim SMDF As Double = IIf(Conceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim VECES_SMDF As Double = SMDF * 25
            Dim VECES_SDMF As Double = SMDF * 3
            Dim DiasDelMes As Integer = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            ' Dias_Axiliar is never changed in this method, so no extra day is added to IMSS
            ' provisions, unlike INFONAVIT, SAR, AGUI and PVAC.
            Dim Dias_Axiliar As Integer = 0

            Dim pCUOTAF As Double = 0
            Dim pCUOTAE As Double = 0
            Dim pPRESTACIONF As Double = 0
            Dim pPRESTACIONE As Double = 0
            Dim pRETIROF As Double = 0
            Dim pGUARDERIAF As Double = 0
            Dim pRIESGO As Double = 0
            Dim pIVF As Double = 0
            Dim Retiro As Double = 0
            Dim pcvp As Double = 0
            Dim APINF As Double = 0

            ' This takes the newest rate row dated at or before the period's start date. If no
            ' row matches, every rate stays 0 and every part of PIMSP is 0.
            Dim drOtros As DataRow() = dbPORCIMSS.Select("FECHA<='" & Periodo.FechaInicial & "'", "FECHA DESC")
            If drOtros.Length > 0 Then
                Dim drPorcImss As DataRow = drOtros(0)
                pCUOTAF = drPorcImss("cfp")
                pCUOTAE = drPorcImss("cpp")
                pPRESTACIONF = drPorcImss("pdp")
                pPRESTACIONE = drPorcImss("crpp")
                pRETIROF = drPorcImss("ivp")
                pGUARDERIAF = drPorcImss("guard")
                pIVF = drPorcImss("ivst")
                Retiro = IIf(Not IsDBNull(drPorcImss("retiro")), drPorcImss("retiro"), 0)
                pcvp = IIf(Not IsDBNull(drPorcImss("cvp")), drPorcImss("cvp"), 0)
                APINF = IIf(Not IsDBNull(drPorcImss("APINF")), drPorcImss("APINF"), 0)
            End If

            ' Incapacity days are taken out of DAUS so they are not subtracted twice. DAUS 4 and
            ' DINCAP 1 give mDiasAus 3 and mDiasInc 1. The Double totals are rounded when stored
            ' in Integer, with halves going to the even number.
            Dim mDiasAus As Integer = (Conceptos("DAUS").Total - Conceptos("DINCAP").Total)
            Dim mDiasInc As Integer = Conceptos("DINCAP").Total

            ' The work-risk rate comes from the first employer-registration row found for the
            ' worker's key. With no row the rate is 0 and RIESGO adds nothing.
            Dim drRegPat As DataRow() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If drRegPat.Length > 0 Then
                Dim drRP As DataRow = drRegPat(0)
                pRIESGO = CDbl(drRP("RIESGO_TRABAJO"))
            Else
                pRIESGO = 0
            End If

            ' The fixed quota is charged on the base amount, not on the wage, for the period days
            ' less incapacity. Base 100, 15 days, 1 incapacity day and a 20% rate give 100*14*0.20
            ' = 280.
            Dim CUOTAF As Double = SMDF * (Periodo.Dias + Dias_Axiliar - mDiasInc) * (pCUOTAF / 100)
            Dim CUOTAE As Double = 0
            ' Only the part of the integrated wage above 3 times the base is charged. Wage 500 and
            ' base 100 charge 200 per day; at or below the cap the quota is 0.
            If mTRABAJADOR.SueldoIntegrado > VECES_SDMF Then
                CUOTAE = (mTRABAJADOR.SueldoIntegrado - VECES_SDMF) * (Periodo.Dias + Dias_Axiliar - mDiasInc) * (pCUOTAE / 100)
            Else
                CUOTAE = 0
            End If
            Dim PRESTACIONF As Double = (mTRABAJADOR.SueldoIntegrado) * (Periodo.Dias + Dias_Axiliar - mDiasInc) * (pPRESTACIONF / 100)
            Dim PRESTACIONE As Double = (mTRABAJADOR.SueldoIntegrado) * (Periodo.Dias + Dias_Axiliar - mDiasInc) * (pPRESTACIONE / 100)
            ' Work risk, PROIV, RETIROF and PROCV subtract both incapacity and absence days,
            ' whereas the quota and benefit parts above subtract incapacity only.
            Dim RIESGO As Double = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + Dias_Axiliar - (mDiasInc + mDiasAus)) * (pRIESGO / 100)

            Dim PROIV As Double
            ' At or above 25 times the base, the daily amount becomes the base times the rate in
            ' column "ivst", and this branch's day count leaves out Dias_Axiliar. PROIV uses the
            ' rate from column "ivp" in both branches.
            If mTRABAJADOR.SueldoIntegrado >= VECES_SMDF Then
                PROIV = SMDF * pIVF * (Periodo.Dias - (mDiasInc + mDiasAus)) * (pRETIROF / 100)
            Else
                PROIV = (mTRABAJADOR.SueldoIntegrado) * (Periodo.Dias + Dias_Axiliar - (mDiasInc + mDiasAus)) * (pRETIROF / 100)
            End If

            ' RETIROF uses the rate read from column "guard".
            Dim RETIROF As Double = (mTRABAJADOR.SueldoIntegrado) * (Periodo.Dias + Dias_Axiliar - (mDiasInc + mDiasAus)) * (pGUARDERIAF / 100)

            Dim PROCV As Double
            ' Same 25-times test as PROIV, with the rate from column "cvp".
            If mTRABAJADOR.SueldoIntegrado >= VECES_SMDF Then
                PROCV = SMDF * pIVF * (Periodo.Dias + Dias_Axiliar - (mDiasInc + mDiasAus)) * (pcvp / 100)
                Dim SUELDONOMINA As Double = Conceptos("DNOM").Total
                Dim SUELDOPENDIENTE As Double = Conceptos("DPEND").Total
                Dim pAPINF As Double = APINF / 100
            Else
                PROCV = (mTRABAJADOR.SueldoIntegrado) * (Periodo.Dias + Dias_Axiliar - (mDiasInc + mDiasAus)) * (pcvp / 100)
                Dim SUELDOINTEGRADO As Double = mTRABAJADOR.SueldoIntegrado
                Dim SUELDONOMINA As Double = Conceptos("DNOM").Total
                Dim SUELDOPENDIENTE As Double = Conceptos("DPEND").Total
                Dim pAPINF As Double = APINF / 100
            End If

            ' PROIV and PROCV are stored as their own concepts and also counted in the PIMSP sum
            ' below.
            Conceptos("PROIV").Total = PROIV
            Conceptos("PROCV").Total = PROCV
            Conceptos("PIMSP").Total = CUOTAF + CUOTAE + PRESTACIONF + PRESTACIONE + RIESGO + PROIV + RETIROF + PROCV

        Catch mEX As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & mEX.Message)
        End Try
    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO

            Dim DiasDelMes As Integer = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim Dias_Axiliar As Integer = 0
            ' One extra day is added only when the month has 31 days, the category starts with
            ' "Q", the period ends the month, the worker type starts with "C" and PagoConfianza is
            ' set. This rule appears again in AGUI, PVAC and SAR.
            If DiasDelMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then Dias_Axiliar = 1

            Dim mDiasAus As Integer = Conceptos("DAUS").Total
            ' 5% of the integrated wage over the period days plus the extra day minus DAUS. Wage
            ' 400, 15 days, extra day 1 and DAUS 2 give 400*14*0.05 = 280.
            Conceptos("PINFP").Total = (Trabajador.SueldoIntegrado) * (Periodo.Dias + Dias_Axiliar - mDiasAus) * 0.05

        Catch mEX As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & mEX.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Completed years of service plus 1: a hire late in one year with a period ending
            ' early the next gives 1. If no row matches this seniority, PROAG stays 0.
            Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The row is looked up by worker type and seniority year. A missing row leaves PROAG
            ' at its default 0.
            Dim dr As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            Dim PROAG As Double
            If dr.Length > 0 Then
                ' Accrues the yearly bonus days pro rata: 15 days, DNOM 15, DPEND 0 and daily wage
                ' 300 give 15/365*15*300 ≈ 184.93. The extra day is not used here.
                PROAG = (CInt(dr(0)("dias_aguinaldo")) / 365) * (Conceptos("DNOM").Total + Conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            Conceptos("PROAG").Total = PROAG
        Catch mEX As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & mEX.Message)
        End Try
    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            Dim DiasDelMes As Integer = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim Dias_Axiliar As Integer = 0
            If DiasDelMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then Dias_Axiliar = 1

            Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            Dim AGUI As Double
            If dr.Length > 0 Then
                ' Same as PROAG but with the extra 31st day added to DNOM plus DPEND, so the two
                ' differ only when that rule applies.
                AGUI = ((CInt(dr(0)("dias_aguinaldo")) / 365) * (Conceptos("DNOM").Total + Conceptos("DPEND").Total + Dias_Axiliar) * mTRABAJADOR.SueldoDiario)
            End If
            Conceptos("AGUI").Total = AGUI

        Catch mEX As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & mEX.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            Dim DiasDelMes As Integer = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim Dias_Axiliar As Integer = 0
            If DiasDelMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then Dias_Axiliar = 1

            Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            Dim PVAC As Double
            If dr.Length > 0 Then
                ' Same pattern as AGUI but using the row's vacation days instead of bonus days.
                PVAC = ((CInt(dr(0)("dias_vacaciones")) / 365) * (Conceptos("DNOM").Total + Conceptos("DPEND").Total + Dias_Axiliar) * mTRABAJADOR.SueldoDiario)
            End If
            Conceptos("PVAC").Total = PVAC

        Catch mEX As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & mEX.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            Dim PROPV As Double
            If dr.Length > 0 Then
                Dim DiasVacas As Integer = dr(0)("dias_vacaciones")
                Dim PorcPri As Double = dr(0)("porcentaje_prima")
                ' The vacation accrual is scaled by the premium percentage. 12 vacation days, 25%,
                ' DNOM 15 and daily wage 300 give 12/365*15*300*0.25 ≈ 36.99. No extra day is
                ' added.
                PROPV = (DiasVacas / 365) * (Conceptos("DNOM").Total + Conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcPri / 100)
            End If
            Conceptos("PROPV").Total = PROPV

        Catch mEX As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & mEX.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            Dim DiasDelMes As Integer = Date.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim Dias_Axiliar As Integer = 0
            If DiasDelMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then Dias_Axiliar = 1

            Dim SAR As Double
            Dim mDiasAus As Integer = Conceptos("DAUS").Total
            ' 2% of the integrated wage over the period days plus the extra day minus DAUS, with
            ' DAUS rounded to an Integer first.
            SAR = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + Dias_Axiliar - mDiasAus) * 0.02

            Conceptos("SAR").Total = SAR

        Catch mEX As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & mEX.Message)
        End Try
    End Function

    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            ' Only an active worker of type "SAB" in company "003" and branch "043" gets the fixed
            ' 210. For anyone else AYDE is not written, so it keeps whatever total it already had.
            If Trabajador.Activo Then
                If Trabajador.TipoTrabajador.Trim = "SAB" AndAlso (Trabajador.ClaveCompania.Trim = "003" And Trabajador.ClaveSucursal.Trim = "043") Then
                    Conceptos("AYDE").Total = 210
                End If
            End If

        Catch mEX As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & mEX.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim con As CLS_CONCEPTO

            ' Both totals are reset first so repeated calls do not accumulate.
            Conceptos("PERC").Total = 0
            Conceptos("NOGR").Total = 0

            ' A perception can add to both sums: to PERC when Totaliza is set and to NOGR when its
            ' class is "AJUSTE". Concepts not yet computed add their current totals, so this needs
            ' to run after the perceptions.
            For Each con In Conceptos
                If con.TipoConcepto.Trim = "P" And con.Totaliza Then Conceptos("PERC").Total += con.Total
                If con.TipoConcepto.Trim = "P" And con.ClaseCon.Trim = "AJUSTE" Then Conceptos("NOGR").Total += con.Total
            Next

        Catch mEX As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & mEX.Message)
        End Try
    End Function

End Class
