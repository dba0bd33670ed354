' Computes payroll concepts for one worker and one period: employer provisions for IMSS,
' INFONAVIT, SAR, year-end bonus, vacation and vacation premium, plus perception, deduction,
' net-pay and 2%-on-payroll totals. Each formula reads and writes the Total of entries in the
' concept collection, looked up by key. Inputs come from other concepts (DAUS, DINCAP, DNOM, SEPD,
' DPEND, PERC, DEDU) and from the shared tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION and the gPARAMS02 parameters. Results depend on order: DINCAP and DAUS are
' filled by c_NO_CALCULADO_INCAPACITADO, and PERC and DEDU must exist before the net-pay split.
' Every routine catches its own exceptions and shows them in a message box, keeping any totals
' already written.
#Region "IMPORTS"

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports MinetraCore
Imports MinetraLogic
Imports LORVAVEX.ESPIRIT.CALCULO.GAUSS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_Variables
Imports SD_General
#End Region


Partial Public Class CLS_NASAF
    Implements I_FORMULARIO
#Region "FORMULAS DE CREACION DE CONCEPTOS DE LA NOMINA"

    ''TFPC(TARIFA FIJA PATRON CAPITAL SOBRE INCREMENTO)
    ''PROV(PROVISIONES)
    ''2%SN (2 POR CIENTO SOBRE NOMINA)
    ''PERC(TOTAL PERCEPCIONES)
    ''DEDU(TOTAL DEDUCCIONES)
    ''TOTP(TOTAL PERCEPCIONES)
    ''DTTRA(TOTAL DIAS TRABAJADOS)
    ''NOMI(NOMINA ELECTRONICA)
    ''NOGR(NO GRAVADO NOMINA ELECTRONICA)
    ''DNOM(DIAS PARA NOMINA ELECTRONICA)
    ''PORC(PORCENTAJES ISR SEGUN CONFIGURACION-MANUAL DE DEDUCCIONES)
#End Region
#Region "NUEVAS FUNCIONES Y PROCEDIMIENTOS"


    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPeriodos As CLS_PERIODO
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vUMA_DF As Double
        Dim vecesUma As Double
        Try
            Dim mDiasHabiles As System.Int32
            mPeriodos = mPERIODO
            vCONCEPTOS = mCONCEPTOS
            Dim RiesgoTrabajo As Double
            Dim SumPeriodos As Integer
            Dim pCFP As Double
            Dim pCPP As Double
            Dim pPDP As Double
            Dim pCRPP As Double
            Dim pIVP As Double
            Dim pGUARD As Double
            Dim pIVST As Double
            Dim pRETIRO As Double
            Dim pCNAVI As Double
            Dim pAPINF As Double
            ' The daily base is the daily UMA when the PIMSP concept's AplicaUma is "SI",
            ' otherwise the daily minimum wage; with a base of 100 the 25-times cap is 2500 and
            ' the 3-times threshold is 300.
            vUMA_DF = IIf(vCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vecesUma = vUMA_DF * 25
            Dim drTabla As DataRow
            Dim drTTablas() As DataRow
            Dim fromfields As String
            Dim tFACTOR_IMSS As Double = vUMA_DF * 3
            Dim tPrima As Double = 0
            Dim tGuarderia As Double = 0
            Dim tPensionado As Double = 0
            Dim tPatronal As Double = 0
            Dim tInvalidez As Double = 0
            Dim tGuarderiaPatronal As Double = 0
            Dim tTrabajo As Double = 0
            Dim tRetiro As Double = 0
            Dim tVejez As Double = 0
            Dim FlgMesAnterior As Integer = 0
            Dim DiasEventualidad As Integer = 0
            Dim DiasInvalidezVejez As Integer = 0

            ' A category starting with "S" adds one day to every day count below; any other
            ' category adds nothing.
            SumPeriodos = IIf(Mid(mPeriodos.Categoria, 1, 1) = "S", 1, 0)
            mDiasHabiles = DateTime.DaysInMonth(Year(mPeriodos.FechaInicial), Month(mPeriodos.FechaInicial))

            fromfields = "FECHA<='" & Now & "'"
            ' Rate rows dated up to now are sorted newest first, so row 0 holds the current
            ' percentages; with no row every rate stays 0 and every IMSS amount comes out 0.
            drTTablas = dbPORCIMSS.Select(fromfields, "FECHA DESC")

            If drTTablas.Length > 0 Then
                drTabla = drTTablas(0)
                pCFP = drTabla("cfp")
                pCPP = drTabla("cpp")
                pPDP = drTabla("pdp")
                pCRPP = drTabla("crpp")
                pIVP = drTabla("ivp")
                pGUARD = drTabla("guard")
                pIVST = drTabla("ivst")
                ' Only retiro, cvp and APINF are guarded against DBNull and default to 0; the
                ' other columns are converted directly.
                pRETIRO = IIf(Not IsDBNull(drTabla("retiro")), drTabla("retiro"), 0)
                pCNAVI = IIf(Not IsDBNull(drTabla("cvp")), drTabla("cvp"), 0)
                pAPINF = IIf(Not IsDBNull(drTabla("APINF")), drTabla("APINF"), 0)
            End If

            ' Absence days are split into incapacity days and the remaining eventuality days, e.g.
            ' DAUS 5 and DINCAP 2 give 3 eventuality days and 2 incapacity days.
            DiasEventualidad = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DINCAP").Total
            DiasInvalidezVejez = mCONCEPTOS("DINCAP").Total
            fromfields = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
            ' The work-risk percentage comes from the first employer-registry row for the worker's
            ' key; with no row the risk amount is 0.
            drTTablas = gdtREgPATRONALES.Select(fromfields)
            If drTTablas.Length > 0 Then
                drTabla = drTTablas(0)
                RiesgoTrabajo = drTabla("RIESGO_TRABAJO")
            Else
                RiesgoTrabajo = 0
            End If

            ' The fixed quota is charged on the daily base, not on the salary, over period days
            ' less incapacity days; base 100, 15 days, no "S" bonus, 2 incapacity days and cfp
            ' 20.4 give 100 × 13 × 0.204 = 265.2. FlgMesAnterior stays 0 in this function.
            tInvalidez = vUMA_DF * (mPeriodos.Dias + SumPeriodos + FlgMesAnterior - DiasInvalidezVejez) * (pCFP / 100)

            ' Only the part of the integrated salary above three times the base is charged; salary
            ' 500 with base 100 leaves 200 per day, times the same 13 days, times cpp%.
            If mTRABAJADOR.SueldoIntegrado > tFACTOR_IMSS Then
                tPrima = (mTRABAJADOR.SueldoIntegrado - tFACTOR_IMSS) * (mPeriodos.Dias + SumPeriodos + FlgMesAnterior - DiasInvalidezVejez) * (pCPP / 100)
            Else
                tPrima = 0
            End If
            tPensionado = mTRABAJADOR.SueldoIntegrado * (mPeriodos.Dias + SumPeriodos + FlgMesAnterior - DiasInvalidezVejez) * (pPDP / 100)
            tPatronal = mTRABAJADOR.SueldoIntegrado * (mPeriodos.Dias + SumPeriodos + FlgMesAnterior - DiasInvalidezVejez) * (pCRPP / 100)
            ' Work risk, and the amounts below it, also remove the eventuality days, so with DAUS
            ' 5 and DINCAP 2 a 15-day period counts 10 days.
            tTrabajo = mTRABAJADOR.SueldoIntegrado * (mPeriodos.Dias + SumPeriodos + FlgMesAnterior - (DiasInvalidezVejez + DiasEventualidad)) * (RiesgoTrabajo / 100)   '' RIESGO 

            ' At or above 25 times the base, the daily base times the ivst rate replaces the
            ' salary, and the day count leaves out FlgMesAnterior; below it the actual integrated
            ' salary is used.
            If mTRABAJADOR.SueldoIntegrado >= vecesUma Then
                tGuarderia = vUMA_DF * pIVST * (mPeriodos.Dias + SumPeriodos - (DiasInvalidezVejez + DiasEventualidad)) * (pIVP / 100)
            Else
                tGuarderia = mTRABAJADOR.SueldoIntegrado * (mPeriodos.Dias + SumPeriodos + FlgMesAnterior - (DiasInvalidezVejez + DiasEventualidad)) * (pIVP / 100)
            End If
            tGuarderiaPatronal = mTRABAJADOR.SueldoIntegrado * (mPeriodos.Dias + SumPeriodos + FlgMesAnterior - (DiasInvalidezVejez + DiasEventualidad)) * (pGUARD / 100)
            If mTRABAJADOR.SueldoIntegrado >= vecesUma Then
                tVejez = vUMA_DF * pIVST * (mPeriodos.Dias + SumPeriodos + FlgMesAnterior - (DiasInvalidezVejez + DiasEventualidad)) * (pCNAVI / 100)
                tRetiro = mCONCEPTOS("DNOM").Total * mCONCEPTOS("SEPD").Total * mCONCEPTOS("DPEND").Total * (pAPINF / 100)
            Else
                tVejez = mTRABAJADOR.SueldoIntegrado * (mPeriodos.Dias + SumPeriodos + FlgMesAnterior - (DiasInvalidezVejez + DiasEventualidad)) * (pCNAVI / 100)
                tRetiro = mTRABAJADOR.SueldoIntegrado * mCONCEPTOS("DNOM").Total * mCONCEPTOS("SEPD").Total * mCONCEPTOS("DPEND").Total * (pAPINF / 100)
            End If


            ' PROIV and PROCV keep the two capped parts on their own, while PIMSP receives the sum
            ' of the eight computed amounts.
            vCONCEPTOS("PROIV").Total = tGuarderia
            vCONCEPTOS("PROCV").Total = tVejez
            vCONCEPTOS("PIMSP").Total = (tInvalidez + tPrima + tPensionado + tPatronal + tTrabajo + tGuarderia + tGuarderiaPatronal + tVejez)

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDias As Integer
            With mTRABAJADOR
                Dim mCONCEPTo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mDiasAusentismo As Integer
                Dim SumPeriodos As Integer
                Dim mPeriodos As CLS_PERIODO = mPERIODO
                Dim mDiasHabiles As Integer = System.DateTime.DaysInMonth(Year(mPeriodos.FechaInicial), Month(mPeriodos.FechaInicial))
                Dim FlgMesAnterior As Integer = 0
                SumPeriodos = IIf(Mid(mPeriodos.Categoria, 1, 1) = "S", 1, 0)

                ' The extra day is added only when every condition holds together: a 31-day month,
                ' a category starting with "Q", a month-end period, a worker type starting with
                ' "C" and PagoConfianza switched on.
                If mDiasHabiles = 31 And Mid(mPeriodos.Categoria, 1, 1) = "Q" And mPeriodos.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    FlgMesAnterior = 1

                End If
                mDiasAusentismo = mCONCEPTo("DAUS").Total
                ' Worked days are period days plus the "S" day and the extra 31st day, minus all
                ' absence days; 15 + 0 + 1 − 2 = 14.
                mDias = (mPeriodos.Dias + SumPeriodos + FlgMesAnterior) - mDiasAusentismo
                ' INFONAVIT is 5% of the integrated salary per worked day; with salary 400 and 14
                ' days it is 400 × 14 × 0.05 = 280.
                mCONCEPTo("PINFP").Total = .SueldoIntegrado * (mDias) * 0.05
            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mPeriodos As CLS_PERIODO
            Dim vTrabajador As CLS_TRABAJADORc
            vCONCEPTOS = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            mPeriodos = mPERIODO
            Dim mDiasHabiles As System.Int32 ''  ACTUALES
            Dim mAnio As Integer


            Dim SumPeriodos As Integer
            Dim FlgMesAnterior As Integer = 0
            SumPeriodos = IIf(Mid(mPeriodos.Categoria, 1, 1) = "S", 1, 0)
            mDiasHabiles = System.DateTime.DaysInMonth(Year(mPeriodos.FechaInicial), Month(mPeriodos.FechaInicial))

            If mDiasHabiles = 31 And Mid(mPeriodos.Categoria, 1, 1) = "Q" And mPeriodos.IsMesFin And Mid(vTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                FlgMesAnterior = 1

            End If
            ' The result is completed years of service plus one: DateDiff counts calendar-year
            ' boundaries, and one is taken back when the anniversary in the final year falls after
            ' the period end. In the first year it is 1, and just before the first anniversary it
            ' is still 1.
            mAnio = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, mAnio - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mAnio -= 1
            Dim fromfields As String
            Dim drTTablas() As DataRow
            Dim drTabla As DataRow
            Dim dias_aguinaldo As Integer
            Dim PROV_AGUI As Double
            Dim TOT_DIA_PER As Double
            ' The integration table is matched on worker type and seniority; when no row matches,
            ' PROV_AGUI stays 0 and AGUI is set to 0.
            fromfields = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAnio & "'"
            drTTablas = dbTIPOSINTEGRACION.Select(fromfields)
            If drTTablas.Length > 0 Then
                drTabla = drTTablas(0)
                dias_aguinaldo = drTabla("dias_aguinaldo") ''::28 de Sep 18 : CIERRE DEL EJERCICIO POR ESO NO SE DIVIDE CON REFERENCIA A LOS DIAS DEL PERIODO
                ' Days counted are the DNOM, SEPD and DPEND totals plus the extra 31st day.
                TOT_DIA_PER = vCONCEPTOS("DNOM").Total + vCONCEPTOS("SEPD").Total + vCONCEPTOS("DPEND").Total
                TOT_DIA_PER = TOT_DIA_PER + FlgMesAnterior
                ' The yearly bonus days are prorated by 365 over the counted days at the daily
                ' salary; 15 bonus days, 15 counted days and salary 300 give 15/365 × 15 × 300 ≈
                ' 184.93.
                PROV_AGUI = ((dias_aguinaldo / 365) * (TOT_DIA_PER) * mTRABAJADOR.SueldoDiario)
            End If

            vCONCEPTOS("AGUI").Total = PROV_AGUI

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mPeriodos As CLS_PERIODO
            Dim vTrabajador As CLS_TRABAJADORc
            vCONCEPTOS = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            mPeriodos = mPERIODO
            Dim mDiasHabiles As System.Int32
            Dim mAnio As Integer

            Dim SumPeriodos As Integer
            Dim FlgMesAnterior As Integer = 0
            SumPeriodos = IIf(Mid(mPeriodos.Categoria, 1, 1) = "S", 1, 0)
            mDiasHabiles = System.DateTime.DaysInMonth(Year(mPeriodos.FechaInicial), Month(mPeriodos.FechaInicial))

            If mDiasHabiles = 31 And Mid(mPeriodos.Categoria, 1, 1) = "Q" And mPeriodos.IsMesFin And Mid(vTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                FlgMesAnterior = 1

            End If
            ' Seniority follows the same completed-years-plus-one rule as the bonus provision, so
            ' both select the same table row.
            mAnio = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, mAnio - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mAnio -= 1
            Dim fromfields As String
            Dim drTTablas() As DataRow
            Dim drTabla2 As DataRow
            Dim dias_vacaciones As Integer
            Dim PROV_VACA As Double
            Dim TOT_DIA_PER As Double
            ' When no row matches worker type and seniority, PROV_VACA stays 0 and PVAC is set to
            ' 0.
            fromfields = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAnio & "'"
            drTTablas = dbTIPOSINTEGRACION.Select(fromfields)
            If drTTablas.Length > 0 Then
                drTabla2 = drTTablas(0)
                dias_vacaciones = drTabla2("dias_vacaciones")
                '':28 de Sep 18 : CIERRE DEL EJERCICIO POR ESO NO SE DIVIDE CON REFERENCIA A LOS DIAS DEL PERIODO
                TOT_DIA_PER = vCONCEPTOS("DNOM").Total + vCONCEPTOS("SEPD").Total + vCONCEPTOS("DPEND").Total
                TOT_DIA_PER = TOT_DIA_PER + FlgMesAnterior
                ' With 12 vacation days, 15 counted days and salary 300, the provision is 12/365 ×
                ' 15 × 300 ≈ 147.95.
                PROV_VACA = ((dias_vacaciones / 365) * (TOT_DIA_PER) * mTRABAJADOR.SueldoDiario)
            End If


            vCONCEPTOS("PVAC").Total = PROV_VACA

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function


    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                Dim mDias As Integer
                Dim mDiasHabiles As Integer
                Dim mDiasAusentismo As Integer

                Dim mPeriodos As CLS_PERIODO = mPERIODO
                Dim FlgMesAnterior As Integer = 0
                mDiasHabiles = System.DateTime.DaysInMonth(Year(mPeriodos.FechaInicial), Month(mPeriodos.FechaInicial))

                ' The extra 31st day follows the same five conditions as in the INFONAVIT
                ' provision.
                If mDiasHabiles = 31 And Mid(mPeriodos.Categoria, 1, 1) = "Q" And mPeriodos.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    FlgMesAnterior = 1

                End If
                ''Contempla el mes anterior
                mDiasAusentismo = mCONCEPTo("DAUS").Total
                ' No "S" category day is added here, unlike the INFONAVIT count; 15 + 1 − 2 gives
                ' 14 days.
                mDias = (mPeriodos.Dias + FlgMesAnterior) - mDiasAusentismo   '' Saca el Dias Trabajados
                ' SAR is 2% of the integrated salary per worked day; salary 400 over 14 days gives
                ' 112.
                mCONCEPTo("SAR").Total = .SueldoIntegrado * (mDias) * 0.02

            End With


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function


    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vTipoPeriodo As Integer
            vCONCEPTOS = mCONCEPTOS
            vTipoPeriodo = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim drTabla As DataRow
            Dim mAnio As Integer
            ' Seniority is completed years plus one, as in the vacation provision.
            mAnio = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, mAnio - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mAnio -= 1
            Dim fromfields As String
            Dim drTTablas() As DataRow
            Dim dias_vacaciones As Integer
            Dim porcentaje_prima As Double
            Dim PROV_PRI_VACA As Double
            fromfields = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAnio & "'"
            drTTablas = dbTIPOSINTEGRACION.Select(fromfields)
            If drTTablas.Length > 0 Then
                drTabla = drTTablas(0)
                dias_vacaciones = drTabla("dias_vacaciones") ''::28 de Sep 18 : CIERRE DEL EJERCICIO POR ESO NO SE DIVIDE CON REFERENCIA A LOS DIAS DEL PERIODO
                porcentaje_prima = drTabla("porcentaje_prima")
                ' Vacation days are prorated over the DNOM, SEPD and DPEND totals without the
                ' extra 31st day, then scaled by the premium percentage; 12 days, 15 counted days,
                ' salary 300 and 25% give about 36.99.
                PROV_PRI_VACA = (((dias_vacaciones / 365) * (vCONCEPTOS("DNOM").Total + vCONCEPTOS("SEPD").Total + vCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (porcentaje_prima / 100))
            End If
            ' When no table row matches, the premium provision is set to 0.
            vCONCEPTOS("PROPV").Total = PROV_PRI_VACA

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''::2 % S N (2 POR CIENTO SOBRE NOMINA)
    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_DOS_POR_CIENTO_SN_
        Try
            ''::Colocar los conceptos que se suman para el calculo 1028,1046,etc.
            Dim miCONCEPTO As CLS_CONCEPTO
            Dim vCONCEPTOS_EVALUAR As String
            ' The three accumulators are cleared first so a repeated run does not add onto earlier
            ' totals.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each miCONCEPTO In mCONCEPTOS
                ' The key plus a comma must be a whole entry of Conceptos2pSn, so the last key in
                ' that list needs a trailing comma to match.
                vCONCEPTOS_EVALUAR = (miCONCEPTO.Clave.Trim()) & ","
                ' Spaces are removed from the configured list and a comma is put in front, so
                ' ",KEY," matches only a whole entry; the list "1028, 1046," becomes ",1028,1046,"
                ' and key 1046 matches. The concept must also be a nonzero perception marked to be
                ' totalled.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & vCONCEPTOS_EVALUAR) And miCONCEPTO.TipoConcepto.Trim = "P" And Not miCONCEPTO.Total = 0 And miCONCEPTO.Totaliza Then
                    ' B2%N keeps the base and 2%SN the base times the configured rate; with a rate
                    ' of 0.02, a perception of 1000 adds 20.
                    mCONCEPTOS("2%SN").Total += miCONCEPTO.Total * (gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += miCONCEPTO.Total

                End If
                ' Here the key counts only when it equals one of the comma-separated entries
                ' of ConceptosIETU.
                If Array.Exists(gPARAMS02.ConceptosIETU.Split(","c), Function(s) s.Trim() = miCONCEPTO.Clave.Trim()) Then
                    ' The IETU base takes any listed concept whatever its type, total-flag or
                    ' amount.
                    mCONCEPTOS("BIETU").Total += miCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function


    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_PERC_PERCEPCIONES_
        'PERC presenta  la sumatoria del total de percepciones para  la formulacion de impuestos casos especiales
        Try

            Dim miCONCEPTO As CLS_CONCEPTO
            ' PERC and NOGR are reset before summing so repeated runs do not add onto the last
            ' result.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each miCONCEPTO In mCONCEPTOS

                ' PERC adds only perceptions flagged Totaliza.
                If miCONCEPTO.TipoConcepto.Trim = "P" And miCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += miCONCEPTO.Total

                End If
                ''ClaseCon
                If miCONCEPTO.TipoConcepto.Trim = "P" And miCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    ' NOGR adds every perception whose class is "AJUSTE", whether or not it is
                    ' flagged Totaliza.
                    mCONCEPTOS("NOGR").Total += miCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'd_DEDU_DEDUCCIONES_
        'DEDU presenta  la sumatoria del total de deducciones para  la formulacion de impuestos casos especiales
        Try
            Dim miCONCEPTO As CLS_CONCEPTO
            ' DEDU is reset, then collects the deductions flagged Totaliza.
            mCONCEPTOS("DEDU").Total = 0

            For Each miCONCEPTO In mCONCEPTOS
                If miCONCEPTO.TipoConcepto.Trim = "D" And miCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += miCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function


    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'c_CHEQ_NOMINA_ELECTRONICA2_
        'Para el calculo del impuesto independiente CON CFDi ETC... en conceptos PERC-DEDU-TOTP solo pide el total de percepciones
        Try
            Dim mCONCEPTo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim NETO As Double
            ''::PERC - DEDU = TOTP
            NETO = mCONCEPTo("PERC").Total - mCONCEPTo("DEDU").Total
            ' All three pay concepts are cleared so only the one matching the payment type holds
            ' the net; any other payment type leaves all three at 0.
            mCONCEPTo("CHEQ").Total = 0
            mCONCEPTo("TOTA").Total = 0
            mCONCEPTo("TARJ").Total = 0
            ' The payment-type comparison ignores case and surrounding spaces.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then

                mCONCEPTo("TARJ").Total = NETO

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTo("CHEQ").Total = NETO

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then ''::Contempla nomina por efectivo
                mCONCEPTo("TOTA").Total = NETO

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function


    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTo As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Copies the worker's incapacity and absence days into DINCAP and DAUS, where the
            ' IMSS, INFONAVIT and SAR provisions read them.
            mCONCEPTo("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTo("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque workers have CHEQ zeroed and every other payment type has TOTA
            ' zeroed; TARJ is not touched here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTo("CHEQ").Total = 0 ''''VALOR_NETO_CHEQUE
            Else
                mCONCEPTo("TOTA").Total = 0 ''''VALOR_NETO_CHEQUE
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


    Protected Sub fnAplicaPercepciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)
        '''::'::SE INSERTA TRABAJO DE FIN DE AÑO PARA EL CALCULO LORVAVEX Y PAR A APLAR A NETO SIN SALARIOS
        Try
            Dim C_ As CLS_CONCEPTO
            For Each C_ In mCONCEPTOS
                ' Only perceptions that are still zero are filled; a captured one takes the first
                ' nonzero of Cap1, Cap2 and Cap3, otherwise 0.
                If C_.TipoConcepto.Trim.ToUpper = "P" And C_.Total = 0 Then
                    If C_.Capturado Then
                        If C_.Cap1 <> 0 Then
                            C_.Total = C_.Cap1
                        ElseIf C_.Cap2 <> 0 Then
                            C_.Total = C_.Cap2
                        ElseIf C_.Cap3 <> 0 Then
                            C_.Total = C_.Cap3
                        Else
                            C_.Total = 0
                        End If
                    End If
                    ' Every zero perception seen here has its exempt part reset; the full total
                    ' counts as taxable only when the class is exactly "NORMAL", otherwise taxable
                    ' is 0.
                    C_.Exento = 0
                    C_.Gravado = IIf(C_.ClaseCon = "NORMAL", C_.Total, 0)

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try

    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tIDReglamento As Integer
            Dim P_ As CLS_CONCEPTO
            tIDReglamento = mCONCEPTO.Reglamento
            ' The taxable part (Total − Exento) is added to PGR1, PGR2 or PGR3 for Reglamento 80,
            ' 86 or 79; any other value adds nothing. These accumulators are not reset here, so
            ' each call for the same concept adds its amount again.
            Select Case tIDReglamento
                Case 80  ''ART.80 REGLAMENTO DEL IMPUESTO
                    P_ = mCONCEPTOS("PGR1")
                    P_.Total += mCONCEPTO.Total - mCONCEPTO.Exento

                Case 86  ''ART.86 REGLAMENTO DEL IMPUESTO
                    P_ = mCONCEPTOS("PGR2")
                    P_.Total += mCONCEPTO.Total - mCONCEPTO.Exento

                Case 79  ''::79 : PPTU_PTU_GRAVADO
                    P_ = mCONCEPTOS("PGR3")
                    P_.Total += mCONCEPTO.Total - mCONCEPTO.Exento

            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub


#End Region


End Class
